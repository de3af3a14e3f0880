' Builds fixed-layout request buffers for opening, reading, closing and deleting files on the
' Prophecy side, and reads status and result fields out of reply buffers at fixed offsets. It is
' compiled only when CONFIG is not "Intel". Each ToByteArray writes its fields from offset 28
' onward and leaves the first 28 bytes zero, and every reply reader takes its status from offset
' 28. The 64-bit handle read from an open reply has the same width as the handle fields in the
' retrieve and close requests. All integers go through BitConverter, so their byte order follows
' the host.
#If CONFIG <> "Intel" Then
#Region "Imports"

Imports System.BitConverter
Imports System.Math
Imports System.Windows.Forms
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports UHMIClient.Prophecy
Imports UHMIClient.General.SerialPortTypeEnum
Imports UHMIClient.General.DBData
Imports VB = Microsoft.VisualBasic

#End Region

Partial Friend Class Prophecy

#Region "Declarations"

    Public Enum ConnectionState
        Disconnected
        Connecting
        Connected
        LicenseFailed

    End Enum

    ''' <summary>
    ''' When marshaled, SizeConst fixes the byte arrays at 2, 4 and 14 bytes, whatever the lengths
    ''' of the managed arrays.
    ''' </summary>
    Private Structure _WTS_CLIENT_ADDR
        Public AddressFamily As AddressFamily ' AF_INET, AF_IPX, AF_NETBIOS, AF_UNSPEC
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Public NotUsed1 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public Address As Byte() ' IP or IPX address
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=14)> Public NotUsed2 As Byte()
    End Structure

#Region "File Management"
    Private Class ProphecyOpenFile
        Public Header As New ProphecyHeader
        Public bFileName(ProphecyMaxPathLength - 1) As Byte
        ' Filename returns as array of bytes  (hopefully) should return a string.

        ' Open File 24.01.2012
        Public Function ToByteArray() As Byte()
            ' The buffer is 288 bytes with the path copied in at offset 28, so
            ' ProphecyMaxPathLength must be at most 260 or Array.Copy throws.
            Dim bByteArray(287) As Byte
            Array.Copy(bFileName, 0, bByteArray, 28, ProphecyMaxPathLength)
            Return bByteArray
        End Function

        ''' <summary>
        ''' As the default property, an instance indexed with a reply buffer, as in obj(reply),
        ''' returns the status, and the buffer must hold at least 32 bytes.
        ''' </summary>
        Default Public ReadOnly Property Status(ByVal bByteArray As Byte()) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property
        ''' <summary>
        ''' Handle and size take offsets 32 to 47, so an open reply must be at least 48 bytes long.
        ''' </summary>
        Public ReadOnly Property FileHandle(ByVal bByteArray As Byte()) As Long
            Get
                Return BitConverter.ToInt64(bByteArray, 32)
            End Get
        End Property
        Public ReadOnly Property FileSize(ByVal bByteArray As Byte()) As Long
            Get
                Return BitConverter.ToInt64(bByteArray, 40)
            End Get
        End Property
    End Class
    Private Class ProphecyRetrieveFile
        Public Header As New ProphecyHeader
        Public dlFileHandle As Long
        Public dlFilePointer As Long
        Public lBytes As Integer

        ' Retrieve File 24.01.2012
        Public Function ToByteArray() As Byte()
            ' The request ends with lBytes at offsets 44 to 47, so ProphecyRetrieveFileRqstLength must be
            ' at least 48.
            Dim bByteArray(ProphecyRetrieveFileRqstLength - 1) As Byte
            ' The handle goes at offsets 28 to 35 and the file position at 36 to 43.
            Array.Copy(BitConverter.GetBytes(dlFileHandle), 0, bByteArray, 28, 8)
            Array.Copy(BitConverter.GetBytes(dlFilePointer), 0, bByteArray, 36, 8)
            Array.Copy(BitConverter.GetBytes(lBytes), 0, bByteArray, 44, 4)
            Return bByteArray
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray As Byte()) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property

        Public ReadOnly Property Bytes(ByVal bByteArray As Byte()) As Integer
            Get
                ' The byte count is read from the four bytes that follow the status at offsets 28
                ' to 31.
                Return BitConverter.ToInt32(bByteArray, 32)
            End Get
        End Property

    End Class
    Private Class ProphecyCloseFile
        Public Header As New ProphecyHeader
        Public dlFileHandle As Long

        Public Function ToByteArray() As Byte()
            ' The buffer is 36 bytes, so the 8-byte handle at offset 28 exactly fills it.
            Dim bByteArray(35) As Byte
            Array.Copy(BitConverter.GetBytes(dlFileHandle), 0, bByteArray, 28, 8)
            Return bByteArray
        End Function        ' Close File 24.01.2012

        Default Public ReadOnly Property Status(ByVal bByteArray As Byte()) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property
    End Class
    Private Class ProphecyDeleteFile
        Public Header As New ProphecyHeader
        Public bFileName(ProphecyMaxPathLength - 1) As Byte

        ' Delete File 24.01.2012
        Public Function ToByteArray() As Byte()
            ' The delete request uses the same 288-byte layout as the open request, with the path
            ' at offset 28.
            Dim bByteArray(287) As Byte
            Array.Copy(bFileName, 0, bByteArray, 28, ProphecyMaxPathLength)
            Return bByteArray
        End Function

        Default Public ReadOnly Property Status(ByVal bByteArray As Byte()) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 28)
            End Get
        End Property
    End Class
#End Region

#End Region

End Class
#End If
