''' <summary>
''' Types shared by the Prophecy and SIGMA clients and their callers.
''' </summary>
Friend Class UHMI

    ''' <summary>
    ''' Sent as the request id of the hello that opens every connection (Standard = ProphecyHelloRequest,
    ''' Override = ProphecyOverrideRequest). Undefined is refused by the constructors.
    ''' </summary>
    Public Enum LicenseType
        Undefined = -1
        Standard = 0
        Override = &H80
    End Enum

    ''' <summary>
    ''' Holds the tag enumerations only; the names of one row are the same wire type code.
    ''' </summary>
    Public Class Tag

        ''' <summary>
        ''' Type codes as the server sends and takes them. Sizes: Bit in bits, UInteger8 1,
        ''' Integer16 2, Float32 4, Integer32 4, Float64 8 bytes.
        ''' </summary>
        Public Enum DataType
            Undefined = 0
            Bit = 2
            UInteger8 = 4
            Integer16 = 8
            SingleInteger = 8
            Int16 = 8
            Float32 = 16
            SingleFloatingPoint = 16
            Real32 = 16
            Integer32 = 32
            DoubleInteger = 32
            Int32 = 32
            Float64 = 64
            DoubleFloatingPoint = 64
            Real64 = 64
        End Enum

        ''' <summary>
        ''' Bit samples are OR-combined with these, so False must be 0.
        ''' </summary>
        Public Enum BitMask
            [False] = 0
            [True] = 1
        End Enum

    End Class

    Public Enum FileAttribute
        FileLockedCannotOpen = 7
    End Enum

    Public Structure Message
        Public MessageId As Integer
        Public MessageName As String
        Public Type As Integer
        Public InputRateMs As Double
        Public OutputRateMs As Double
        Public InputSize As Integer
        Public OutputSize As Integer
        Public InputStatusSize As Integer
        Public OutputStatusSize As Integer
        Public InfoSize As Integer
        Public ConfigSize As Integer
    End Structure

    Public Structure Group
        Public GroupId As Integer
        Public ParentGroupId As Integer
        Public GroupName As String
        Public Description As String
    End Structure

    Public Structure SnapshotGroup
        Public GroupId As Integer
        Public ParentGroupId As Integer
        Public GroupName As String
        Public Description As String
    End Structure

    Public Structure Snapshot
        Public SnapshotName As String
        Public Description As String
        Public SystemName As String
        Public StartTime As Date
        Public Seconds As Integer
        Public FileName As String
        Public FileCreationTime As Date
    End Structure

    Public Structure SnapshotTag
        Public TagId As Integer
        Public TrendId As Integer
        Public TagName As String
        Public Description As String
        Public Units As String
        Public GroupId As Integer
        Public Flags As Integer
        Public Type As Tag.DataType
        Public Size As Short
        Public Offset As Double
        Public Scale As Double
        Public SampleRateMs As Double
    End Structure

    Public Structure File
        Public FileName As String
        Public Attributes As Integer
        Public CreationTime As Date
        Public LastAccessTime As Date
        Public WriteTime As Date
        Public Size As Long
    End Structure

    Public Delegate Sub ClientEventRawDelegate(ByVal lEventId As Integer, ByVal dEventTime As Date, ByVal lTagValue() As Integer)
    Public Delegate Sub ClientEventScaledDelegate(ByVal lEventId As Integer, ByVal dEventTime As Date, ByVal fdTagValue() As Double)
    Public Delegate Sub RetrieveSnapshotDelegate(ByVal dlFileSize As Long, ByVal dlFilePointer As Long, ByRef bCanceled As Boolean)
    Public Delegate Sub RetrieveFileDelegate(ByVal dlFileSize As Long, ByVal dlFilePointer As Long, ByRef bCanceled As Boolean)
    Public Delegate Sub StatusDelegate(ByVal sStatus As String)

End Class
