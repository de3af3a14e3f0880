' Builds the request byte arrays that write tag values or ask for tag information in the Prophecy
' protocol, and reads fields back out of the matching reply arrays. Each nested class pairs a
' ToByteArray, which serializes its per-tag arrays after a 28-byte region it leaves zero, with
' read-only properties that pull status and per-tag fields from a reply at fixed offsets. For the
' four set classes, callers size the per-tag arrays through a constructor or the Quantity setter,
' fill them by index, then call ToByteArray. The character classes also need CharValue set once
' per tag in index order. Every number goes through BitConverter, so it uses the platform's byte
' order.
Partial Friend Class Prophecy

#Region " Private classes defined for Request & Responses communication "

  'UPGRADE_NOTE: Las clases privadas del protocolo Prophecy fueron promovidas a nivel de miembro. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0B9C752C-C2D5-4DD7-A1EA-82A3A5819BAF"'
  Partial Private Class ProphecySetTagValue
    ''' <summary>
    ''' ToByteArray does not write this; it leaves bytes 0 through 27 of the request zero.
    ''' </summary>
    Public Header As New ProphecyHeader
    ''' <summary>
    ''' Number of tag records; it is serialized as two bytes at offset 28 and bounds the loop in
    ''' ToByteArray.
    ''' </summary>
    Private nTagQty As Short
    ''' <summary>
    ''' Bytes per record after the fixed 10-byte id/type/offset/size part: the bare value width (2,
    ''' 4, 4 or 8), plus 8 for the delay, plus another value width when initializing.
    ''' </summary>
    Private lValueSize As Integer
    Private oDataType As UHMI.Tag.DataType
    ''' <summary>
    ''' Running position inside the current record's value area; ToByteArray resets it for every
    ''' tag.
    ''' </summary>
    Private lValueOffset As Integer
    ''' <summary>
    ''' Delay in milliseconds, written as an 8-byte double ahead of the value when bDelayedSet is
    ''' True.
    ''' </summary>
    Private fdSetDelayMs As Double
    Private bDelayedSet As Boolean
    ''' <summary>
    ''' Has effect only together with bDelayedSet; it puts an initial value before the target value
    ''' in each record.
    ''' </summary>
    Private bInitializeValue As Boolean
    ''' <summary>
    ''' Parallel per-tag arrays indexed 0 to nTagQty - 1; only the value array that matches
    ''' oDataType is allocated, plus the initial-value array when initializing.
    ''' </summary>
    Public lTagId() As Integer
    Public nOffset() As Short
    Public nSize() As Short
    Public nTagValue() As Short
    Public lTagValue() As Integer
    Public fsTagValue() As Single
    Public fdTagValue() As Double
    Public nInitialTagValue() As Short
    Public lInitialTagValue() As Integer
    Public fsInitialTagValue() As Single
    Public fdInitialTagValue() As Double

    ''' <summary>
    ''' Leaves the arrays unallocated and lValueSize unset, so Quantity must be assigned before
    ''' ToByteArray.
    ''' </summary>
    Public Sub New(ByVal oType As UHMI.Tag.DataType)
      nTagQty = 0
      oDataType = oType
      bDelayedSet = False
      bInitializeValue = False

    End Sub

    ''' <summary>
    ''' Turns on delayed mode without allocating anything; the Quantity setter later reads these
    ''' flags to size the records and the initial-value arrays.
    ''' </summary>
    Public Sub New(ByVal oType As UHMI.Tag.DataType, ByVal fdDelayMs As Double, ByVal bInitialize As Boolean)
      nTagQty = 0
      oDataType = oType
      fdSetDelayMs = fdDelayMs
      bDelayedSet = True
      bInitializeValue = bInitialize

    End Sub

    ''' <summary>
    ''' Allocates lQuantity entries in each per-tag array needed for oType; a type outside the four
    ''' cases gets no value array and lValueSize stays 0.
    ''' </summary>
    Public Sub New(ByVal lQuantity As Integer, ByVal oType As UHMI.Tag.DataType)
      ReDim lTagId(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      Select Case oType
        Case UHMI.Tag.DataType.SingleInteger
          ReDim nTagValue(lQuantity - 1)
          lValueSize = 2

        Case UHMI.Tag.DataType.DoubleInteger
          ReDim lTagValue(lQuantity - 1)
          lValueSize = 4

        Case UHMI.Tag.DataType.SingleFloatingPoint
          ReDim fsTagValue(lQuantity - 1)
          lValueSize = 4

        Case UHMI.Tag.DataType.DoubleFloatingPoint
          ReDim fdTagValue(lQuantity - 1)
          lValueSize = 8

      End Select
      nTagQty = lQuantity
      oDataType = oType
      bDelayedSet = False
      bInitializeValue = False

    End Sub

    ''' <summary>
    ''' The value area is the 8-byte delay plus the value, plus an initial value of the same width
    ''' when bInitialize is True; for example, an initialized DoubleFloatingPoint tag needs 8 + 8 +
    ''' 8 = 24 bytes.
    ''' </summary>
    Public Sub New(ByVal lQuantity As Integer, ByVal oType As UHMI.Tag.DataType, _
                   ByVal fdDelayMs As Double, ByVal bInitialize As Boolean)
      ReDim lTagId(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      Select Case oType
        Case UHMI.Tag.DataType.SingleInteger
          ReDim nTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim nInitialTagValue(lQuantity - 1)
            lValueSize = 12
          Else
            lValueSize = 10
          End If

        Case UHMI.Tag.DataType.DoubleInteger
          ReDim lTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim lInitialTagValue(lQuantity - 1)
            lValueSize = 16
          Else
            lValueSize = 12
          End If

        Case UHMI.Tag.DataType.SingleFloatingPoint
          ReDim fsTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim fsInitialTagValue(lQuantity - 1)
            lValueSize = 16
          Else
            lValueSize = 12
          End If

        Case UHMI.Tag.DataType.DoubleFloatingPoint
          ReDim fdTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim fdInitialTagValue(lQuantity - 1)
            lValueSize = 24
          Else
            lValueSize = 16
          End If

      End Select
      nTagQty = lQuantity
      oDataType = oType
      fdSetDelayMs = fdDelayMs
      bDelayedSet = True
      bInitializeValue = bInitialize

    End Sub

    Public Function ToByteArray() As Byte()
      ' The enum's numeric code is sent as a two-byte field in every record.
      Dim nDataType As Short = oDataType
      ' Total length is 34 fixed bytes plus one record of 10 + lValueSize bytes per tag; two
      ' delayed, initialized DoubleInteger tags give 34 + 2 * 26 = 86 bytes.
      Dim bByteArray(34 + (nTagQty * (10 + lValueSize)) - 1) As Byte
      ' Bytes 30 to 33 stay zero in the request.
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bByteArray, 28, 2)
      For nTagIndex As Short = 0 To nTagQty - 1
        ' Each record holds the tag id (4 bytes), type (2), offset (2) and size (2), then the
        ' value area at record start + 10; in the 86-byte example the second record starts at 34 +
        ' 26 = 60.
        Array.Copy(BitConverter.GetBytes(lTagId(nTagIndex)), 0, bByteArray, 34 + (nTagIndex * (10 + lValueSize)), 4)
        Array.Copy(BitConverter.GetBytes(nDataType), 0, bByteArray, 38 + (nTagIndex * (10 + lValueSize)), 2)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagIndex)), 0, bByteArray, 40 + (nTagIndex * (10 + lValueSize)), 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagIndex)), 0, bByteArray, 42 + (nTagIndex * (10 + lValueSize)), 2)
        ' Reset for each tag because offsets inside the value area count from byte 44 of each
        ' record.
        lValueOffset = 0
        If bDelayedSet Then
          Array.Copy(BitConverter.GetBytes(fdSetDelayMs), 0, _
            bByteArray, 44 + (nTagIndex * (10 + lValueSize)), _
            8)
          lValueOffset += 8
        End If
        ' A data type outside the four cases writes no value, so that value area stays zero.
        Select Case oDataType
          Case UHMI.Tag.DataType.SingleInteger
            ' The initial value goes before the target value; in the example the second tag's
            ' delay sits at 70, its initial value at 78 and its target at 82, ending exactly at
            ' byte 86.
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(nInitialTagValue(nTagIndex)), 0, _
                bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
                2)
              lValueOffset += 2
            End If
            Array.Copy(BitConverter.GetBytes(nTagValue(nTagIndex)), 0, _
              bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
              2)

          Case UHMI.Tag.DataType.DoubleInteger
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(lInitialTagValue(nTagIndex)), 0, _
                bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
                4)
              lValueOffset += 4
            End If
            Array.Copy(BitConverter.GetBytes(lTagValue(nTagIndex)), 0, _
              bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
              4)

          Case UHMI.Tag.DataType.SingleFloatingPoint
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(fsInitialTagValue(nTagIndex)), 0, _
                bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
                4)
              lValueOffset += 4
            End If
            Array.Copy(BitConverter.GetBytes(fsTagValue(nTagIndex)), 0, _
              bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
              4)

          Case UHMI.Tag.DataType.DoubleFloatingPoint
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(fdInitialTagValue(nTagIndex)), 0, _
                bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
                8)
              lValueOffset += 8
            End If
            Array.Copy(BitConverter.GetBytes(fdTagValue(nTagIndex)), 0, _
              bByteArray, 44 + lValueOffset + (nTagIndex * (10 + lValueSize)), _
              8)

        End Select
      Next nTagIndex
      Return bByteArray
    End Function

    ''' <summary>
    ''' Assigning reallocates every per-tag array, which discards values set earlier.
    ''' </summary>
    Public Property Quantity() As Integer
      Get
        Return nTagQty
      End Get
      Set(ByVal Value As Integer)
        ReDim lTagId(Value - 1)
        ReDim nOffset(Value - 1)
        ReDim nSize(Value - 1)
        Select Case oDataType
          Case UHMI.Tag.DataType.SingleInteger
            ReDim nTagValue(Value - 1)
            If bInitializeValue Then ReDim nInitialTagValue(Value - 1)
            lValueSize = 2

          Case UHMI.Tag.DataType.DoubleInteger
            ReDim lTagValue(Value - 1)
            If bInitializeValue Then ReDim lInitialTagValue(Value - 1)
            lValueSize = 4

          Case UHMI.Tag.DataType.SingleFloatingPoint
            ReDim fsTagValue(Value - 1)
            If bInitializeValue Then ReDim fsInitialTagValue(Value - 1)
            lValueSize = 4

          Case UHMI.Tag.DataType.DoubleFloatingPoint
            ReDim fdTagValue(Value - 1)
            If bInitializeValue Then ReDim fdInitialTagValue(Value - 1)
            lValueSize = 8

        End Select
        ' Gives the same sizes as the four-argument constructor; for example, a delayed,
        ' initialized SingleFloatingPoint tag gets 4 * 2 + 8 = 16.
        If bDelayedSet Then
          If bInitializeValue Then lValueSize *= 2
          lValueSize += 8
        End If
        nTagQty = Value
      End Set
    End Property

    ''' <summary>
    ''' Reads the overall status from reply bytes 30 to 33; as the default property it can be read
    ''' as obj(reply).
    ''' </summary>
    Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 30)
      End Get
    End Property

    ''' <summary>
    ''' Reply entries are 6 bytes each from offset 34: a 4-byte status, then a 2-byte size at +4, so
    ''' tag 2's status is at 46 and its size at 50.
    ''' </summary>
    Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6))
      End Get
    End Property

    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Return BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6))
      End Get
    End Property

  End Class

  'UPGRADE_NOTE: Las clases privadas del protocolo Prophecy fueron promovidas a nivel de miembro. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0B9C752C-C2D5-4DD7-A1EA-82A3A5819BAF"'
  Private Class ProphecySetNamedTagValue
    Public Header As New ProphecyHeader
    Private nTagQty As Short
    Private lValueSize As Integer
    Private oDataType As UHMI.Tag.DataType
    Private lValueOffset As Integer
    Private fdSetDelayMs As Double
    Private bDelayedSet As Boolean
    Private bInitializeValue As Boolean
    ''' <summary>
    ''' Tag names as raw bytes, one row per tag with ProphecyTagNameLength columns, copied byte by
    ''' byte into each record; any byte the caller leaves unfilled is zero from ReDim.
    ''' </summary>
    Public bTagName(,) As Byte
    Public nOffset() As Short
    Public nSize() As Short
    Public nTagValue() As Short
    Public lTagValue() As Integer
    Public fsTagValue() As Single
    Public fdTagValue() As Double
    Public nInitialTagValue() As Short
    Public lInitialTagValue() As Integer
    Public fsInitialTagValue() As Single
    Public fdInitialTagValue() As Double

    ''' <summary>
    ''' Sets only the type; delay and initialization stay False, and the arrays and lValueSize wait
    ''' for the Quantity setter.
    ''' </summary>
    Public Sub New(ByVal oType As UHMI.Tag.DataType)
      nTagQty = 0
      oDataType = oType
    End Sub

    ''' <summary>
    ''' Sizes the arrays as the id-based class does, but each record carries a name instead of a
    ''' 4-byte id.
    ''' </summary>
    Public Sub New(ByVal lQuantity As Integer, ByVal oType As UHMI.Tag.DataType)
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      Select Case oType
        Case UHMI.Tag.DataType.SingleInteger
          ReDim nTagValue(lQuantity - 1)
          lValueSize = 2

        Case UHMI.Tag.DataType.DoubleInteger
          ReDim lTagValue(lQuantity - 1)
          lValueSize = 4

        Case UHMI.Tag.DataType.SingleFloatingPoint
          ReDim fsTagValue(lQuantity - 1)
          lValueSize = 4

        Case UHMI.Tag.DataType.DoubleFloatingPoint
          ReDim fdTagValue(lQuantity - 1)
          lValueSize = 8

      End Select
      nTagQty = lQuantity
      oDataType = oType
      bDelayedSet = False
      bInitializeValue = False

    End Sub

    ''' <summary>
    ''' Uses the same value-area sizes as the id-based delayed constructor: the 8-byte delay, an
    ''' optional initial value, then the value.
    ''' </summary>
    Public Sub New(ByVal lQuantity As Integer, ByVal oType As UHMI.Tag.DataType, _
                   ByVal fdDelayMs As Double, ByVal bInitialize As Boolean)
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      Select Case oType
        Case UHMI.Tag.DataType.SingleInteger
          ReDim nTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim nInitialTagValue(lQuantity - 1)
            lValueSize = 12
          Else
            lValueSize = 10
          End If

        Case UHMI.Tag.DataType.DoubleInteger
          ReDim lTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim lInitialTagValue(lQuantity - 1)
            lValueSize = 16
          Else
            lValueSize = 12
          End If

        Case UHMI.Tag.DataType.SingleFloatingPoint
          ReDim fsTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim fsInitialTagValue(lQuantity - 1)
            lValueSize = 16
          Else
            lValueSize = 12
          End If

        Case UHMI.Tag.DataType.DoubleFloatingPoint
          ReDim fdTagValue(lQuantity - 1)
          If bInitialize Then
            ReDim fdInitialTagValue(lQuantity - 1)
            lValueSize = 24
          Else
            lValueSize = 16
          End If

      End Select
      nTagQty = lQuantity
      oDataType = oType
      fdSetDelayMs = fdDelayMs
      bDelayedSet = True
      bInitializeValue = bInitialize

    End Sub

    Public Function ToByteArray() As Byte()
      Dim nDataType As Short = oDataType
      ' Each record has a 54-byte fixed part (name area up to +48, then type, offset and size),
      ' followed by the value area at +54; one undelayed DoubleInteger tag gives 34 + 58 = 92
      ' bytes.
      Dim bByteArray(34 + (nTagQty * (54 + lValueSize)) - 1) As Byte
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bByteArray, 28, 2)
      For nTagIndex As Short = 0 To nTagQty - 1
        ' Copies exactly ProphecyTagNameLength bytes from the tag's row into the start of the
        ' record.
        For nByteIndex As Short = 0 To ProphecyTagNameLength - 1
          bByteArray(34 + (nTagIndex * (54 + lValueSize)) + nByteIndex) = _
            bTagName(nTagIndex, nByteIndex)
        Next
        ' The type field sits at record start + 48, because 82 - 34 = 48.
        Array.Copy(BitConverter.GetBytes(nDataType), 0, bByteArray, 82 + (nTagIndex * (54 + lValueSize)), 2)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagIndex)), 0, bByteArray, 84 + (nTagIndex * (54 + lValueSize)), 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagIndex)), 0, bByteArray, 86 + (nTagIndex * (54 + lValueSize)), 2)
        lValueOffset = 0
        ' Delay and values start at record start + 54, which plays the role of + 10 in the
        ' id-based class.
        If bDelayedSet Then
          Array.Copy(BitConverter.GetBytes(fdSetDelayMs), 0, _
            bByteArray, 88 + (nTagIndex * (54 + lValueSize)), _
            8)
          lValueOffset += 8
        End If
        Select Case oDataType
          Case UHMI.Tag.DataType.SingleInteger
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(nInitialTagValue(nTagIndex)), 0, _
                bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
                2)
              lValueOffset += 2
            End If
            Array.Copy(BitConverter.GetBytes(nTagValue(nTagIndex)), 0, _
              bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
              2)

          Case UHMI.Tag.DataType.DoubleInteger
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(lInitialTagValue(nTagIndex)), 0, _
                bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
                4)
              lValueOffset += 4
            End If
            Array.Copy(BitConverter.GetBytes(lTagValue(nTagIndex)), 0, _
              bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
              4)

          Case UHMI.Tag.DataType.SingleFloatingPoint
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(fsInitialTagValue(nTagIndex)), 0, _
                bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
                4)
              lValueOffset += 4
            End If
            Array.Copy(BitConverter.GetBytes(fsTagValue(nTagIndex)), 0, _
              bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
              4)

          Case UHMI.Tag.DataType.DoubleFloatingPoint
            If bDelayedSet And bInitializeValue Then
              Array.Copy(BitConverter.GetBytes(fdInitialTagValue(nTagIndex)), 0, _
                bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
                8)
              lValueOffset += 8
            End If
            Array.Copy(BitConverter.GetBytes(fdTagValue(nTagIndex)), 0, _
              bByteArray, 88 + lValueOffset + (nTagIndex * (54 + lValueSize)), _
              8)

        End Select
      Next nTagIndex
      Return bByteArray
    End Function

    ''' <summary>
    ''' Reallocates the name, offset, size and value arrays, clearing earlier values, and sets
    ''' lValueSize to the bare value width of oDataType.
    ''' </summary>
    Public Property Quantity() As Integer
      Get
        Return nTagQty
      End Get
      Set(ByVal Value As Integer)
        ReDim bTagName(Value - 1, ProphecyTagNameLength - 1)
        ReDim nOffset(Value - 1)
        ReDim nSize(Value - 1)
        Select Case oDataType
          Case UHMI.Tag.DataType.SingleInteger
            ReDim nTagValue(Value - 1)
            lValueSize = 2

          Case UHMI.Tag.DataType.DoubleInteger
            ReDim lTagValue(Value - 1)
            lValueSize = 4

          Case UHMI.Tag.DataType.SingleFloatingPoint
            ReDim fsTagValue(Value - 1)
            lValueSize = 4

          Case UHMI.Tag.DataType.DoubleFloatingPoint
            ReDim fdTagValue(Value - 1)
            lValueSize = 8

        End Select
        nTagQty = Value
      End Set
    End Property

    ''' <summary>
    ''' Reply parsing matches the id-based class: status at 30 and 6-byte per-tag entries from 34.
    ''' </summary>
    Default Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 30)
      End Get
    End Property

    Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6))
      End Get
    End Property

    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Return BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6))
      End Get
    End Property

  End Class

  'UPGRADE_NOTE: Las clases privadas del protocolo Prophecy fueron promovidas a nivel de miembro. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0B9C752C-C2D5-4DD7-A1EA-82A3A5819BAF"'
  Private Class ProphecySetCharTagValue
    Public Header As New ProphecyHeader
    Private nTagQty As Short
    ''' <summary>
    ''' Running byte count of all char values appended so far; ToByteArray uses it first for the
    ''' total length and then rebuilds it as a cursor.
    ''' </summary>
    Private lTotalSize As Integer = 0
    ''' <summary>
    ''' All tags' character bytes joined in tag order; the length of each tag's slice is kept in
    ''' nSize.
    ''' </summary>
    Private bCharValue() As Byte
    Private nSize() As Short
    Public lTagId() As Integer
    Public nOffset() As Short

    Public Sub New()
      nTagQty = 0
    End Sub

    ''' <summary>
    ''' Allocates the id, offset and size arrays; the character bytes arrive later through
    ''' CharValue.
    ''' </summary>
    Public Sub New(ByVal lQuantity As Integer)
      ReDim lTagId(lQuantity - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      ' Each record is 8 fixed bytes (id 4, offset 2, size 2) plus that tag's character bytes;
      ' tags of 3 and 5 bytes give 34 + 16 + 8 = 58.
      Dim bByteArray(34 + (nTagQty * 8 + lTotalSize) - 1) As Byte
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bByteArray, 28, 2)
      ' Restarting at zero makes lTotalSize the offset of the current tag's bytes in both
      ' bCharValue and the output; after the loop it again equals the sum of the sizes.
      lTotalSize = 0
      For nTagIndex As Short = 0 To nTagQty - 1
        ' Records vary in length, so a record starts at 34, plus 8 per earlier tag, plus the
        ' earlier character bytes; in the example the second tag's id is at 45 and its characters
        ' fill 53 to 57.
        Array.Copy(BitConverter.GetBytes(lTagId(nTagIndex)), 0, bByteArray, 34 + (nTagIndex * 8 + lTotalSize), 4)
        Array.Copy(BitConverter.GetBytes(nOffset(nTagIndex)), 0, bByteArray, 38 + (nTagIndex * 8 + lTotalSize), 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagIndex)), 0, bByteArray, 40 + (nTagIndex * 8 + lTotalSize), 2)
        ' Reads nSize(nTagIndex) bytes from the shared buffer at the running offset; this matches
        ' the right tag only if CharValue was set for tags 0, 1, 2 and so on, in that order.
        Array.Copy(bCharValue, lTotalSize, bByteArray, 42 + (nTagIndex * 8 + lTotalSize), nSize(nTagIndex))
        lTotalSize += nSize(nTagIndex)
      Next nTagIndex
      Return bByteArray
    End Function

    ''' <summary>
    ''' Reallocates the id, offset and size arrays but leaves bCharValue and lTotalSize as they
    ''' were.
    ''' </summary>
    Public Property Quantity() As Integer
      Get
        Return nTagQty
      End Get
      Set(ByVal Value As Integer)
        ReDim lTagId(Value - 1)
        ReDim nOffset(Value - 1)
        ReDim nSize(Value - 1)
        nTagQty = Value
      End Set
    End Property

    ''' <summary>
    ''' Appends the first nLength bytes of Value to the buffer and records that length; Value must
    ''' hold at least nLength bytes or Array.Copy throws. Every call appends, so set each tag once
    ''' and in index order.
    ''' </summary>
    Default Public WriteOnly Property CharValue(ByVal nTagIndex As Integer, ByVal nLength As Short) As Byte()
      Set(ByVal Value() As Byte)
        nSize(nTagIndex) = nLength
        ' ReDim Preserve grows the buffer by nLength and keeps the bytes of earlier tags; with
        ' lTotalSize 0 and nLength 3 it becomes indices 0 to 2.
        ReDim Preserve bCharValue(lTotalSize + nSize(nTagIndex) - 1)
        Array.Copy(Value, 0, bCharValue, lTotalSize, nSize(nTagIndex))
        lTotalSize += nSize(nTagIndex)
      End Set
    End Property

    ''' <summary>
    ''' Not the default property here, because CharValue takes that role; the offsets match the
    ''' other set replies.
    ''' </summary>
    Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 30)
      End Get
    End Property

    Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6))
      End Get
    End Property

    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Return BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6))
      End Get
    End Property

  End Class

  'UPGRADE_NOTE: Las clases privadas del protocolo Prophecy fueron promovidas a nivel de miembro. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0B9C752C-C2D5-4DD7-A1EA-82A3A5819BAF"'
  Private Class ProphecySetNamedCharTagValue
    Public Header As New ProphecyHeader
    Private nTagQty As Short
    Private lTotalSize As Integer = 0
    Private bCharValue() As Byte
    Private nSize() As Short
    ''' <summary>
    ''' Per-tag name rows of ProphecyTagNameLength bytes, copied into the first bytes of each
    ''' record.
    ''' </summary>
    Public bTagName(,) As Byte
    Public nOffset() As Short

    Public Sub New()
      nTagQty = 0
    End Sub

    Public Sub New(ByVal lQuantity As Integer)
      ReDim bTagName(lQuantity - 1, ProphecyTagNameLength - 1)
      ReDim nOffset(lQuantity - 1)
      ReDim nSize(lQuantity - 1)
      nTagQty = lQuantity
    End Sub

    Public Function ToByteArray() As Byte()
      ' The fixed part of each record is 52 bytes: the name area up to +48, offset at +48, size at
      ' +50, then the characters from +52; tags of 3 and 5 bytes give 34 + 104 + 8 = 146.
      Dim bByteArray(34 + (nTagQty * 52 + lTotalSize) - 1) As Byte
      Array.Copy(BitConverter.GetBytes(nTagQty), 0, bByteArray, 28, 2)
      lTotalSize = 0
      For nTagIndex As Short = 0 To nTagQty - 1
        For nByteIndex As Short = 0 To ProphecyTagNameLength - 1
          ' The record start includes the earlier tags' character bytes; the second tag in the
          ' example starts at 34 + 52 + 3 = 89, and its characters fill 141 to 145.
          bByteArray(34 + (nTagIndex * 52 + lTotalSize) + nByteIndex) = _
            bTagName(nTagIndex, nByteIndex)
        Next
        Array.Copy(BitConverter.GetBytes(nOffset(nTagIndex)), 0, bByteArray, 82 + (nTagIndex * 52 + lTotalSize), 2)
        Array.Copy(BitConverter.GetBytes(nSize(nTagIndex)), 0, bByteArray, 84 + (nTagIndex * 52 + lTotalSize), 2)
        Array.Copy(bCharValue, lTotalSize, bByteArray, 86 + (nTagIndex * 52 + lTotalSize), nSize(nTagIndex))
        lTotalSize += nSize(nTagIndex)
      Next nTagIndex
      Return bByteArray
    End Function

    Public Property Quantity() As Integer
      Get
        Return nTagQty
      End Get
      Set(ByVal Value As Integer)
        ReDim bTagName(Value - 1, ProphecyTagNameLength - 1)
        ReDim nOffset(Value - 1)
        ReDim nSize(Value - 1)
        nTagQty = Value
      End Set
    End Property

    ''' <summary>
    ''' Appends exactly as ProphecySetCharTagValue does, so set each tag once and in index order.
    ''' </summary>
    Default Public WriteOnly Property CharValue(ByVal nTagIndex As Integer, ByVal nLength As Short) As Byte()
      Set(ByVal Value() As Byte)
        nSize(nTagIndex) = nLength
        ReDim Preserve bCharValue(lTotalSize + nSize(nTagIndex) - 1)
        Array.Copy(Value, 0, bCharValue, lTotalSize, nSize(nTagIndex))
        lTotalSize += nSize(nTagIndex)
      End Set
    End Property

    Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 30)
      End Get
    End Property

    Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 34 + (nTagIndex * 6))
      End Get
    End Property

    Public ReadOnly Property TagSize(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        Return BitConverter.ToInt16(bByteArray, 38 + (nTagIndex * 6))
      End Get
    End Property

  End Class

  'UPGRADE_NOTE: Las clases privadas del protocolo Prophecy fueron promovidas a nivel de miembro. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0B9C752C-C2D5-4DD7-A1EA-82A3A5819BAF"'
  Partial Private Class ProphecyTagInfo
    Public Header As New ProphecyHeader
    ''' <summary>
    ''' Held as a Long but sent as four bytes.
    ''' </summary>
    Public lStartIndex As Long
    Public lQuantity As Long

    Public Function ToByteArray() As Byte()
      ' The request is 36 bytes: the first 28 are left zero, the start index goes at 28 and the
      ' count at 32.
      Dim bByteArray(35) As Byte
      ' GetBytes on a Long yields eight bytes and only the first four are copied; on little-endian
      ' platforms those are the low-order half, so the value must fit in 32 bits.
      Array.Copy(BitConverter.GetBytes(lStartIndex), 0, bByteArray, 28, 4)
      Array.Copy(BitConverter.GetBytes(lQuantity), 0, bByteArray, 32, 4)
      Return bByteArray
    End Function

    ''' <summary>
    ''' Derives the record count from the reply length in the first two bytes: after a 36-byte
    ''' prefix each tag takes 278 bytes, so a length of 592 gives (592 - 36) \ 278 = 2. Integer
    ''' division drops a partial record, and lengths from 0 to 35 give 0.
    ''' </summary>
    Default Public ReadOnly Property Quantity(ByVal bByteArray() As Byte) As Integer
      Get
        Dim nLen As Short = BitConverter.ToInt16(bByteArray, 0)
        Return CShort(nLen - 36) \ 278
      End Get
    End Property

    ''' <summary>
    ''' The reply status sits at bytes 32 to 35 here, not at 30 as in the set replies.
    ''' </summary>
    Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 32)
      End Get
    End Property

    ''' <summary>
    ''' Each 278-byte record starts at 36 + 278 * index and opens with the 4-byte tag id.
    ''' </summary>
    Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
      Get
        Return BitConverter.ToInt32(bByteArray, 36 + (nTagIndex * 278))
      End Get
    End Property

    ''' <summary>
    ''' The name starts at record + 4 and is cut at the first zero byte within ProphecyTagNameLength
    ''' bytes; if there is no zero byte, the full length is used.
    ''' </summary>
    Public ReadOnly Property TagName(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As String
      Get
        Dim nNameLen As Integer = Array.IndexOf(Of Byte)(bByteArray, 0, _
          40 + (nTagIndex * 278), ProphecyTagNameLength)
        If nNameLen < 0 Then
          nNameLen = ProphecyTagNameLength
        Else
          ' IndexOf returns an absolute position, so subtracting the name start gives the length;
          ' a zero at byte 42 in record 0 gives a 2-character name.
          nNameLen -= (40 + (nTagIndex * 278))
        End If
        ' ASCII decoding turns any byte above 127 into '?'.
        Return System.Text.Encoding.ASCII.GetString(bByteArray, 40 + (nTagIndex * 278), nNameLen)
      End Get
    End Property

    Public ReadOnly Property DataType(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As UHMI.Tag.DataType
      Get
        ' The type code is at record + 52, just past the name area.
        Dim nDataType As Short = BitConverter.ToInt16(bByteArray, 88 + (nTagIndex * 278))
        Select Case nDataType
          ' Only the six listed codes pass through; any other value comes back as Undefined.
          Case UHMI.Tag.DataType.Bit, UHMI.Tag.DataType.UInteger8, UHMI.Tag.DataType.Integer16, UHMI.Tag.DataType.Float32, UHMI.Tag.DataType.Integer32, UHMI.Tag.DataType.Float64
            Return nDataType
          Case Else
            Return UHMI.Tag.DataType.Undefined
        End Select
      End Get
    End Property

    Public ReadOnly Property Size(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
      Get
        ' The two-byte size is at record + 54.
        Return BitConverter.ToInt16(bByteArray, 90 + (nTagIndex * 278))
      End Get
    End Property

    Public ReadOnly Property ScaleFactor(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
      Get
        ' The eight-byte double fills record + 56 to + 63; the rest of the 278-byte record is not
        ' read here.
        Return BitConverter.ToDouble(bByteArray, 92 + (nTagIndex * 278))
      End Get
    End Property
  End Class

#End Region

End Class
