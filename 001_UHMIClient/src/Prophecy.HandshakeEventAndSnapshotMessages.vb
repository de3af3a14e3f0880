' Builds request buffers and decodes reply buffers for a binary message protocol with fixed
' offsets, covering handshakes, event registration and polling, snapshot creation and listing,
' snapshot file transfer and folder listing, and reads the records of a snapshot file. Each nested
' message class keeps its request fields as public members, and its ToByteArray writes them at or
' after byte 28, leaving bytes 0 to 27 zero and never touching the Header member. Replies are
' decoded by indexed read-only properties that take the received array and read straight from it,
' and every Status property reads an Int32 at offset 28. Numbers go through BitConverter in the
' machine's byte order, and text fields are ASCII up to the first zero byte or the full field
' width. The snapshot file classes instead take consecutive fields from a BinaryReader, so each
' record must be read in file order.
Partial Friend Class Prophecy

#Region "Prophecy Classes"

    Partial Private Class ProphecyAliasName

        Public ReadOnly Property AliasName(ByVal bByteArray() As Byte) As String
            Get
                Dim nIndex As Integer

                ' Array.IndexOf searches only the ProphecyTagNameLength bytes from 32 and returns
                ' an absolute index, so 32 is subtracted to get a length: a zero byte at index 37
                ' gives a 5-character name, and no zero byte gives the whole field width.
                nIndex = Array.IndexOf(bByteArray, CByte(&H0), 32, ProphecyTagNameLength)
                If (nIndex < 0) Then
                    nIndex = ProphecyTagNameLength
                Else
                    nIndex -= 32
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 32, nIndex))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Handshake by numeric tag ids: the 36-byte request carries the request tag id at 28 and the
    ''' response tag id at 32, and the reply carries the status at 28 and the handshake id at 32.
    ''' </summary>
    Private Class ProphecyHandshake

        Public Header As ProphecyHeader = New ProphecyHeader
        Public lRequestTagId As Integer
        Public lResponseTagId As Integer

        Public Function ToByteArray() As Byte()
            ' Dim (35) allocates 36 bytes, indices 0 to 35, so the second Int32 ends exactly on
            ' the last byte.
            Dim bByteArray(35) As Byte

            Array.Copy(System.BitConverter.GetBytes(lRequestTagId), 0, bByteArray, 28, 4)
            Array.Copy(System.BitConverter.GetBytes(lResponseTagId), 0, bByteArray, 32, 4)

            Return (bByteArray)
        End Function

        ''' <summary>
        ''' As the Default property, indexing an instance with a reply buffer, such as
        ''' oHandshake(bReply), returns this value; the other message classes use the same pattern.
        ''' </summary>
        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        ''' <summary>
        ''' Use only on a reply buffer: in a request built by ToByteArray, offset 32 holds
        ''' lResponseTagId instead.
        ''' </summary>
        Public ReadOnly Property HandshakeId(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 32))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The same handshake keyed by tag names instead of ids; the reply layout matches
    ''' ProphecyHandshake, with the status at 28 and the handshake id at 32.
    ''' </summary>
    Private Class ProphecyHandshakeNamed

        Public Header As ProphecyHeader = New ProphecyHeader
        ''' <summary>
        ''' ToByteArray always copies the full ProphecyTagNameLength bytes, so assigning a shorter
        ''' array to either name field makes Array.Copy throw.
        ''' </summary>
        Public bRequestTagName() As Byte = New Byte(ProphecyTagNameLength - 1) {}
        Public bResponseTagName() As Byte = New Byte(ProphecyTagNameLength - 1) {}

        Public Function ToByteArray() As Byte()
            ' 124 bytes: names start at 28 and 76, which leaves 48 bytes for each, so
            ' ProphecyTagNameLength must not exceed 48 or the second copy runs past the end.
            Dim bByteArray(123) As Byte
            Array.Copy(bRequestTagName, 0, bByteArray, 28, ProphecyTagNameLength)
            Array.Copy(bResponseTagName, 0, bByteArray, 76, ProphecyTagNameLength)
            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property HandshakeId(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 32))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Request holding only a handshake id at 28 in a 36-byte buffer, with bytes 32 to 35 left
    ''' zero; only the reply's status is decoded.
    ''' </summary>
    Private Class ProphecyHandshakeStatus

        Public Header As ProphecyHeader = New ProphecyHeader
        Public lHandshakeId As Integer

        Public Function ToByteArray() As Byte()
            Dim bByteArray(35) As Byte

            Array.Copy(System.BitConverter.GetBytes(lHandshakeId), 0, bByteArray, 28, 4)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Event registration: a fixed 290-byte part (event id, expression text, tag count) followed by
    ''' one 54-byte record per tag; the reply holds a function status and then a status and id pair
    ''' for each tag.
    ''' </summary>
    Private Class ProphecySetClientEvent

        Public Header As ProphecyHeader = New ProphecyHeader
        Public lEventId As Integer
        Public bEventExpression() As Byte = New Byte(ProphecyExpressionLength - 1) {}

        ''' <summary>
        ''' The tag count written into the buffer; it changes only together with the four per-tag
        ''' arrays, which keeps their lengths equal to it.
        ''' </summary>
        Private nTagQty As Short = 0
        Public bTagName(,) As Byte
        Public nDataType() As Short
        Public nOffset() As Short
        Public nSize() As Short

        ''' <summary>
        ''' Leaves the per-tag arrays unallocated and the count at zero, so ToByteArray yields a
        ''' 290-byte request with no tag records until Quantity is set.
        ''' </summary>
        Public Sub New()
            'Do nothing
        End Sub

        ''' <summary>
        ''' Gives every per-tag array lQuantity entries, with one ProphecyTagNameLength-byte row of
        ''' bTagName per tag; the count is then narrowed into the Short field.
        ''' </summary>
        Public Sub New(ByVal lQuantity As Integer)
            ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
            ReDim nDataType(lQuantity - 1)
            ReDim nOffset(lQuantity - 1)
            ReDim nSize(lQuantity - 1)
            nTagQty = lQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim nTagIndex As Short,
                nByteIndex As Short
            ' 290 bytes plus 54 per tag: two tags give 398 bytes, indices 0 to 397.
            Dim bByteArray(290 + (nTagQty * 54) - 1) As Byte

            Array.Copy(System.BitConverter.GetBytes(lEventId), 0, bByteArray, 28, 4)
            ' The expression slot runs from 32 up to the tag count at 288, so the full
            ' ProphecyExpressionLength copy has to fit in those 256 bytes.
            Array.Copy(bEventExpression, 0, bByteArray, 32, ProphecyExpressionLength)
            Array.Copy(System.BitConverter.GetBytes(nTagQty), 0, bByteArray, 288, 2)
            For nTagIndex = 0 To nTagQty - 1

                ' Copies one row of the two-dimensional name array byte by byte, since Array.Copy
                ' needs arrays of equal rank; the data type goes at record offset 48, so names
                ' must fit in 48 bytes.
                For nByteIndex = 0 To ProphecyTagNameLength - 1
                    bByteArray(290 + (nTagIndex * 54) + nByteIndex) = bTagName(nTagIndex, nByteIndex)
                Next

                ' Tag i's record starts at 290 + 54*i, with the name at +0, data type at +48,
                ' offset at +50 and size at +52; for i = 1 these fall at 344, 392, 394 and 396.
                Array.Copy(System.BitConverter.GetBytes(nDataType(nTagIndex)), 0, bByteArray, 338 + (nTagIndex * 54), 2)
                Array.Copy(System.BitConverter.GetBytes(nOffset(nTagIndex)), 0, bByteArray, 340 + (nTagIndex * 54), 2)
                Array.Copy(System.BitConverter.GetBytes(nSize(nTagIndex)), 0, bByteArray, 342 + (nTagIndex * 54), 2)
            Next
            Return (bByteArray)
        End Function

        ''' <summary>
        ''' Setting reallocates all four arrays with ReDim and no Preserve, which discards any
        ''' names, types, offsets and sizes already filled in, so set it before filling them.
        ''' </summary>
        Public Property Quantity() As Integer
            Get
                Return (nTagQty)
            End Get
            Set(ByVal Value As Integer)
                ReDim bTagName(Value - 1, ProphecyTagNameLength - 1)
                ReDim nDataType(Value - 1)
                ReDim nOffset(Value - 1)
                ReDim nSize(Value - 1)
                nTagQty = Value
            End Set
        End Property

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        ''' <summary>
        ''' Reads the same Int32 at 28 as the Default Status property.
        ''' </summary>
        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        ''' <summary>
        ''' Per-tag reply entries are 8 bytes from 34, status first and then id: tag 2's status is
        ''' at 50 and its id at 54. Bytes 32 and 33 are read by none of these accessors.
        ''' </summary>
        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 8)))
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 38 + (nTagIndex * 8)))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Cancels an event by id: a 32-byte request with only lEventId at 28, and a reply whose status
    ''' is at the same offset.
    ''' </summary>
    Private Class ProphecyCancelClientEvent

        Public Header As ProphecyHeader = New ProphecyHeader
        Public lEventId As Integer

        Public Function ToByteArray() As Byte()
            Dim bByteArray(31) As Byte

            Array.Copy(System.BitConverter.GetBytes(lEventId), 0, bByteArray, 28, 4)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Event poll: the request is 28 bytes with no payload, and the reply holds status, event id, a
    ''' 64-bit event time, a tag count and then tag records of varying length.
    ''' </summary>
    Private Class ProphecyGetClientEvent

        Public Header As ProphecyHeader = New ProphecyHeader

        Public Function ToByteArray() As Byte()
            Return (New Byte(27) {})
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property EventId(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 32))
            End Get
        End Property

        ''' <summary>
        ''' Returned as the raw Int64; no conversion to a date happens here.
        ''' </summary>
        Public ReadOnly Property EventTime(ByVal bByteArray() As Byte) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 36))
            End Get
        End Property

        ''' <summary>
        ''' Int16 count at 44; the first tag record begins right after it, at 46.
        ''' </summary>
        Public ReadOnly Property Quantity(ByVal bByteArray() As Byte) As Short
            Get
                Return (System.BitConverter.ToInt16(bByteArray, 44))
            End Get
        End Property

        ''' <summary>
        ''' Each tag record is a 12-byte fixed part (status Int32 at +0, value size Int16 at +10)
        ''' followed by that many value bytes, so where a record starts depends on every size before
        ''' it.
        ''' </summary>
        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                ' Adds up the sizes of the earlier records, reading each at 56 + 12*n plus the
                ' total so far; with sizes 4 and 8, tag 2 begins at 46 + 24 + 12 = 82. Each call
                ' repeats this walk, so reading every tag takes time that grows with the square of
                ' the count.
                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToInt32(bByteArray, 46 + (nTagIndex * 12) + nSize))
            End Get
        End Property

        ''' <summary>
        ''' Returns the value length at offset 10 of the record, found by the same walk over the
        ''' preceding sizes.
        ''' </summary>
        Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToInt16(bByteArray, 56 + (nTagIndex * 12) + nSize))
            End Get
        End Property

        ''' <summary>
        ''' Value bytes start at offset 12 of the record (58 + 12*i + preceding sizes), read here as
        ''' an Int16; the caller must choose the accessor whose width matches TagSize, since a wider
        ''' read spills into the next record.
        ''' </summary>
        Public ReadOnly Property SingleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToInt16(bByteArray, 58 + (nTagIndex * 12) + nSize))
            End Get
        End Property

        ''' <summary>
        ''' Same position as SingleIntegerTagValue, read as a 4-byte Int32.
        ''' </summary>
        Public ReadOnly Property DoubleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToInt32(bByteArray, 58 + (nTagIndex * 12) + nSize))
            End Get
        End Property

        ''' <summary>
        ''' Same position, read as a 4-byte Single.
        ''' </summary>
        Public ReadOnly Property SingleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Single
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToSingle(bByteArray, 58 + (nTagIndex * 12) + nSize))
            End Get
        End Property

        ''' <summary>
        ''' Same position, read as an 8-byte Double, which needs a tag size of 8.
        ''' </summary>
        Public ReadOnly Property DoubleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
            Get
                Dim nSize As Integer = 0
                Dim nIndex As Short

                For nIndex = 0 To nTagIndex - 1
                    nSize += System.BitConverter.ToInt16(bByteArray, 56 + (nIndex * 12) + nSize)
                Next
                Return (System.BitConverter.ToDouble(bByteArray, 58 + (nTagIndex * 12) + nSize))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Snapshot creation request for the listed tag ids: 238 fixed bytes plus 4 per tag id.
    ''' </summary>
    Private Class ProphecyGenerateSnapshot

        Public Header As ProphecyHeader = New ProphecyHeader
        Public bSnapshotName() As Byte = New Byte(ProphecySnapshotNameLength - 1) {}
        Public bDescription() As Byte = New Byte(ProphecySnapshotDescriptionLength - 1) {}
        Public dlStartTime As Long
        Public lSeconds As Integer
        Public lReductionFactor As Integer

        Public nTagIdQty As Short
        Public lTagId() As Integer

        ''' <summary>
        ''' A quantity of zero leaves lTagId unallocated; the ToByteArray loop then runs no times
        ''' and the request is 238 bytes.
        ''' </summary>
        Public Sub New(ByVal nQuantity As Short)
            If (nQuantity > 0) Then ReDim lTagId(nQuantity - 1)
            nTagIdQty = nQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim nTagIdIndex As Short
            ' Three tag ids give 238 + 12 = 250 bytes, with the ids at 238, 242 and 246.
            Dim bByteArray(238 + (nTagIdQty * 4) - 1) As Byte

            ' Offsets do not follow declaration order: name 28 to 91, start time 92, seconds 100,
            ' reduction factor 104, count 108, description 110 to 237, ids from 238, so the name
            ' and description slots are 64 and 128 bytes wide.
            Array.Copy(bSnapshotName, 0, bByteArray, 28, ProphecySnapshotNameLength)
            Array.Copy(System.BitConverter.GetBytes(dlStartTime), 0, bByteArray, 92, 8)
            Array.Copy(System.BitConverter.GetBytes(lSeconds), 0, bByteArray, 100, 4)
            Array.Copy(System.BitConverter.GetBytes(lReductionFactor), 0, bByteArray, 104, 4)
            Array.Copy(System.BitConverter.GetBytes(nTagIdQty), 0, bByteArray, 108, 2)
            Array.Copy(bDescription, 0, bByteArray, 110, ProphecySnapshotDescriptionLength)
            For nTagIdIndex = 0 To nTagIdQty - 1
                Array.Copy(System.BitConverter.GetBytes(lTagId(nTagIdIndex)), 0, bByteArray, 238 + (nTagIdIndex * 4), 4)
            Next
            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Snapshot listing: the request gives an entry count and a start index, and the reply holds a
    ''' count at 32 followed by 264-byte records from 34.
    ''' </summary>
    Private Class ProphecySnapshotInfo

        Public Header As ProphecyHeader = New ProphecyHeader
        Public nStartIndex As Short
        Public nSnapshotQty As Short

        Public Sub New(ByVal nQuantity As Short)
            nSnapshotQty = nQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim bByteArray(31) As Byte

            ' The count goes at 28 and the start index at 30, the reverse of the field declaration
            ' order.
            Array.Copy(System.BitConverter.GetBytes(nSnapshotQty), 0, bByteArray, 28, 2)
            Array.Copy(System.BitConverter.GetBytes(nStartIndex), 0, bByteArray, 30, 2)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property Quantity(ByVal bByteArray() As Byte) As Short
            Get
                Return (System.BitConverter.ToInt16(bByteArray, 32))
            End Get
        End Property

        ''' <summary>
        ''' Record i starts at 34 + 264*i, with name +0, description +64, system name +192, start
        ''' time +208, seconds +216, file name +220 (36 bytes) and file creation time +256; for i =
        ''' 1 the name begins at 298.
        ''' </summary>
        Public ReadOnly Property SnapshotName(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As String
            Get
                Dim nLength As Integer

                ' The search is limited to this record's name field and returns an absolute index,
                ' hence the subtraction; with no zero byte the name fills the whole field.
                nLength = Array.IndexOf(bByteArray, CByte(&H0), 34 + (nSnapshotIndex * 264), ProphecySnapshotNameLength)
                If nLength < 0 Then
                    nLength = ProphecySnapshotNameLength
                Else
                    nLength -= (34 + (nSnapshotIndex * 264))
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 34 + (nSnapshotIndex * 264), nLength))
            End Get
        End Property

        Public ReadOnly Property Description(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 98 + (nSnapshotIndex * 264), ProphecySnapshotDescriptionLength)
                If nLength < 0 Then
                    nLength = ProphecySnapshotDescriptionLength
                Else
                    nLength -= (98 + (nSnapshotIndex * 264))
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 98 + (nSnapshotIndex * 264), nLength))
            End Get
        End Property

        Public ReadOnly Property SystemName(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 226 + (nSnapshotIndex * 264), ProphecySystemNameLength)
                If nLength < 0 Then
                    nLength = ProphecySystemNameLength
                Else
                    nLength -= (226 + (nSnapshotIndex * 264))
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 226 + (nSnapshotIndex * 264), nLength))
            End Get
        End Property

        Public ReadOnly Property StartTime(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 242 + (nSnapshotIndex * 264)))
            End Get
        End Property

        Public ReadOnly Property Seconds(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 250 + (nSnapshotIndex * 264)))
            End Get
        End Property

        ''' <summary>
        ''' A 36-byte field, the same width as bFileName in the named-info, open and delete
        ''' requests, so a name read here fits those requests.
        ''' </summary>
        Public ReadOnly Property FileName(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 254 + (nSnapshotIndex * 264), 36)
                If nLength < 0 Then
                    nLength = 36
                Else
                    nLength -= (254 + (nSnapshotIndex * 264))
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 254 + (nSnapshotIndex * 264), nLength))
            End Get
        End Property

        ''' <summary>
        ''' Raw Int64 that ends the 264-byte record, at 290 + 264*i.
        ''' </summary>
        Public ReadOnly Property FileCreationTime(ByVal bByteArray() As Byte, ByVal nSnapshotIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 290 + (nSnapshotIndex * 264)))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Looks up one snapshot by file name; the reply carries a single record laid out like a
    ''' ProphecySnapshotInfo record but based at 32 instead of 34, because there is no count before
    ''' it.
    ''' </summary>
    Private Class ProphecyNamedSnapshotInfo

        Public Header As ProphecyHeader = New ProphecyHeader
        Public bFileName() As Byte = New Byte(35) {}

        Public Function ToByteArray() As Byte()
            ' ProphecyNamedSnapshotRqstLength must be at least 64 to hold the 36-byte name at 28.
            Dim bByteArray(ProphecyNamedSnapshotRqstLength - 1) As Byte

            Array.Copy(bFileName, 0, bByteArray, 28, 36)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property SnapshotName(ByVal bByteArray() As Byte) As String
            Get
                Dim nLength As Integer

                ' Same terminator search as the listing, fixed at record base 32.
                nLength = Array.IndexOf(bByteArray, CByte(&H0), 32, ProphecySnapshotNameLength)
                If nLength < 0 Then
                    nLength = ProphecySnapshotNameLength
                Else
                    nLength -= 32
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 32, nLength))
            End Get
        End Property

        Public ReadOnly Property Description(ByVal bByteArray() As Byte) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 96, ProphecySnapshotDescriptionLength)
                If nLength < 0 Then
                    nLength = ProphecySnapshotDescriptionLength
                Else
                    nLength -= 96
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 96, nLength))
            End Get
        End Property

        Public ReadOnly Property SystemName(ByVal bByteArray() As Byte) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 224, ProphecySystemNameLength)
                If nLength < 0 Then
                    nLength = ProphecySystemNameLength
                Else
                    nLength -= 224
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 224, nLength))
            End Get
        End Property

        Public ReadOnly Property StartTime(ByVal bByteArray() As Byte) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 240))
            End Get
        End Property

        Public ReadOnly Property Seconds(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 248))
            End Get
        End Property

        Public ReadOnly Property FileName(ByVal bByteArray() As Byte) As String
            Get
                Dim nLength As Integer

                nLength = Array.IndexOf(bByteArray, CByte(&H0), 252, 36)
                If nLength < 0 Then
                    nLength = 36
                Else
                    nLength -= 252
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 252, nLength))
            End Get
        End Property

        Public ReadOnly Property FileCreationTime(ByVal bByteArray() As Byte) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 288))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Opens a snapshot file by its 36-byte name; the reply gives an Int64 handle at 32 and the
    ''' file size at 40.
    ''' </summary>
    Private Class ProphecyOpenSnapshot

        Public Header As ProphecyHeader = New ProphecyHeader
        Public bFileName() As Byte = New Byte(35) {}

        Public Function ToByteArray() As Byte()
            ' ProphecyOpenSnapshotRqstLength must be at least 64 for the name copy.
            Dim bByteArray(ProphecyOpenSnapshotRqstLength - 1) As Byte

            Array.Copy(bFileName, 0, bByteArray, 28, 36)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        ''' <summary>
        ''' The Int64 handle has the same type as dlFileHandle in ProphecyRetrieveSnapshot and
        ''' ProphecyCloseSnapshot, which write it at offset 28.
        ''' </summary>
        Public ReadOnly Property FileHandle(ByVal bByteArray() As Byte) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 32))
            End Get
        End Property

        Public ReadOnly Property FileSize(ByVal bByteArray() As Byte) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 40))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Sends a file handle, file pointer and byte count at 28, 36 and 44; the reply's Int32 at 32
    ''' is exposed as Bytes.
    ''' </summary>
    Private Class ProphecyRetrieveSnapshot

        Public Header As ProphecyHeader = New ProphecyHeader
        Public dlFileHandle As Long
        Public dlFilePointer As Long
        Public lBytes As Integer

        Public Function ToByteArray() As Byte()
            ' ProphecyRetrieveSnapshotRqstLength must be at least 48 for the count at 44 to fit.
            Dim bByteArray(ProphecyRetrieveSnapshotRqstLength - 1) As Byte

            Array.Copy(System.BitConverter.GetBytes(dlFileHandle), 0, bByteArray, 28, 8)
            Array.Copy(System.BitConverter.GetBytes(dlFilePointer), 0, bByteArray, 36, 8)
            Array.Copy(System.BitConverter.GetBytes(lBytes), 0, bByteArray, 44, 4)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property Bytes(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 32))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' 36-byte request holding only the 8-byte handle, at 28 to 35.
    ''' </summary>
    Private Class ProphecyCloseSnapshot

        Public Header As ProphecyHeader = New ProphecyHeader
        Public dlFileHandle As Long

        Public Function ToByteArray() As Byte()
            Dim bByteArray(35) As Byte

            Array.Copy(System.BitConverter.GetBytes(dlFileHandle), 0, bByteArray, 28, 8)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property FunctionStatus(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Deletes by 36-byte file name; only the status is decoded from the reply.
    ''' </summary>
    Private Class ProphecyDeleteSnapshot

        Public Header As ProphecyHeader = New ProphecyHeader
        Public bFileName() As Byte = New Byte(35) {}

        Public Function ToByteArray() As Byte()
            ' ProphecyDeleteSnapshotRqstLength must be at least 64 for the name copy.
            Dim bByteArray(ProphecyDeleteSnapshotRqstLength - 1) As Byte

            Array.Copy(bFileName, 0, bByteArray, 28, 36)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

    End Class


#End Region

#Region "Snapshot File Classes"

    ''' <summary>
    ''' Header record of a snapshot file; Length matches the bytes Read consumes only when the three
    ''' string field lengths add up to 208, since the numbers take 16.
    ''' </summary>
    Private Class SnapshotHeader
        Public Const Length As Integer = 224
        Public SnapshotName As String
        Public Description As String
        Public SystemName As String
        Public StartTime As Long
        Public Seconds As Integer
        Public GroupQuantity As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads at once, so the reader must sit at the start of the record; it is left just past
        ''' the record.
        ''' </summary>
        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            ' BinaryReader.ReadBytes returns a shorter array at the end of the stream instead of
            ' throwing, while the numeric reads throw EndOfStreamException, so a cut-off header
            ' fails only from StartTime on.
            SnapshotName = GetASCIIZString(oBinaryReader.ReadBytes(ProphecySnapshotNameLength))
            Description = GetASCIIZString(oBinaryReader.ReadBytes(ProphecySnapshotDescriptionLength))
            SystemName = GetASCIIZString(oBinaryReader.ReadBytes(ProphecySystemNameLength))
            StartTime = oBinaryReader.ReadInt64
            Seconds = oBinaryReader.ReadInt32
            ' GroupQuantity is only stored; this class reads no group records.
            GroupQuantity = oBinaryReader.ReadInt32
        End Sub

    End Class

    ''' <summary>
    ''' Group record of 180 bytes: tag-name field, 128-byte description and 4-byte parent id, which
    ''' holds only when ProphecyTagNameLength is 48.
    ''' </summary>
    Private Class SnapshotGroupDescription
        Public Const Length As Integer = 180
        Public GroupName As String
        Public Description As String
        Public ParentGroupId As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            GroupName = GetASCIIZString(oBinaryReader.ReadBytes(ProphecyTagNameLength))
            Description = GetASCIIZString(oBinaryReader.ReadBytes(128))
            ParentGroupId = oBinaryReader.ReadInt32
        End Sub

    End Class

    ''' <summary>
    ''' 16 bytes: a Double sample rate then an Int64 file position, read in that order.
    ''' </summary>
    Private Class SnapshotRate
        Public Const Length As Integer = 16
        Public SampleRateMs As Double
        Public NextFP As Long

        Public Sub New()
        End Sub

        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            SampleRateMs = oBinaryReader.ReadDouble
            NextFP = oBinaryReader.ReadInt64
        End Sub

    End Class

    ''' <summary>
    ''' 56 bytes: four Int32 counts (16) then five Int64 times and file positions (40), matching the
    ''' nine reads below.
    ''' </summary>
    Private Class SnapshotBlock
        Public Const Length As Integer = 56
        Public TagQuantity As Integer
        Public TotalSampleCount As Integer
        Public BlockSampleCount As Integer
        Public SnapshotByteCount As Integer
        Public FirstDataTime As Long
        Public FirstDataFP As Long
        Public LastDataTime As Long
        Public LastDataFP As Long
        Public NextFP As Long

        Public Sub New()
        End Sub

        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        ''' <summary>
        ''' The order of reads is the file order; moving any line misassigns that field and every
        ''' one after it.
        ''' </summary>
        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            TagQuantity = oBinaryReader.ReadInt32
            TotalSampleCount = oBinaryReader.ReadInt32
            BlockSampleCount = oBinaryReader.ReadInt32
            SnapshotByteCount = oBinaryReader.ReadInt32
            FirstDataTime = oBinaryReader.ReadInt64
            FirstDataFP = oBinaryReader.ReadInt64
            LastDataTime = oBinaryReader.ReadInt64
            LastDataFP = oBinaryReader.ReadInt64
            NextFP = oBinaryReader.ReadInt64
        End Sub

    End Class

    ''' <summary>
    ''' 216-byte tag record: name, description and units fields followed by two Int32, so the three
    ''' string lengths must add up to 208.
    ''' </summary>
    Private Class SnapshotTagDescription
        Public Const Length As Integer = 216
        Public TagName As String
        Public Description As String
        Public Units As String
        Public GroupId As Integer
        Public Flags As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            TagName = GetASCIIZString(oBinaryReader.ReadBytes(ProphecyTagNameLength))
            Description = GetASCIIZString(oBinaryReader.ReadBytes(ProphecyTagDescriptionLength))
            Units = GetASCIIZString(oBinaryReader.ReadBytes(ProphecyTagUnitsLength))
            GroupId = oBinaryReader.ReadInt32
            Flags = oBinaryReader.ReadInt32
        End Sub

    End Class

    ''' <summary>
    ''' 24 bytes: two Int16, one Int32 and two Doubles, read in that order.
    ''' </summary>
    Private Class SnapshotTagInfo
        Public Const Length As Integer = 24
        Public DataType As Short
        Public Size As Short
        Public BlockOffset As Integer
        Public Scale As Double
        Public Offset As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal oBinaryReader As System.IO.BinaryReader)
            Read(oBinaryReader)
        End Sub

        Public Sub Read(ByVal oBinaryReader As System.IO.BinaryReader)
            DataType = oBinaryReader.ReadInt16
            Size = oBinaryReader.ReadInt16
            BlockOffset = oBinaryReader.ReadInt32
            Scale = oBinaryReader.ReadDouble
            Offset = oBinaryReader.ReadDouble
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Folder listing: the 292-byte request holds the count at 28, start index at 30 and folder
    ''' path at 32; the reply holds a count at 32 and 296-byte file records from 34.
    ''' </summary>
    Private Class ProphecyFolderFiles

        Public Header As ProphecyHeader = New ProphecyHeader
        Public nFileQty As Short
        Public nStartIndex As Short
        ''' <summary>
        ''' ToByteArray copies exactly ProphecyMaxPathLength bytes into the 260 bytes left after
        ''' offset 32, so that constant must not exceed 260.
        ''' </summary>
        Public bFolder() As Byte = New Byte(ProphecyMaxPathLength - 1) {}

        Public Sub New(ByVal nQuantity As Short)
            nFileQty = nQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim bByteArray(291) As Byte

            Array.Copy(System.BitConverter.GetBytes(nFileQty), 0, bByteArray, 28, 2)
            Array.Copy(System.BitConverter.GetBytes(nStartIndex), 0, bByteArray, 30, 2)
            Array.Copy(bFolder, 0, bByteArray, 32, ProphecyMaxPathLength)

            Return (bByteArray)
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 28))
            End Get
        End Property

        Public ReadOnly Property Quantity(ByVal bByteArray() As Byte) As Short
            Get
                Return (System.BitConverter.ToInt16(bByteArray, 32))
            End Get
        End Property

        ''' <summary>
        ''' Record i starts at 34 + 296*i, with name +0, attributes +260, creation +264, last access
        ''' +272, write +280 and size +288; for i = 2 the name starts at 626 and the size at 914.
        ''' </summary>
        Public ReadOnly Property FileName(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As String
            Get
                Dim nLength As Integer

                ' The terminator search is bounded by ProphecyMaxPathLength; with no zero byte the
                ' full width is used.
                nLength = Array.IndexOf(bByteArray, CByte(&H0), 34 + (nFileIndex * 296), ProphecyMaxPathLength)
                If nLength < 0 Then
                    nLength = ProphecyMaxPathLength
                Else
                    nLength -= 34 + (nFileIndex * 296)
                End If
                Return (System.Text.Encoding.ASCII.GetString(bByteArray, 34 + (nFileIndex * 296), nLength))
            End Get
        End Property

        Public ReadOnly Property Attributes(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As Integer 'n/a
            Get
                Return (System.BitConverter.ToInt32(bByteArray, 294 + (nFileIndex * 296)))
            End Get
        End Property

        ''' <summary>
        ''' The times and the size are returned as raw Int64 values with no conversion.
        ''' </summary>
        Public ReadOnly Property CreationTime(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 298 + (nFileIndex * 296)))
            End Get
        End Property

        Public ReadOnly Property LastAccessTime(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 306 + (nFileIndex * 296)))
            End Get
        End Property

        Public ReadOnly Property WriteTime(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 314 + (nFileIndex * 296)))
            End Get
        End Property

        Public ReadOnly Property Size(ByVal bByteArray() As Byte, ByVal nFileIndex As Integer) As Long
            Get
                Return (System.BitConverter.ToInt64(bByteArray, 322 + (nFileIndex * 296)))
            End Get
        End Property

    End Class

End Class
