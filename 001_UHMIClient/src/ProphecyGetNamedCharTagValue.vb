' Builds and decodes the character-value read for tags identified by fixed-width byte names
' instead of numeric ids. The caller sets Quantity or uses the sized constructor, writes each name
' into its row of bTagName, and sets each offset and size before calling ToByteArray. The reply is
' decoded exactly as in the id-based character read. Each per-tag lookup walks the variable-length
' records that come before it.
Partial Class Prophecy
#Region "Interface Classes"
  Private Class ProphecyGetNamedCharTagValue
    Public Header As ProphecyHeader
    Private nTagQty As Short
    Public bTagName(,) As Byte
    Public nOffset() As Short
    Public nSize() As Short

    Sub New()
      Header = New ProphecyHeader
      nTagQty = 0
    End Sub

    Sub New(ByVal lQuantity As Integer)
      Header = New ProphecyHeader
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      Dim nByte As Short
      Dim nTagNo As Short
      ' Each tag takes a 52-byte record after the 34-byte prefix. The name bytes start at +0, the
      ' offset sits at +48 and the size at +50, whatever ProphecyTagNameLength is. With 3 tags the
      ' array is 190 bytes.
      Dim bBytes(34 + nTagQty * 52 - 1) As Byte

      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bBytes, 28, 2)

      For nTagNo = 0 To nTagQty - 1
        For nByte = 0 To ProphecyTagNameLength - 1
          ' The name is copied from row nTagNo of the matrix, so unset bytes go out as zero.
          bBytes(34 + nTagNo * 52 + nByte) = bTagName(nTagNo, nByte)
        Next
        Array.Copy(BitConverter.GetBytes(nOffset(nTagNo)), 0, bBytes, 82 + nTagNo * 52, 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagNo)), 0, bBytes, 84 + nTagNo * 52, 2)
      Next

      Return bBytes
    End Function

    Public Property Quantity() As Integer
      Get
        Quantity = nTagQty
      End Get
      Set(ByVal lTagQty As Integer)
        ' Reallocating the matrix and the arrays clears every name, offset and size already
        ' stored.
        ReDim bTagName(lTagQty - 1, ProphecyTagNameLength - 1)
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
        ' This local nOffset hides the field array of the same name. Here it is the running total
        ' of the data sizes of earlier records, where each record is a 4-byte status, a 2-byte
        ' size and the data.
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
    Public ReadOnly Property CharValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Byte()
      Get
        Dim nDataOffset As Integer = 0
        For nCount As Short = 0 To nTagIndex - 1
          nDataOffset += BitConverter.ToInt16(bByteArray, 38 + (nCount * 6 + nDataOffset))
        Next
        Dim nSize As Short = BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6 + nDataOffset))
        ' A reported size of zero gives an empty array.
        Dim bData(nSize - 1) As Byte
        Array.Copy(bByteArray, 40 + (nTagIndex * 6 + nDataOffset), bData, 0, nSize)
        CharValue = bData
      End Get
    End Property
  End Class
#End Region
End Class
