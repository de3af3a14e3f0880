' Builds the request for reading typed tag values by tag name, and decodes the reply into numeric
' values. Each tag carries a fixed-width name, a data type code, an offset and a size in parallel
' arrays. These arrays are sized together by the constructor or Quantity. The reply holds
' variable-length records, and each accessor finds its tag by summing the sizes of earlier
' records. The accessor that picks the numeric type decides how many bytes are read.
Partial Class Prophecy
#Region "Interface Classes"

  Private Class ProphecyGetNamedTagValue
    Public Header As ProphecyHeader
    Private nTagQty As Short
    Public bTagName(,) As Byte
    Public nDataType() As Short
    Public nOffset() As Short
    Public nSize() As Short

    Sub New()
      Header = New ProphecyHeader
      nTagQty = 0
    End Sub

    Sub New(ByVal lQuantity As Integer)
      Header = New ProphecyHeader
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      ReDim nDataType(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      Dim nByte As Short
      Dim nTagNo As Short
      ' Each tag takes a 54-byte record after the 34-byte prefix. The name starts at +0, the data
      ' type at +48, the offset at +50 and the size at +52. With 2 tags the array is 142 bytes and
      ' tag 1's name starts at 88.
      Dim bBytes(34 + nTagQty * 54 - 1) As Byte

      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bBytes, 28, 2)

      For nTagNo = 0 To nTagQty - 1
        For nByte = 0 To ProphecyTagNameLength - 1
          bBytes(34 + nTagNo * 54 + nByte) = bTagName(nTagNo, nByte)
        Next
        Array.Copy(BitConverter.GetBytes(nDataType(nTagNo)), 0, bBytes, 82 + nTagNo * 54, 2)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagNo)), 0, bBytes, 84 + nTagNo * 54, 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagNo)), 0, bBytes, 86 + nTagNo * 54, 2)
      Next

      Return bBytes
    End Function

    Public Property Quantity() As Integer
      Get
        Quantity = nTagQty
      End Get
      Set(ByVal lTagQty As Integer)
        ' ReDim without Preserve, so a resize clears every name, type, offset and size already
        ' set.
        ReDim bTagName(lTagQty - 1, ProphecyTagNameLength - 1)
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
        ' The local nOffset hides the field array. Here it sums the 2-byte sizes of earlier reply
        ' records, where each record is a 4-byte status, a 2-byte size and the data. After a tag 0
        ' of size 4, tag 1's status is at 44.
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next
        TagStatus = BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next
        TagSize = BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
    ''' <summary>
    ''' Each typed reader decodes from the start of the tag's data, 40 + i*6 plus the earlier sizes.
    ''' It reads a fixed width and does not check TagSize, so the caller must choose the reader that
    ''' matches the tag's type. This one reads 2 bytes.
    ''' </summary>
    Public ReadOnly Property SingleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next
        SingleIntegerTagValue = BitConverter.ToInt16(bByteArray, 40 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
    Public ReadOnly Property DoubleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next

        ' Reads 4 bytes as a signed integer.
        DoubleIntegerTagValue = BitConverter.ToInt32(bByteArray, 40 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
    Public ReadOnly Property SingleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Single
      Get
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next

        ' Reads 4 bytes as a Single.
        SingleFloatingPointTagValue = BitConverter.ToSingle(bByteArray, 40 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
    Public ReadOnly Property DoubleFloatingPointTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
      Get
        Dim nOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nOffset))
        Next

        ' Reads 8 bytes. If tag 0 has size 4, tag 1's double is read from bytes 50 to 57.
        DoubleFloatingPointTagValue = BitConverter.ToDouble(bByteArray, 40 + (nTagIndex * 6 + nOffset))
      End Get
    End Property
  End Class
#End Region
End Class
