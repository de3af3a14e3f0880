' Describes the fixed 28-byte message header. It serializes the outgoing fields and reads the
' corresponding fields back from a received buffer. The outgoing and incoming sides are separate:
' fields set on the object are only written, and the properties read only from the buffer passed
' in. The message classes place their tag count at offset 28, directly after this header's span.
Partial Class Prophecy
  Private Class ProphecyHeader
    Public nMsgLength As Short
    Public nMsgId As Short
    Public lSerialNumber As Integer
    Public lStatus As Integer
    Public dlSystemStartTime As Long
    Public dlSystemTime As Long

    Public Function ToByteArray() As Byte()
      ' The array covers bytes 0 to 27, but only the first 12 are filled here. The two time fields
      ' are never written, so bytes 12 to 27 stay zero.
      Dim bByteArray(27) As Byte

      Array.Copy(BitConverter.GetBytes(nMsgLength), 0, bByteArray, 0, 2)
      Array.Copy(BitConverter.GetBytes(nMsgId), 0, bByteArray, 2, 2)
      Array.Copy(BitConverter.GetBytes(lSerialNumber), 0, bByteArray, 4, 4)
      Array.Copy(BitConverter.GetBytes(lStatus), 0, bByteArray, 8, 4)

      Return bByteArray
    End Function
    ''' <summary>
    ''' As the default property, it lets a caller write header(buffer) to get the length from bytes
    ''' 0 and 1.
    ''' </summary>
    Default Public ReadOnly Property MsgLength(bByteArray() As Byte) As Short
      Get
        MsgLength = BitConverter.ToInt16(bByteArray, 0)
      End Get
    End Property
    Public ReadOnly Property SerialNumber(bByteArray() As Byte) As Integer
      Get
        SerialNumber = BitConverter.ToInt32(bByteArray, 4)
      End Get
    End Property
    Public ReadOnly Property Status(bByteArray() As Byte) As Integer
      Get
        Status = BitConverter.ToInt32(bByteArray, 8)
      End Get
    End Property
    'The Waiting flag is only one of several possible results when reading the function status for a prophecy function.
    'Other possible values include AllSuccessful, PartiallySuccessful, and Errors
    Public ReadOnly Property Waiting(bByteArray() As Byte) As Boolean
      Get
        ' True only when the status at offset 8 equals the Waiting code. Every other status gives
        ' False.
        Waiting = (BitConverter.ToInt32(bByteArray, 8) = ProphecyResponseStatus.Waiting)
      End Get
    End Property
    Public ReadOnly Property SystemStartTime(bByteArray() As Byte) As Long
      Get
        ' Reads the 8-byte value at offset 12. SystemTime below reads the next 8 bytes, at offset
        ' 20.
        SystemStartTime = BitConverter.ToInt64(bByteArray, 12)
      End Get
    End Property
    Public ReadOnly Property SystemTime(bByteArray() As Byte) As Long
      Get
        SystemTime = BitConverter.ToInt64(bByteArray, 20)
      End Get
    End Property
  End Class
End Class
