Imports System.Text

''' <summary>
''' Request bytes built by Prophecy's message classes and replies read back through them.
''' </summary>
Public Class ProphecyMessageTests

    ''' <summary>
    ''' Msg is given this type and the name of one of its nested message classes; the tests then
    ''' reach that message's members by name through Field, SetField, Bytes and Read.
    ''' </summary>
    Private ReadOnly P As Type = GetType(Prophecy)

    <Fact>
    Public Sub TagIdRequestHoldsOneNameFieldPerTagAndReplyGivesIdAndStatusPairs()
        Dim oMsg = Msg(P, "ProphecyTagId", 2)
        Dim bName(,) As Byte = Field(oMsg, "bTagName")
        bName(0, 0) = 65 : bName(0, 1) = 66 : bName(1, 0) = 67
        Dim b = Bytes(oMsg)
        ' The request is a 34-byte head followed by one 48-byte name field per tag, so two tags
        ' give 34 + 2 * 48 = 130 bytes.
        Assert.Equal(34 + 2 * 48, b.Length)
        ' The tag count sits as an Int16 at offset 28 of the head.
        Assert.Equal(2S, BitConverter.ToInt16(b, 28))
        ' Names are zero-padded inside their fields, so "AB" is followed by a zero byte, and the
        ' second name starts one field later, at 34 + 48 = 82.
        Assert.Equal("AB" & Chr(0), Encoding.ASCII.GetString(b, 34, 3))
        Assert.Equal(67, b(34 + 48))

        Dim r(49) As Byte
        ' The reply has the request status at 30, then an 8-byte pair per tag from 34, with the
        ' tag status first and the id four bytes later. Tag 1's status is therefore at 42 and its
        ' id at 46.
        Put(r, 30, 8) : Put(r, 38, 101) : Put(r, 42, 22) : Put(r, 46, -1)
        Assert.Equal(8, CInt(Read(oMsg, "Status", r)))
        Assert.Equal(101, CInt(Read(oMsg, "TagId", r, 0)))
        Assert.Equal(22, CInt(Read(oMsg, "TagStatus", r, 1)))
        ' An id of -1 is read back unchanged.
        Assert.Equal(-1, CInt(Read(oMsg, "TagId", r, 1)))
    End Sub

    <Fact>
    Public Sub RawReadSendsTypeCodesAndWalksVariableLengthReplyEntries()
        Dim oMsg = Msg(P, "ProphecyGetTagValue", 2)
        Dim lId() As Integer = Field(oMsg, "lTagId"), nType() As Short = Field(oMsg, "nDataType"), nSize() As Short = Field(oMsg, "nSize")
        lId(0) = 5 : nType(0) = UHMI.Tag.DataType.DoubleInteger : nSize(0) = 4
        lId(1) = 6 : nType(1) = UHMI.Tag.DataType.DoubleFloatingPoint : nSize(1) = 8
        Dim b = Bytes(oMsg)
        ' Each tag takes a 10-byte record: the Int32 id, the type code at +4 and the size at +8.
        ' Two tags give 34 + 2 * 10 = 54 bytes.
        Assert.Equal(54, b.Length)
        Assert.Equal({5, 6}, {BitConverter.ToInt32(b, 34), BitConverter.ToInt32(b, 44)})
        ' The request carries 32 for DoubleInteger and 64 for DoubleFloatingPoint, each followed
        ' by the size set above.
        Assert.Equal({32S, 4S, 64S, 8S}, {BitConverter.ToInt16(b, 38), BitConverter.ToInt16(b, 42), BitConverter.ToInt16(b, 48), BitConverter.ToInt16(b, 52)})

        ' entry 0: status, size 4, Int32; entry 1 starts after it at 44: status, size 8, Double
        Dim r(57) As Byte
        ' Entry 1's offset follows from entry 0's size field: 34 + 4 (status) + 2 (size) + 4
        ' (value) = 44.
        Put(r, 30, 8) : Put(r, 38, 4S) : Put(r, 40, -123456) : Put(r, 44, 22) : Put(r, 48, 8S) : Put(r, 50, 2.5)
        Assert.Equal(8, CInt(Read(oMsg, "Status", r)))
        Assert.Equal(-123456, CInt(Read(oMsg, "DoubleIntegerTagValue", r, 0)))
        Assert.Equal(22, CInt(Read(oMsg, "TagStatus", r, 1)))
        Assert.Equal(8S, CShort(Read(oMsg, "TagSize", r, 1)))
        Assert.Equal(2.5, CDbl(Read(oMsg, "DoubleFloatingPointTagValue", r, 1)))
    End Sub

    <Fact>
    Public Sub RawWriteRecordsHoldValueAfterTypeAndDelayedWritesPutDelayAndInitialValueFirst()
        Dim oMsg = Msg(P, "ProphecySetTagValue", 1, UHMI.Tag.DataType.DoubleInteger)
        Field(oMsg, "lTagId")(0) = 5 : Field(oMsg, "nSize")(0) = 4S : Field(oMsg, "lTagValue")(0) = 77
        Dim b = Bytes(oMsg)
        ' One 10-byte record is followed by the 4-byte value, so the length is 34 + 10 + 4 = 48
        ' and the value sits right after the record, at 44.
        Assert.Equal(48, b.Length)
        Assert.Equal(1S, BitConverter.ToInt16(b, 28))
        Assert.Equal(5, BitConverter.ToInt32(b, 34))
        Assert.Equal(32S, BitConverter.ToInt16(b, 38))
        Assert.Equal(4S, BitConverter.ToInt16(b, 42))
        Assert.Equal(77, BitConverter.ToInt32(b, 44))

        ' The delayed form also takes the delay (1500.0) and True. Its value area holds the delay,
        ' the initial value and the value as three Doubles: 34 + 10 + 24 = 68 bytes.
        Dim oDelayed = Msg(P, "ProphecySetTagValue", 1, UHMI.Tag.DataType.DoubleFloatingPoint, 1500.0, True)
        Field(oDelayed, "fdInitialTagValue")(0) = 1.5 : Field(oDelayed, "fdTagValue")(0) = 2.5
        b = Bytes(oDelayed)
        Assert.Equal(34 + 10 + 24, b.Length)
        Assert.Equal(64S, BitConverter.ToInt16(b, 38))
        Assert.Equal({1500.0, 1.5, 2.5}, {BitConverter.ToDouble(b, 44), BitConverter.ToDouble(b, 52), BitConverter.ToDouble(b, 60)})

        Dim r(45) As Byte
        ' A write reply gives 6 bytes per tag, an Int32 status and then an Int16 size, so tag 1's
        ' status is at 34 + 6 = 40.
        Put(r, 30, 8) : Put(r, 34, 7) : Put(r, 38, 4S) : Put(r, 40, 3)
        Assert.Equal(8, CInt(Read(oMsg, "Status", r)))
        Assert.Equal(7, CInt(Read(oMsg, "TagStatus", r, 0)))
        Assert.Equal(4S, CShort(Read(oMsg, "TagSize", r, 0)))
        Assert.Equal(3, CInt(Read(oMsg, "TagStatus", r, 1)))
    End Sub

    <Fact>
    Public Sub CharValuesFollowTheirRecordHeadsInWritesAndReplies()
        Dim oSet = Msg(P, "ProphecySetCharTagValue", 2)
        Field(oSet, "lTagId")(0) = 5 : Field(oSet, "lTagId")(1) = 6
        Dim oCharValue = oSet.GetType().GetProperty("CharValue")
        ' CharValue is an indexed property that takes the tag index and the text length.
        oCharValue.SetValue(oSet, Encoding.ASCII.GetBytes("Hello"), New Object() {0, 5S})
        oCharValue.SetValue(oSet, Encoding.ASCII.GetBytes("abc"), New Object() {1, 3S})
        Dim b = Bytes(oSet)
        ' Each tag is an 8-byte head followed directly by its text, with no padding: 34 + 8 + 5 +
        ' 8 + 3 = 58 bytes. Tag 1's id therefore lands at 42 + 5 = 47.
        Assert.Equal(34 + 2 * 8 + 8, b.Length)
        Assert.Equal("Hello", Encoding.ASCII.GetString(b, 42, 5))
        Assert.Equal(6, BitConverter.ToInt32(b, 47))
        Assert.Equal(3S, BitConverter.ToInt16(b, 53))
        Assert.Equal("abc", Encoding.ASCII.GetString(b, 55, 3))

        Dim oGet = Msg(P, "ProphecyGetCharTagValue", 2)
        Dim r(53) As Byte
        ' Each reply record is a 6-byte head (status, then the length at +4) followed by the text.
        ' Record 0 has 3 bytes of text at 40, so record 1 starts at 43, with its length at 47.
        Put(r, 38, 3S) : Put(r, 40, "xyz") : Put(r, 43, 9) : Put(r, 47, 5S) : Put(r, 49, "Hello")
        Assert.Equal("xyz", Encoding.ASCII.GetString(CType(Read(oGet, "CharValue", r, 0), Byte())))
        Assert.Equal(9, CInt(Read(oGet, "TagStatus", r, 1)))
        Assert.Equal("Hello", Encoding.ASCII.GetString(CType(Read(oGet, "CharValue", r, 1), Byte())))
    End Sub

    <Fact>
    Public Sub ClientEventReplyCarriesFunctionStatusEventAndTwelveByteRecordHeads()
        Dim oMsg = Msg(P, "ProphecyGetClientEvent")
        ' The event request is only the bare 28-byte header.
        Assert.Equal(28, Bytes(oMsg).Length)

        Dim dlTime As Long = New Date(2024, 5, 6, 7, 8, 9).ToFileTime()
        Dim r(77) As Byte
        ' The reply holds the function status at 28, the event id at 32, the event time as a Long
        ' at 36 and the count at 44. Records follow from 46, each with a 12-byte head whose size
        ' sits at +10, so record 0 ends at 58 + 4 = 62, where record 1 starts.
        Put(r, 28, -2) : Put(r, 32, 12) : Put(r, 36, dlTime) : Put(r, 44, 2S)
        Put(r, 56, 4S) : Put(r, 58, 42)
        Put(r, 62, 7) : Put(r, 72, 4S) : Put(r, 74, -1)
        Assert.Equal(-2, CInt(Read(oMsg, "FunctionStatus", r)))
        Assert.Equal(12, CInt(Read(oMsg, "EventId", r)))
        ' The event time comes back as the raw file-time Long, not as a Date.
        Assert.Equal(dlTime, CLng(Read(oMsg, "EventTime", r)))
        Assert.Equal(2S, CShort(Read(oMsg, "Quantity", r)))
        Assert.Equal(42, CInt(Read(oMsg, "DoubleIntegerTagValue", r, 0)))
        Assert.Equal(7, CInt(Read(oMsg, "TagStatus", r, 1)))
        Assert.Equal(-1, CInt(Read(oMsg, "DoubleIntegerTagValue", r, 1)))
    End Sub

    <Fact>
    Public Sub TrendTimeReadsFirstTimeOnlyFromFullLengthReplies()
        Dim oMsg = Msg(P, "ProphecyTrendTime")
        SetField(oMsg, "lTrendId", 3)
        ' The trend id is the only request field, at offset 28.
        Assert.Equal(3, BitConverter.ToInt32(Bytes(oMsg), 28))

        Dim dlFirst As Long = New Date(2020, 1, 2).ToFileTime()
        Dim r(55) As Byte
        Put(r, 0, 56S) : Put(r, 48, dlFirst)
        Assert.Equal(dlFirst, CLng(Read(oMsg, "FirstTime", r)))
        ' With the length field at 0 set to 48, the Long at 48 lies past the reply, so FirstTime
        ' gives 0 instead of the value still in the buffer.
        Put(r, 0, 48S)
        Assert.Equal(0L, CLng(Read(oMsg, "FirstTime", r)))
    End Sub

End Class
