' Builds the request for reading typed tag values by numeric tag id, and decodes the reply into
' per-tag status, size and numeric value. The caller sizes the parallel arrays with the
' constructor or Quantity, and fills the id, type, offset and size for each tag. It then sends
' ToByteArray. Every reply accessor rescans the earlier variable-length records, so reading the
' last of n tags costs n steps.
Partial Class Prophecy
#Region "Interface Classes"

  Private Class ProphecyGetTagValue
    Public Header As ProphecyHeader
    Private nTagQty As Short
    Public lTagId() As Integer
    Public nDataType() As Short
    Public nOffset() As Short
    Public nSize() As Short

    Sub New()
      Header = New ProphecyHeader
      nTagQty = 0
    End Sub

    Sub New(ByVal lQuantity As Integer)
      Header = New ProphecyHeader
      ReDim lTagId(lQuantity - 1)
      ReDim nDataType(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      Dim nTagNo As Short
      ' Each tag takes a 10-byte record after the 34-byte prefix. The id is at +0, the data type
      ' at +4, the offset at +6 and the size at +8. With 3 tags the array is 64 bytes and tag 2's
      ' id is at 54.
      Dim bBytes(34 + nTagQty * 10 - 1) As Byte

      ' A quantity of zero leaves the arrays untouched and yields just the 34-byte prefix.
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bBytes, 28, 2)

      For nTagNo = 0 To nTagQty - 1
        Array.Copy(BitConverter.GetBytes(lTagId(nTagNo)), 0, bBytes, 34 + nTagNo * 10, 4)
        Array.Copy(BitConverter.GetBytes(nDataType(nTagNo)), 0, bBytes, 38 + nTagNo * 10, 2)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagNo)), 0, bBytes, 40 + nTagNo * 10, 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagNo)), 0, bBytes, 42 + nTagNo * 10, 2)
      Next

      Return bBytes
    End Function
    Public Property Quantity() As Integer
      Get
        Quantity = nTagQty
      End Get
      Set(ByVal lTagQty As Integer)
        ' ReDim without Preserve, so a resize discards all ids, types, offsets and sizes already
        ' stored.
        ReDim lTagId(lTagQty - 1)
        ReDim nDataType(lTagQty - 1)
        ReDim nOffset(lTagQty - 1)
        ReDim nSize(lTagQty - 1)
        nTagQty = lTagQty
      End Set
    End Property
    Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Status = BitConverter.ToInt32(bByteArray, 30)
      End Get
    End Property
    Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          ' Each reply record is a 4-byte status, a 2-byte size and the data, so record i starts
          ' at 34 + i*6 plus the earlier sizes. If tags 0 and 1 have sizes 2 and 8, tag 2's status
          ' is at 56 and its data at 62.
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next
        TagStatus = BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next
        TagSize = BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
    ''' <summary>
    ''' The value is read from the data start, 40 + i*6 plus the earlier sizes. The width comes from
    ''' the reader called, not from TagSize, so this one reads 2 bytes.
    ''' </summary>
    Public ReadOnly Property SingleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next
        SingleIntegerTagValue = BitConverter.ToInt16(bByteArray, 40 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
    Public ReadOnly Property DoubleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next

        ' Reads 4 bytes as a signed integer. A shorter record would run into the next record's
        ' status.
        DoubleIntegerTagValue = BitConverter.ToInt32(bByteArray, 40 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
    Public ReadOnly Property SingleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Single
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next

        ' Reads 4 bytes as a Single.
        SingleFloatingPointTagValue = BitConverter.ToSingle(bByteArray, 40 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
    Public ReadOnly Property DoubleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next

        ' Reads 8 bytes. With one earlier tag of size 8, tag 1's double comes from bytes 54 to 61.
        DoubleFloatingPointTagValue = BitConverter.ToDouble(bByteArray, 40 + (nTagIndex * 6 + nDataOffset))
      End Get
    End Property
  End Class
#End Region
End Class
