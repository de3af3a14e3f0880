Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' SIGMA's request and reply layouts, and its link: hello and configuration at connect time.
''' </summary>
Public Class SIGMATests

    ''' <summary>
    ''' Msg looks up SIGMA's nested message classes through this type.
    ''' </summary>
    Private ReadOnly S As Type = GetType(SIGMA)

    ''' <summary>
    ''' A reply frame has an Int16 length at 0, a sub-type byte at 2 (1 unless given), the fixed
    ''' byte at 3 and the serial at 4. The rest stays zero for each test to fill.
    ''' </summary>
    Private Shared Function Frame(ByVal nLength As Short, ByVal lSerial As Integer, Optional ByVal bSubType As Byte = 1) As Byte()
        Dim b(nLength - 1) As Byte
        Put(b, 0, nLength) : b(2) = bSubType : b(3) = 83 : Put(b, 4, lSerial)
        Return b
    End Function

    <Fact>
    Public Sub TagValueRequestAndReplyShareOneLayout()
        Dim oMsg = Msg(S, "SIGMATagValue")
        ' Only four bytes are written into the zero-filled name field, so the byte at 40 stays
        ' zero and ends the name.
        Encoding.ASCII.GetBytes("FLOW", 0, 4, CType(Field(oMsg, "bTagName"), Byte()), 0)
        SetField(oMsg, "lTagId", 9) : SetField(oMsg, "lRawValue", -5) : SetField(oMsg, "fdScaledValue", 1.25)
        Dim b = Bytes(oMsg)
        ' Request and reply share the same 86 bytes: the name field from 36, the tag id at 68, the
        ' raw value at 72, the scaled Double at 76 and the Int16 status at 84.
        Assert.Equal(86, b.Length)
        Assert.Equal("FLOW" & Chr(0), Encoding.ASCII.GetString(b, 36, 5))
        Assert.Equal(9, BitConverter.ToInt32(b, 68))
        Assert.Equal(-5, BitConverter.ToInt32(b, 72))
        Assert.Equal(1.25, BitConverter.ToDouble(b, 76))

        Dim r(85) As Byte
        Put(r, 72, 300) : Put(r, 76, 3.5) : Put(r, 84, 22534S)
        Assert.Equal(300, CInt(Read(oMsg, "RawValue", r)))
        Assert.Equal(3.5, CDbl(Read(oMsg, "ScaledValue", r)))
        Assert.Equal(22534S, CShort(Read(oMsg, "Status", r)))
    End Sub

    <Fact>
    Public Sub TemplatesListTypeAndIdPerTagAndReplyStatusesBeforeValues()
        Dim oRead = Msg(S, "SIGMAReadTemplate", 2)
        Dim nType() As Short = Field(oRead, "nDataType"), lId() As Integer = Field(oRead, "lTagId")
        nType(0) = SIGMA.TemplateDataType.DoubleInteger : lId(0) = 7
        nType(1) = SIGMA.TemplateDataType.DoubleInteger : lId(1) = 8
        Dim b = Bytes(oRead)
        ' The request is a 58-byte head with the tag count as an Int32 at 38, then 6 bytes per
        ' tag: an Int16 type followed by an Int32 id.
        Assert.Equal(58 + 2 * 6, b.Length)
        Assert.Equal(2, BitConverter.ToInt32(b, 38))
        Assert.Equal({1S, 1S}, {BitConverter.ToInt16(b, 58), BitConverter.ToInt16(b, 64)})
        Assert.Equal({7, 8}, {BitConverter.ToInt32(b, 60), BitConverter.ToInt32(b, 66)})

        Dim r(69) As Byte
        ' The reply holds all statuses first, 2 bytes each from 58, then the Int32 values from 58
        ' + 2 * 2 = 62. Tag 1's status is at 60 and tag 1's value at 66.
        Put(r, 60, 22534S) : Put(r, 62, 100) : Put(r, 66, -100)
        Assert.Equal(22534S, CShort(Read(oRead, "TagStatus", r, 1)))
        Assert.Equal(100, CInt(Read(oRead, "DoubleIntegerTagValue", r, 0)))
        Assert.Equal(-100, CInt(Read(oRead, "DoubleIntegerTagValue", r, 1)))

        Dim oWrite = Msg(S, "SIGMAWriteTemplate", SIGMA.TemplateDataType.DoubleFloat)
        ' Quantity is set before the id and value arrays are taken. The request then carries two
        ' 14-byte records (type, id, Double): 58 + 2 * 14 = 86 bytes, with tag 1's id at 60 + 14 =
        ' 74.
        oWrite.GetType().GetProperty("Quantity").SetValue(oWrite, 2)
        Dim fdValue() As Double = Field(oWrite, "fdTagValue")
        lId = Field(oWrite, "lTagId")
        lId(0) = 7 : fdValue(0) = 1.5 : lId(1) = 8 : fdValue(1) = -2.5
        b = Bytes(oWrite)
        Assert.Equal(58 + 2 * 14, b.Length)
        Assert.Equal({7, 8}, {BitConverter.ToInt32(b, 60), BitConverter.ToInt32(b, 74)})
        Assert.Equal({1.5, -2.5}, {BitConverter.ToDouble(b, 64), BitConverter.ToDouble(b, 78)})
    End Sub

    <Fact>
    Public Sub ExceptionListSendsIdFilterAndReadsRecordsAfterIt()
        ' 2S is the number of id-filter slots. Each id goes out as an Int16 in a 4-byte slot from
        ' 98, giving 98 + 2 * 4 = 106 bytes.
        Dim oMsg = Msg(S, "SIGMAExceptionList", 2S)
        SetField(oMsg, "nMessageId", 4) : SetField(oMsg, "lTypeFilter", 8) : SetField(oMsg, "nExceptionQty", 3)
        Dim lId() As Integer = Field(oMsg, "lExceptionId")
        lId(0) = 11 : lId(1) = 12
        Dim b = Bytes(oMsg)
        Assert.Equal(98 + 2 * 4, b.Length)
        ' The message id is at 34, the type filter at 56 and the filter count at 76. The exception
        ' quantity is at 88, the same place the reply's count is read from.
        Assert.Equal(4S, BitConverter.ToInt16(b, 34))
        Assert.Equal(8, BitConverter.ToInt32(b, 56))
        Assert.Equal(2S, BitConverter.ToInt16(b, 76))
        Assert.Equal(3S, BitConverter.ToInt16(b, 88))
        Assert.Equal({11S, 12S}, {BitConverter.ToInt16(b, 98), BitConverter.ToInt16(b, 102)})

        ' one 170-byte record after the 98-byte head and the two filter ids; times are hundredths of
        ' a second since 1899-12-31
        Dim r(275) As Byte
        ' Record 0 starts at 106. 8640000.0 hundredths is one day, so ExceptionTime comes out as
        ' 1900-01-01. The type is at 130, the tag id at 138 and the name text at 144; the type
        ' name and the message each follow an Int16 length, at 176 and 210.
        Put(r, 88, 1S) : Put(r, 106, 8640000.0) : Put(r, 130, 8) : Put(r, 138, 5) : Put(r, 144, "TANK1")
        Put(r, 176, 5S) : Put(r, 178, "ALARM") : Put(r, 210, 4S) : Put(r, 212, "HIGH")
        Assert.Equal(1S, CShort(Read(oMsg, "ExceptionQty", r)))
        Assert.Equal(New Date(1900, 1, 1), CDate(Read(oMsg, "ExceptionTime", r, 0)))
        ' A clear time left at zero reads as Date.MinValue, not as the base date.
        Assert.Equal(Date.MinValue, CDate(Read(oMsg, "ClearTime", r, 0)))
        Assert.Equal(SIGMA.Exceptions.ExceptionType.HighAlarm, CType(Read(oMsg, "ExceptionType", r, 0), SIGMA.Exceptions.ExceptionType))
        Assert.Equal(5, CInt(Read(oMsg, "TagId", r, 0)))
        Assert.Equal({"TANK1", "ALARM", "HIGH"}, {Read(oMsg, "TagName", r, 0), Read(oMsg, "TypeName", r, 0), Read(oMsg, "Message", r, 0)})
    End Sub

    <Fact>
    Public Sub ConnectSkipsWaitingFrameLoadsConfigurationAndServerTimeIsRelativeToTrendBase()
        Using oPeer As New Peer
            Dim oClient As New SIGMA("127.0.0.1", oPeer.Port)
            Try
                ' The hello is 34 bytes: length 34, sub-type 1, serial 1, and 9998 as an Int16 at
                ' 32.
                Dim bHello = oPeer.Take(34)
                Assert.Equal({34, 1, 83}, {CInt(BitConverter.ToInt16(bHello, 0)), CInt(bHello(2)), CInt(bHello(3))})
                Assert.Equal(1, BitConverter.ToInt32(bHello, 4))
                Assert.Equal(9998S, BitConverter.ToInt16(bHello, 32))
                Dim bReply = Frame(32, 1)
                Put(bReply, 20, 1000000)
                ' A frame with sub-type 99 but serial 1 arrives first; the client must pass over
                ' it and take the next frame, whose Int32 at 20 becomes the trend base.
                oPeer.Send(Frame(32, 1, 99), bReply)

                Dim bAsk = oPeer.Take(34)
                ' The configuration request follows on serial 2, with 28 at offset 32; the client
                ' reports Connected only after this request is answered.
                Assert.Equal(2, BitConverter.ToInt32(bAsk, 4))
                Assert.Equal(28S, BitConverter.ToInt16(bAsk, 32))
                Dim bConfig = Frame(727, 2)
                Put(bConfig, 114, "C:\UHMI\") : Put(bConfig, 274, 1.0) : Put(bConfig, 282, 24.0) : Put(bConfig, 614, 10)
                oPeer.Send(bConfig)
                Assert.True(WaitFor(Function() oClient.oConnectionState = SIGMA.ConnectionState.Connected))
                ' The trend base is 1000000 seconds after 1970-01-01.
                Dim dBase As Date = New Date(1970, 1, 1).AddSeconds(1000000)
                Assert.Equal(dBase, oClient.dTrendBaseTime)
                Assert.Equal("C:\UHMI\", oClient.sDatabaseDirectoryRMX)
                Assert.Equal(100.0, oClient.fdTrendSampleRate)

                ' GetServerTime blocks until its reply arrives, so the server end runs on a task.
                ' That request uses serial 3, and the 720000 at offset 24 comes back as two hours
                ' after the base.
                Dim oServer = Task.Run(Sub()
                                           Assert.Equal(3, BitConverter.ToInt32(oPeer.Take(34), 4))
                                           Dim bTime = Frame(32, 3)
                                           Put(bTime, 24, 720000)
                                           oPeer.Send(bTime)
                                       End Sub)
                Dim dRawFirst, dReducedFirst As Date
                Assert.Equal(dBase.AddHours(2), oClient.GetServerTime(dRawFirst, dReducedFirst))
                Assert.Equal(dBase.AddHours(1), dRawFirst)
                Assert.Equal(dBase, dReducedFirst)
                ' Wait rethrows any assertion that failed inside the server task, so the task's
                ' checks count toward the result.
                oServer.Wait()
            Finally
                oClient.Shutdown()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A reply cut short by the server closing the link fails the request and frees the link.
    ''' </summary>
    <Fact>
    Public Sub AReplyCutShortByAClosedLinkFailsTheRequest()
        ' The peer is not in a Using block, because the test disposes it midway to close the link.
        Dim oPeer As New Peer
        Dim oClient As New SIGMA("127.0.0.1", oPeer.Port)
        oPeer.Take(34)
        ' Only 10 of the 32 reply bytes go out before the link closes.
        oPeer.Send(Frame(32, 1).Take(10).ToArray())
        oPeer.Dispose()
        ' The request runs on a task with a 10-second limit, so a client left waiting for the rest
        ' of the reply fails the test instead of hanging it. Nothing fills the two ByRef dates.
        Assert.True(Task.Run(Function() oClient.GetServerTime(Nothing, Nothing)).Wait(10000))
        oClient.Shutdown()
    End Sub

End Class
