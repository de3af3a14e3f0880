' Builds a request that maps tag names to numeric tag ids and reads back the per-tag status and
' id. Names go into rows of bTagName, sized by the constructor or Quantity, and are sent back to
' back. Unlike the value reads, the reply records here have a fixed length, so a tag's fields are
' found by direct arithmetic.
Partial Class Prophecy
#Region "Interface classes"
  Private Class ProphecyTagId
    Public Header As ProphecyHeader
    Private nTagQty As Short
    Public bTagName(,) As Byte

    Sub New()
      Header = New ProphecyHeader
      nTagQty = 0
    End Sub

    Sub New(ByVal lQuantity As Integer)
      Header = New ProphecyHeader
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      Dim nByte As Short
      Dim nTagNo As Short
      ' There are no per-tag fields besides the name. Each name occupies ProphecyTagNameLength
      ' bytes starting at 34.
      Dim bBytes(34 + nTagQty * ProphecyTagNameLength - 1) As Byte

      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bBytes, 28, 2)

      For nTagNo = 0 To nTagQty - 1
        For nByte = 0 To ProphecyTagNameLength - 1
          bBytes(34 + nTagNo * ProphecyTagNameLength + nByte) = bTagName(nTagNo, nByte)
        Next
      Next

      Return bBytes
    End Function

    Public Property Quantity() As Integer
      Get
        Quantity = nTagQty
      End Get
      Set(ByVal lTagQty As Integer)
        ' Reallocating clears every stored name.
        ReDim bTagName(lTagQty - 1, ProphecyTagNameLength - 1)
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
        ' Reply records are a fixed 8 bytes: the status, then the id. For index 2 the status is at
        ' 50 and the id at 54.
        TagStatus = BitConverter.ToInt32(bByteArray, 34 + nTagIndex * 8)
      End Get
    End Property
    Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        TagId = BitConverter.ToInt32(bByteArray, 38 + nTagIndex * 8)
      End Get
    End Property
  End Class
#End Region
End Class
