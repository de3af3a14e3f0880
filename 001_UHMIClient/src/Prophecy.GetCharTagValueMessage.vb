' Builds the request bytes for reading character tag values by tag id, and decodes the reply
' buffer for those tags. The caller sizes the parallel arrays through the constructor or Quantity,
' fills one id, offset and size per tag, and sends ToByteArray. The received buffer is then passed
' to Status and to the per-tag properties. Reply records vary in length, so each per-tag property
' walks all the earlier records to find its own.
Partial Class Prophecy
#Region "Interface Classes"
  Private Class ProphecyGetCharTagValue
    Public Header As ProphecyHeader
    Private nTagQty As Short
    Public lTagId() As Integer
    Public nOffset() As Short
    Public nSize() As Short

    Sub New()
      Header = New ProphecyHeader
      nTagQty = 0
    End Sub

    Sub New(ByVal lQuantity As Integer)
      Header = New ProphecyHeader
      ReDim lTagId(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      Dim nTagNo As Short
      ' The request is a 34-byte prefix followed by 8 bytes per tag: the id at +0, the offset at
      ' +4 and the size at +6 of that tag's record. With 2 tags the array is 50 bytes and tag 1
      ' starts at 42.
      Dim bBytes(34 + nTagQty * 8 - 1) As Byte

      ' The tag count is written at 28. Only this count and the tag records are filled here.
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bBytes, 28, 2)

      For nTagNo = 0 To nTagQty - 1
        Array.Copy(BitConverter.GetBytes(lTagId(nTagNo)), 0, bBytes, 34 + nTagNo * 8, 4)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagNo)), 0, bBytes, 38 + nTagNo * 8, 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagNo)), 0, bBytes, 40 + nTagNo * 8, 2)
      Next

      Return bBytes
    End Function
    Public Property Quantity() As Integer
      Get
        Quantity = nTagQty
      End Get
      Set(ByVal lTagQty As Integer)
        ' ReDim without Preserve, so a resize discards every id, offset and size already set.
        ReDim lTagId(lTagQty - 1)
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
        ' Each reply record is a 4-byte status, a 2-byte size, then that many data bytes. Record i
        ' therefore starts at 34 + i*6 plus the sizes of all earlier records. If tag 0 has size 5,
        ' tag 1's status is at 45, its size at 49 and its data at 51.
        For nCount As Short = 0 To nTagIndex - 1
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
