' Packs requests and decodes replies for a binary protocol used by Prophecy, covering tags, event
' categories, event lists and counts, acknowledgements, trends, class names, messages, groups and
' alias names. Every class except ProphecyTagInfo pairs a ToByteArray request packer with getters
' that read one field each from a reply byte array passed in on every call. Requests are
' zero-filled arrays whose payload starts at offset 28 or later, and ToByteArray never copies the
' Header field into them. The getters keep no reply state, so one instance can decode any number
' of buffers. Numbers are read and written in host byte order, as BitConverter does; text fields
' are fixed-width, zero-terminated ASCII.
Imports UHMIClient.UHMI

Partial Friend Class Prophecy

    ' -----------------------------------------------------------------------
    Partial Private Class ProphecyTagInfo

        ' Byte offsets of data
        Public ReadOnly Property Offset(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
            Get
                ' Tag records sit back to back in the reply, 278 bytes each, and tag nTagIndex
                ' starts 278 * nTagIndex bytes after tag 0. For tag 2 the double is read at 100 +
                ' 556 = 656. Every getter in this class uses that stride with its own base, and
                ' each base is 44 less than the same field in ProphecyNamedTagInfo: 100 here, 144
                ' there.
                Offset = BitConverter.ToDouble(bByteArray, 100 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property ClassMask(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                ' The index is not range-checked here; BitConverter throws if the record would run
                ' past the end of the buffer.
                ClassMask = BitConverter.ToInt32(bByteArray, 108 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property Flags(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                Flags = BitConverter.ToInt32(bByteArray, 112 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property UserItem1(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                UserItem1 = BitConverter.ToInt32(bByteArray, 116 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property UserItem2(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                UserItem2 = BitConverter.ToInt32(bByteArray, 120 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property MessageId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                ' MessageId covers 124 to 127 and TrendId starts at 132, so bytes 128 to 131 of
                ' each record are not decoded by this class.
                MessageId = BitConverter.ToInt32(bByteArray, 124 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property TrendId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                TrendId = BitConverter.ToInt32(bByteArray, 132 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property Description(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As String
            Get
                Dim nIndex As Integer
                ' The text ends at the first zero byte inside its fixed-width field. IndexOf
                ' returns that byte's absolute position, or -1 when the whole width holds text, in
                ' which case the full width is used. For tag 1 the field starts at 278 + 136 =
                ' 414, so a zero at 420 gives a length of 6.
                nIndex = Array.IndexOf(bByteArray, CByte(0), (nTagIndex * 278) + 136, ProphecyTagDescriptionLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagDescriptionLength
                Else
                    nIndex = nIndex - ((nTagIndex * 278) + 136)
                End If
                ' Encoding.ASCII turns any byte above 127 into '?', so text outside ASCII does not
                ' survive decoding.
                Description = System.Text.Encoding.ASCII.GetString(bByteArray, (nTagIndex * 278) + 136, nIndex)
            End Get
        End Property

        Public ReadOnly Property Units(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As String
            Get
                Dim nIndex As Integer
                ' Same terminator search as Description, over a field that starts 264 bytes into
                ' the record and is ProphecyTagUnitsLength bytes wide.
                nIndex = Array.IndexOf(bByteArray, CByte(0), (nTagIndex * 278) + 264, ProphecyTagUnitsLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagUnitsLength
                Else
                    nIndex = nIndex - ((nTagIndex * 278) + 264)
                End If
                Units = System.Text.Encoding.ASCII.GetString(bByteArray, (nTagIndex * 278) + 264, nIndex)
            End Get
        End Property

        Public ReadOnly Property TrendSampleRate(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
            Get
                ' This double begins at 296, which is 32 bytes after the Units field starts.
                TrendSampleRate = BitConverter.ToDouble(bByteArray, 296 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property TrendReductionRate(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                ' This is a two-byte field, so EventId follows at 306 and is not four-byte
                ' aligned.
                TrendReductionRate = BitConverter.ToInt16(bByteArray, 304 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property EventId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                EventId = BitConverter.ToInt32(bByteArray, 306 + (nTagIndex * 278))
            End Get
        End Property

        Public ReadOnly Property GroupId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                ' GroupId ends 314 + 278 * nTagIndex bytes into the buffer, so decoding tag n
                ' needs a reply at least that long.
                GroupId = BitConverter.ToInt32(bByteArray, 310 + (nTagIndex * 278))
            End Get
        End Property

    End Class

    ' -----------------------------------------------------------------------
    ' Request data class
    Private Class ProphecyNamedTagInfo

        ''' <summary>
        ''' ToByteArray does not copy Header, so bytes 0 to 27 of the packed request stay zero.
        ''' </summary>
        Public Header As New ProphecyHeader

        ''' <summary>
        ''' Fixed buffer of ProphecyTagNameLength bytes. The caller writes the ASCII name into it,
        ''' and any unused trailing bytes stay zero, which is the terminator the name getters in
        ''' this file look for.
        ''' </summary>
        Public bTagName(ProphecyTagNameLength - 1) As Byte

        Public Function ToByteArray() As Byte()

            ' The request is 84 bytes (bounds 0 to 83) and the name is copied to offset 28.
            ' Array.Copy throws if 28 + ProphecyTagNameLength is more than 84, or if bTagName was
            ' replaced with a shorter array.
            Dim bByteArray(83) As Byte

            ' Pack data into byte array
            System.Array.Copy(bTagName, 0, bByteArray, 28, ProphecyTagNameLength)

            ' Return byte array
            Return bByteArray

        End Function

        ' byte offsets to return data
        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' In the reply the status is read at 76 and the tag fields follow from 80, all
                ' past the 84-byte request size. Default lets a caller write instance(reply) to
                ' get the status.
                Status = BitConverter.ToInt32(bByteArray, 76)
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte) As Integer
            Get
                TagId = BitConverter.ToInt32(bByteArray, 80)
            End Get
        End Property

        Public ReadOnly Property TagName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The returned name starts at 84, the same offset as the request's upper bound
                ' plus one, and is read with the same zero-terminator rule as the other text
                ' fields.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 84, ProphecyTagNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagNameLength
                Else
                    nIndex = nIndex - 84
                End If
                TagName = System.Text.Encoding.ASCII.GetString(bByteArray, 84, nIndex)
            End Get
        End Property

        Public ReadOnly Property DataType(ByVal bByteArray() As Byte) As Tag.DataType
            Get

                ' Only the four numeric type codes are passed through. Any other stored short
                ' becomes Undefined, so this getter never returns a code outside those five
                ' values.
                Dim nValue As Short = BitConverter.ToInt16(bByteArray, 132)

                Select Case nValue
                    Case Tag.DataType.Int16, _
                         Tag.DataType.Int32, _
                         Tag.DataType.Real32, _
                         Tag.DataType.Real64
                        DataType = nValue

                    Case Else
                        DataType = Tag.DataType.Undefined

                End Select

            End Get
        End Property

        Public ReadOnly Property Size(ByVal bByteArray() As Byte) As Short
            Get
                ' Size is a two-byte field at 134, which puts the following double at 136.
                Size = BitConverter.ToInt16(bByteArray, 134)
            End Get
        End Property

        Public ReadOnly Property ScaleFactor(ByVal bByteArray() As Byte) As Double
            Get
                ScaleFactor = BitConverter.ToDouble(bByteArray, 136)
            End Get
        End Property

        Public ReadOnly Property Offset(ByVal bByteArray() As Byte) As Double
            Get
                Offset = BitConverter.ToDouble(bByteArray, 144)
            End Get
        End Property

        Public ReadOnly Property ClassMask(ByVal bByteArray() As Byte) As Integer
            Get
                ClassMask = BitConverter.ToInt32(bByteArray, 152)
            End Get
        End Property

        Public ReadOnly Property Flags(ByVal bByteArray() As Byte) As Integer
            Get
                Flags = BitConverter.ToInt32(bByteArray, 156)
            End Get
        End Property

        Public ReadOnly Property UserItem1(ByVal bByteArray() As Byte) As Integer
            Get
                UserItem1 = BitConverter.ToInt32(bByteArray, 160)
            End Get
        End Property

        Public ReadOnly Property UserItem2(ByVal bByteArray() As Byte) As Integer
            Get
                UserItem2 = BitConverter.ToInt32(bByteArray, 164)
            End Get
        End Property

        Public ReadOnly Property MessageId(ByVal bByteArray() As Byte) As Integer
            Get
                MessageId = BitConverter.ToInt32(bByteArray, 168)
            End Get
        End Property

        Public ReadOnly Property TrendId(ByVal bByteArray() As Byte) As Integer
            Get
                ' MessageId ends at 171, so bytes 172 to 175 are skipped before TrendId.
                TrendId = BitConverter.ToInt32(bByteArray, 176)
            End Get
        End Property

        Public ReadOnly Property Description(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The description field starts at 180 and is ProphecyTagDescriptionLength bytes
                ' wide; the terminator rule is the same as for TagName.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 180, ProphecyTagDescriptionLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagDescriptionLength
                Else
                    nIndex = nIndex - 180
                End If
                Description = System.Text.Encoding.ASCII.GetString(bByteArray, 180, nIndex)
            End Get
        End Property

        Public ReadOnly Property Units(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' Units starts at 308, which is 128 bytes after Description.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 308, ProphecyTagUnitsLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagUnitsLength
                Else
                    nIndex = nIndex - 308
                End If
                Units = System.Text.Encoding.ASCII.GetString(bByteArray, 308, nIndex)
            End Get
        End Property

        Public ReadOnly Property TrendSampleRate(ByVal bByteArray() As Byte) As Double
            Get
                TrendSampleRate = BitConverter.ToDouble(bByteArray, 340)
            End Get
        End Property

        Public ReadOnly Property TrendReductionRate(ByVal bByteArray() As Byte) As Short
            Get
                ' This is a two-byte field at 348, so EventId begins at 350.
                TrendReductionRate = BitConverter.ToInt16(bByteArray, 348)
            End Get
        End Property

        Public ReadOnly Property EventId(ByVal bByteArray() As Byte) As Integer
            Get
                EventId = BitConverter.ToInt32(bByteArray, 350)
            End Get
        End Property

        Public ReadOnly Property GroupId(ByVal bByteArray() As Byte) As Integer
            Get
                ' GroupId covers 354 to 357, so a reply must be at least 358 bytes long to decode
                ' every field of this class.
                GroupId = BitConverter.ToInt32(bByteArray, 354)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Requests one event category by id and decodes its name, colors and flags from the reply.
    ''' </summary>
    Private Class ProphecyEventCategoryInfo

        Public Header As New ProphecyHeader

        Public lEventCategoryId As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 36 bytes: the id goes at 28 to 31, and 32 to 35 stay zero.
            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lEventCategoryId), 0, bByteArray, 28, 4)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' This class reads the status at 32, not at 28 like several other classes in this
                ' file, and the category fields follow at 36.
                Status = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property EventCategoryId(ByVal bByteArray() As Byte) As Integer
            Get
                EventCategoryId = BitConverter.ToInt32(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property EventCategoryName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The name field starts at 40 and is ProphecyEventCategoryNameLength bytes wide.
                ' ForeColor starts at 72, 32 bytes after the name.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 40, ProphecyEventCategoryNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyEventCategoryNameLength
                Else
                    nIndex = nIndex - 40
                End If
                EventCategoryName = System.Text.Encoding.ASCII.GetString(bByteArray, 40, nIndex)
            End Get
        End Property

        Public ReadOnly Property ForeColor(ByVal bByteArray() As Byte) As Integer
            Get
                ' Both colors are returned as raw Int32 values, with no conversion to a color
                ' type.
                ForeColor = BitConverter.ToInt32(bByteArray, 72)
            End Get
        End Property

        Public ReadOnly Property BackColor(ByVal bByteArray() As Byte) As Integer
            Get
                BackColor = BitConverter.ToInt32(bByteArray, 76)
            End Get
        End Property

        Public ReadOnly Property Flags(ByVal bByteArray() As Byte) As Integer
            Get
                Flags = BitConverter.ToInt32(bByteArray, 80)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Builds a paged event query from a direction, start index, category mask, time window and
    ''' optional event ids, then decodes the fixed-size event records in the reply.
    ''' </summary>
    Private Class ProphecyEventList

        Public Header As New ProphecyHeader

        Public nDirection As Short
        Public nStartIndex As Short
        Public lCategoryMask As Integer

        Public dlStartTime As Long
        Public dlEndTime As Long

        ''' <summary>
        ''' This field is private and set only by the constructor. It fixes both the request size
        ''' and how many lEventId entries are packed. nEventQty is a separate count, packed at 32.
        ''' </summary>
        Dim nEventIdQty As Short
        Public nEventQty As Short
        Public lEventId() As Integer

        Public Sub New(ByVal nQuantity As Short)

            ' When nQuantity is 0 or less, lEventId stays Nothing. With 0 this is harmless,
            ' because the packing loop runs from 0 to -1 and never touches the array.
            If nQuantity > 0 Then
                ReDim lEventId(0 To nQuantity - 1)
            End If
            nEventIdQty = nQuantity

        End Sub

        Public Function ToByteArray() As Byte()

            Dim nIndex As Short
            ' The request is 60 + 4 * nEventIdQty bytes. With three ids the upper bound is 59 + 12
            ' = 71, giving 72 bytes with ids at 60, 64 and 68. Bytes 28 to 31 are left zero.
            Dim bByteArray(59 + nEventIdQty * 4) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(nEventQty), 0, bByteArray, 32, 2)
            System.Array.Copy(BitConverter.GetBytes(nDirection), 0, bByteArray, 34, 2)
            System.Array.Copy(BitConverter.GetBytes(nStartIndex), 0, bByteArray, 36, 2)
            System.Array.Copy(BitConverter.GetBytes(lCategoryMask), 0, bByteArray, 38, 4)
            System.Array.Copy(BitConverter.GetBytes(dlStartTime), 0, bByteArray, 42, 8)
            System.Array.Copy(BitConverter.GetBytes(dlEndTime), 0, bByteArray, 50, 8)
            ' The id count goes at 58, just before the id list, and ids are written in array
            ' order.
            System.Array.Copy(BitConverter.GetBytes(nEventIdQty), 0, bByteArray, 58, 2)
            ' lEventId must hold at least nEventIdQty entries. If a caller assigns a shorter array
            ' after construction, this loop throws.
            For nIndex = 0 To nEventIdQty - 1
                System.Array.Copy(BitConverter.GetBytes(lEventId(nIndex)), 0, bByteArray, 60 + (nIndex * 4), 4)
            Next

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The reply head is a status at 28, the returned event count at 32, and an
                ' eight-byte request time at 34 to 41; the event records start at 42.
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property EventQty(ByVal bByteArray() As Byte) As Short
            Get
                EventQty = BitConverter.ToInt16(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property RequestTime(ByVal bByteArray() As Byte) As Long
            Get
                RequestTime = BitConverter.ToInt64(bByteArray, 34)
            End Get
        End Property

        Public ReadOnly Property EventId(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Integer
            Get
                ' Events are 252-byte records, and event i begins at 42 + 252 * i. For event 1 the
                ' id is at 294 and the message begins at 298.
                EventId = BitConverter.ToInt32(bByteArray, 42 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property Message(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As String
            Get
                Dim nIndex As Integer
                ' The message field starts four bytes into the record, after the id, and is
                ' ProphecyEventMessageLength bytes wide; the terminator rule is the same as for
                ' the tag text fields.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 46 + (nEventIndex * 252), ProphecyEventMessageLength)
                If nIndex < 0 Then
                    nIndex = ProphecyEventMessageLength
                Else
                    nIndex = nIndex - (46 + (nEventIndex * 252))
                End If
                Message = System.Text.Encoding.ASCII.GetString(bByteArray, 46 + (nEventIndex * 252), nIndex)
            End Get
        End Property

        Public ReadOnly Property ClassMask(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Integer
            Get
                ClassMask = BitConverter.ToInt32(bByteArray, 174 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Integer
            Get
                TagId = BitConverter.ToInt32(bByteArray, 178 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property TagIndex(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Integer
            Get
                TagIndex = BitConverter.ToInt32(bByteArray, 182 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property TagName(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As String
            Get
                Dim nIndex As Integer
                ' The tag name starts 144 bytes into the record, after the class mask, tag id and
                ' tag index.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 186 + (nEventIndex * 252), ProphecyTagNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagNameLength
                Else
                    nIndex = nIndex - (186 + (nEventIndex * 252))
                End If
                TagName = System.Text.Encoding.ASCII.GetString(bByteArray, 186 + (nEventIndex * 252), nIndex)
            End Get
        End Property

        Public ReadOnly Property CategoryId(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Integer
            Get
                CategoryId = BitConverter.ToInt32(bByteArray, 234 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property CategoryName(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As String
            Get
                Dim nIndex As Integer
                ' The category name starts 196 bytes into the record and is
                ' ProphecyEventCategoryNameLength bytes wide.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 238 + (nEventIndex * 252), ProphecyEventCategoryNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyEventCategoryNameLength
                Else
                    nIndex = nIndex - (238 + (nEventIndex * 252))
                End If
                CategoryName = System.Text.Encoding.ASCII.GetString(bByteArray, 238 + (nEventIndex * 252), nIndex)
            End Get
        End Property

        Public ReadOnly Property EventTime(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Long
            Get
                ' The three eight-byte times sit at 270, 278 and 286 plus 252 * i. AcknowledgeTime
                ' ends at 294 + 252 * i, exactly where the next record begins.
                EventTime = BitConverter.ToInt64(bByteArray, 270 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property ClearTime(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Long
            Get
                ClearTime = BitConverter.ToInt64(bByteArray, 278 + (nEventIndex * 252))
            End Get
        End Property

        Public ReadOnly Property AcknowledgeTime(ByVal bByteArray() As Byte, ByVal nEventIndex As Integer) As Long
            Get
                AcknowledgeTime = BitConverter.ToInt64(bByteArray, 286 + (nEventIndex * 252))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Sends a request time and reads back a short status for it.
    ''' </summary>
    Private Class ProphecyEventListStatus

        ' Declare header
        Public Header As New ProphecyHeader

        Public dlRequestTime As Long

        Public Function ToByteArray() As Byte()

            ' The request is 40 bytes: 28 to 31 stay zero and the time fills 32 to 39.
            Dim bByteArray(39) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(dlRequestTime), 0, bByteArray, 32, 8)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property RequestStatus(ByVal bByteArray() As Byte) As Short
            Get
                ' RequestStatus is read at 40, past the end of the request layout, so the reply
                ' must be at least 42 bytes.
                RequestStatus = BitConverter.ToInt16(bByteArray, 40)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Sends a category mask and request time, then reads four Int32 counts from the reply.
    ''' </summary>
    Private Class ProphecyEventListStats

        Public Header As New ProphecyHeader

        Public dlRequestTime As Long
        Public lCategoryMask As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 40 bytes, with the mask at 28 to 31 and the time at 32 to 39.
            Dim bByteArray(39) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lCategoryMask), 0, bByteArray, 28, 4)
            System.Array.Copy(BitConverter.GetBytes(dlRequestTime), 0, bByteArray, 32, 8)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The reply status is read at 28, the same position that holds the mask in the
                ' request.
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property RequestStatus(ByVal bByteArray() As Byte) As Short
            Get
                RequestStatus = BitConverter.ToInt16(bByteArray, 40)
            End Get
        End Property

        Public ReadOnly Property TotalCount(ByVal bByteArray() As Byte) As Integer
            Get
                ' The four counts sit at 42, 46, 50 and 54, so the reply must be at least 58
                ' bytes.
                TotalCount = BitConverter.ToInt32(bByteArray, 42)
            End Get
        End Property

        Public ReadOnly Property ActiveCount(ByVal bByteArray() As Byte) As Integer
            Get
                ActiveCount = BitConverter.ToInt32(bByteArray, 46)
            End Get
        End Property

        Public ReadOnly Property InactiveCount(ByVal bByteArray() As Byte) As Integer
            Get
                InactiveCount = BitConverter.ToInt32(bByteArray, 50)
            End Get
        End Property

        Public ReadOnly Property UnacknowledgedCount(ByVal bByteArray() As Byte) As Integer
            Get
                UnacknowledgedCount = BitConverter.ToInt32(bByteArray, 54)
            End Get
        End Property

    End Class

    Private Class ProphecyAcknowledgeEvents

        Public Header As New ProphecyHeader

        Public lClassMask As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 36 bytes: the class mask goes at 28 and 32 to 35 stay zero.
            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lClassMask), 0, bByteArray, 28, 4)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' As with the other 36-byte requests in this file, the status is read at 32.
                Status = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

    End Class

    Private Class ProphecyTrendSample

        Public Header As New ProphecyHeader
        Public lSamples As Integer

        Public dlStartTime As Long
        Public lReductionFactor As Integer

        ''' <summary>
        ''' This is the tag-id count used by ToByteArray. It changes only through the constructors
        ''' and the Quantity setter, which keeps it in step with lTagId.
        ''' </summary>
        Dim nTagIdQty As Short
        Public lTagId() As Integer

        Public Sub New()

            ' lTagId stays Nothing here, but with a count of 0 the packing loop never reads it, so
            ' a request without ids can still be packed.
            nTagIdQty = 0

        End Sub

        Public Sub New(ByVal nQuantity As Short)

            ' With nQuantity 0 this gives an empty array (bounds 0 to -1).
            ReDim lTagId(0 To nQuantity - 1)
            nTagIdQty = nQuantity

        End Sub

        Public Function ToByteArray() As Byte()

            Dim nIndex As Short
            ' The request is 50 + 4 * n bytes. With two tag ids the upper bound is 57, giving 58
            ' bytes with ids at 50 and 54. Bytes 28 to 31 stay zero.
            Dim bByteArray(49 + nTagIdQty * 4) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lSamples), 0, bByteArray, 32, 4)
            System.Array.Copy(BitConverter.GetBytes(dlStartTime), 0, bByteArray, 36, 8)
            System.Array.Copy(BitConverter.GetBytes(lReductionFactor), 0, bByteArray, 44, 4)
            System.Array.Copy(BitConverter.GetBytes(nTagIdQty), 0, bByteArray, 48, 2)
            For nIndex = 0 To nTagIdQty - 1
                System.Array.Copy(BitConverter.GetBytes(lTagId(nIndex)), 0, bByteArray, 50 + (nIndex * 4), 4)
            Next

            ToByteArray = bByteArray

        End Function

        Public Property Quantity() As Integer
            Get
                Quantity = nTagIdQty
            End Get
            Set(ByVal Value As Integer)
                ' ReDim without Preserve drops any ids already stored, so set Quantity before
                ' filling lTagId. Value must fit in a Short for the conversion on the next line to
                ' succeed.
                ReDim lTagId(0 To Value - 1)
                nTagIdQty = CType(Value, Short)
            End Set
        End Property

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The reply status is read at 28, four bytes before the first request field.
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property Samples(ByVal bByteArray() As Byte) As Integer
            Get
                Samples = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property SampleRateMs(ByVal bByteArray() As Byte) As Double
            Get
                ' In the reply, the eight bytes at 36 that carried dlStartTime in the request are
                ' read as a double sample rate.
                SampleRateMs = BitConverter.ToDouble(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property ReductionRate(ByVal bByteArray() As Byte) As Integer
            Get
                ReductionRate = BitConverter.ToInt32(bByteArray, 44)
            End Get
        End Property

    End Class

    Private Class ProphecyTrendTime

        Public Header As New ProphecyHeader

        Public lTrendId As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 32 bytes, and its only payload is the trend id at 28 to 31.
            Dim bByteArray(31) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lTrendId), 0, bByteArray, 28, 4)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property TrendTime(ByVal bByteArray() As Byte) As Long
            Get
                ' TrendTime and SynchTime are read without a length check, so the reply must be at
                ' least 48 bytes; FirstTime is the only getter in this class that checks the
                ' length first.
                TrendTime = BitConverter.ToInt64(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property SynchTime(ByVal bByteArray() As Byte) As Long
            Get
                SynchTime = BitConverter.ToInt64(bByteArray, 40)
            End Get
        End Property

        Public ReadOnly Property FirstTime(ByVal bByteArray() As Byte) As Long
            Get
                ' The 8-byte field at 48 ends at byte 56. It is read only when the reply is at
                ' least 56 bytes long (Header's default MsgLength). Otherwise the value for
                ' DateTime.MinValue is returned instead of reading the bytes.
                If Header(bByteArray) >= 56 Then
                    FirstTime = BitConverter.ToInt64(bByteArray, 48)
                Else
                    FirstTime = ToFileTime(System.DateTime.MinValue)
                End If
            End Get
        End Property

    End Class

    Private Class ProphecyClassName

        Public Header As New ProphecyHeader

        Public lBit As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 32 bytes, with lBit at 28 to 31.
            Dim bByteArray(31) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lBit), 0, bByteArray, 28, 4)

            ToByteArray = bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property ClassName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The class name starts at 32, right after the status, and is
                ' ProphecyClassNameLength bytes wide.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 32, ProphecyClassNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyClassNameLength
                Else
                    nIndex = nIndex - 32
                End If
                ClassName = System.Text.Encoding.ASCII.GetString(bByteArray, 32, nIndex)
            End Get
        End Property

    End Class

    Private Class ProphecyMessageInfo

        Public Header As New ProphecyHeader

        Public lMessageId As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 36 bytes: the message id goes at 28 and 32 to 35 stay zero.
            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lMessageId), 0, bByteArray, 28, 4)

            Return bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The status is read at 32, and the message id comes back at 36.
                Status = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property MessageId(ByVal bByteArray() As Byte) As Integer
            Get
                MessageId = BitConverter.ToInt32(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property MessageName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The name field starts at 40 and is ProphecyMessageNameLength bytes wide. Type is
                ' read at 72, 32 bytes after the name.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 40, ProphecyMessageNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyMessageNameLength
                Else
                    nIndex = nIndex - 40
                End If
                MessageName = System.Text.Encoding.ASCII.GetString(bByteArray, 40, nIndex)
            End Get
        End Property

        Public ReadOnly Property Type(ByVal bByteArray() As Byte) As Integer
            Get
                Type = BitConverter.ToInt32(bByteArray, 72)
            End Get
        End Property

        Public ReadOnly Property InputRateMs(ByVal bByteArray() As Byte) As Double
            Get
                ' The two rates are doubles at 76 and 84, followed by six Int32 sizes from 92 to
                ' 112, so the reply must be at least 116 bytes.
                InputRateMs = BitConverter.ToDouble(bByteArray, 76)
            End Get
        End Property

        Public ReadOnly Property OutputRateMs(ByVal bByteArray() As Byte) As Double
            Get
                OutputRateMs = BitConverter.ToDouble(bByteArray, 84)
            End Get
        End Property

        Public ReadOnly Property InputSize(ByVal bByteArray() As Byte) As Integer
            Get
                InputSize = BitConverter.ToInt32(bByteArray, 92)
            End Get
        End Property

        Public ReadOnly Property OutputSize(ByVal bByteArray() As Byte) As Integer
            Get
                OutputSize = BitConverter.ToInt32(bByteArray, 96)
            End Get
        End Property

        Public ReadOnly Property InputStatusSize(ByVal bByteArray() As Byte) As Integer
            Get
                InputStatusSize = BitConverter.ToInt32(bByteArray, 100)
            End Get
        End Property

        Public ReadOnly Property OutputStatusSize(ByVal bByteArray() As Byte) As Integer
            Get
                OutputStatusSize = BitConverter.ToInt32(bByteArray, 104)
            End Get
        End Property

        Public ReadOnly Property InfoSize(ByVal bByteArray() As Byte) As Integer
            Get
                InfoSize = BitConverter.ToInt32(bByteArray, 108)
            End Get
        End Property

        Public ReadOnly Property ConfigSize(ByVal bByteArray() As Byte) As Integer
            Get
                ConfigSize = BitConverter.ToInt32(bByteArray, 112)
            End Get
        End Property

    End Class

    Private Class ProphecyMessageStats

        Public Header As New ProphecyHeader

        Public lMessageId As Integer

        Public Function ToByteArray() As Byte()

            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lMessageId), 0, bByteArray, 28, 4)

            Return bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The status is read at 32. Four status and sequence-number pairs of Int32 values
                ' follow from 36 to 67, so the reply must be at least 68 bytes.
                Status = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property InputStatus(ByVal bByteArray() As Byte) As Integer
            Get
                InputStatus = BitConverter.ToInt32(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property InputSN(ByVal bByteArray() As Byte) As Integer
            Get
                InputSN = BitConverter.ToInt32(bByteArray, 40)
            End Get
        End Property

        Public ReadOnly Property OutputStatus(ByVal bByteArray() As Byte) As Integer
            Get
                OutputStatus = BitConverter.ToInt32(bByteArray, 44)
            End Get
        End Property

        Public ReadOnly Property OutputSN(ByVal bByteArray() As Byte) As Integer
            Get
                OutputSN = BitConverter.ToInt32(bByteArray, 48)
            End Get
        End Property

        Public ReadOnly Property InputStatusStatus(ByVal bByteArray() As Byte) As Integer
            Get
                InputStatusStatus = BitConverter.ToInt32(bByteArray, 52)
            End Get
        End Property

        Public ReadOnly Property InputStatusSN(ByVal bByteArray() As Byte) As Integer
            Get
                InputStatusSN = BitConverter.ToInt32(bByteArray, 56)
            End Get
        End Property

        Public ReadOnly Property OutputStatusStatus(ByVal bByteArray() As Byte) As Integer
            Get
                OutputStatusStatus = BitConverter.ToInt32(bByteArray, 60)
            End Get
        End Property

        Public ReadOnly Property OutputStatusSN(ByVal bByteArray() As Byte) As Integer
            Get
                OutputStatusSN = BitConverter.ToInt32(bByteArray, 64)
            End Get
        End Property

    End Class

    Private Class ProphecyGroupInfo

        Public Header As New ProphecyHeader

        Public lGroupId As Integer

        Public Function ToByteArray() As Byte()

            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lGroupId), 0, bByteArray, 28, 4)

            Return bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Status = BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

        Public ReadOnly Property GroupId(ByVal bByteArray() As Byte) As Integer
            Get
                GroupId = BitConverter.ToInt32(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property ParentGroupId(ByVal bByteArray() As Byte) As Integer
            Get
                ParentGroupId = BitConverter.ToInt32(bByteArray, 40)
            End Get
        End Property

        Public ReadOnly Property GroupName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The group name field reuses ProphecyTagNameLength as its width and starts at 44,
                ' after the group id and parent id.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 44, ProphecyTagNameLength)
                If nIndex < 0 Then
                    nIndex = ProphecyTagNameLength
                Else
                    nIndex = nIndex - 44
                End If
                GroupName = System.Text.Encoding.ASCII.GetString(bByteArray, 44, nIndex)
            End Get
        End Property

        Public ReadOnly Property Description(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer
                ' The description width is a literal 128 bytes starting at 92, so the reply must
                ' be at least 220 bytes.
                nIndex = Array.IndexOf(bByteArray, CByte(0), 92, 128)
                If nIndex < 0 Then
                    nIndex = 128
                Else
                    nIndex = nIndex - 92
                End If
                Description = System.Text.Encoding.ASCII.GetString(bByteArray, 92, nIndex)
            End Get
        End Property

    End Class

    Partial Private Class ProphecyAliasName

        Public Header As New ProphecyHeader

        Public lTagId As Integer
        Public lAliasIndex As Integer

        Public Function ToByteArray() As Byte()

            ' The request is 36 bytes, with the tag id at 28 and the alias index at 32.
            Dim bByteArray(35) As Byte

            ' Pack data into byte array
            System.Array.Copy(BitConverter.GetBytes(lTagId), 0, bByteArray, 28, 4)
            System.Array.Copy(BitConverter.GetBytes(lAliasIndex), 0, bByteArray, 32, 4)

            Return bByteArray

        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                ' The reply status is read at 28, the same position the tag id used in the
                ' request.
                Status = BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

    End Class

End Class
