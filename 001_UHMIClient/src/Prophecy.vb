Imports System.Runtime.InteropServices
Imports System.Security
Imports System.IO
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading

Partial Friend Class Prophecy

#Region "Prophecy Constants"
#Region "Prophecy - Database Parameters"
   Private Const ProphecyTagNameLength As Integer = 48                   ' length of a tag name
   Private Const ProphecyTagDescriptionLength As Integer = 128           ' length of a tag description
   Private Const ProphecyTagUnitsLength As Integer = 32                  ' length of a tag engineering units string
   Private Const ProphecyTrendNameLength As Integer = 32                 ' length of a trend name
   Private Const ProphecyEventCategoryNameLength As Integer = 32         ' length of an event category name
   Private Const ProphecyClassNameLength As Integer = 32                 ' length of a class name
   Private Const ProphecyEventMessageLength As Integer = 128             ' length of an event message string
   Private Const ProphecyMessageNameLength As Integer = 32               ' length of an event message name
   Private Const ProphecySystemNameLength As Integer = 16                ' length of a system name
   Private Const ProphecyExpressionLength As Integer = 256              ' length of a string which describes an expression
   Private Const ProphecySnapshotNameLength As Integer = 64             ' length of a snapshot name
   Private Const ProphecySnapshotDescriptionLength As Integer = 128     ' length of a snapshot description
   Private Const ProphecyMaxPathLength As Integer = 260                 ' maximum length of a drive, directory, filename string
#End Region

#Region "Prophecy - Client Parameters"
   Private Const ProphecyPort As Integer = 25857                        ' prophecy server listens on this port

   Private Const ProphecyShutdownRequest As Short = &H7F                ' request is to shutdown the server
   Friend Const ProphecyOverrideRequest As Short = &H80                 ' request made using override license
   Friend Const ProphecyUnlicensedRequest As Short = &H81               ' client not licensed
   Friend Const ProphecyStreamRequest As Short = &H82                   ' UHMIStream functions

   Friend Const ProphecyHelloRequest As Short = 0                ' sent by client on startup mutual license request
   Private Const ProphecyTagIdRequest As Short = 1               ' convert all names into ids
   Private Const ProphecyGetRawTagValueRequest As Short = 2     ' read the raw value of a single tag id
   Private Const ProphecySetRawTagValueRequest As Short = 3     ' write the raw value of a single tag id
   Private Const ProphecyGetScaledTagValueRequest As Short = 4  ' read the scaled value of a single tag id
   Private Const ProphecySetScaledTagValueRequest As Short = 5  ' write the scaled value of a single tag id
   Private Const ProphecyGetNamedRawTagValueRequest As Short = 6    ' read the raw value of a single tag name
   Private Const ProphecySetNamedRawTagValueRequest As Short = 7    ' write the raw value of a single tag name
   Private Const ProphecyGetNamedScaledTagValueRequest As Short = 8 ' read the scaled value of a single tag name
   Private Const ProphecySetNamedScaledTagValueRequest As Short = 9 ' write the scaled value of a single tag name
   Private Const ProphecyDelayedSetRawTagValueRequest As Short = 10 ' set a single tag name with a delayed raw value
   Private Const ProphecySetDelayedSetRawTagValueRequest As Short = 11 ' set a single tag id with a delayed raw value
   Private Const ProphecyDelayedSetNamedRawTagValueRequest As Short = 14 ' set a single tag name with a json raw value
   Private Const ProphecySetDelayedSetNamedRawTagValueRequest As Short = 15 ' set a single tag id with a json raw value
   Private Const ProphecyDelayedResetRawTagValueRequest As Short = 18   ' reset a single tag name with a delayed raw value
   Private Const ProphecySetDelayedResetRawTagValueRequest As Short = 19   ' reset a single tag id with a delayed raw value
   Private Const ProphecyDelayedResetNamedRawTagValueRequest As Short = 22   ' reset a single tag name with a json raw value
   Private Const ProphecySetDelayedResetNamedRawTagValueRequest As Short = 23   ' reset a single tag id with a json raw value
   Private Const ProphecySetDelayedRestoreRawTagValueRequest As Short = 26   ' restore a published value to a single tag id
   Private Const ProphecySetDelayedRestoreNamedRawTagValueRequest As Short = 28   ' restore a published value to a single tag name
   Private Const ProphecyGetTagRequest As Short = 30              ' read the base value of an unscaled, unaliased tag
   Private Const ProphecyGetNamedTagRequest As Short = 31         ' read the metadata of a base tag
   Private Const ProphecyGetEventCategoryRequest As Short = 32
   Private Const ProphecyGetEventsRequest As Short = 33
   Private Const ProphecyGetEventStatusRequest As Short = 34
   Private Const ProphecyGetEventStatsRequest As Short = 35
   Private Const ProphecyAcknowledgeEventsRequest As Short = 36
   Private Const ProphecyGetHistoricalEventsRequest As Short = 37
   Private Const ProphecyGetHistoricalEventStatusRequest As Short = 38
   Private Const ProphecyGetHistoricalEventStatsRequest As Short = 39
   Private Const ProphecyGetRawTrendSampleRequest As Short = 40
   Private Const ProphecyGetReducedTrendSampleRequest As Short = 41
   Private Const ProphecyGetRawTrendTimeRequest As Short = 42
   Private Const ProphecyGetReducedTrendTimeRequest As Short = 43
   Private Const ProphecyGetClassNameRequest As Short = 44           ' read class name by id
   Private Const ProphecyGetMessageRequest As Short = 45             ' read message name and message
   Private Const ProphecyGetMessageStatsRequest As Short = 46        ' return number of messages stored
   Private Const ProphecyGetGroupRequest As Short = 47
   Private Const ProphecyGetAliasNameRequest As Short = 48
   Private Const ProphecyGenerateSnapshotRequest As Short = 49              ' attempts to store an unnamed snapshot
   Private Const ProphecyGenerateReducedSnapshotRequest As Short = 71              ' attempts to store an unnamed snapshot
   Private Const ProphecyGetSnapshotRequest As Short = 50              ' retrieves an unnamed stored snapshot
   Private Const ProphecyGetNamedSnapshotRequest As Short = 51        ' retrieves a named snapshot
   Private Const ProphecyOpenSnapshotRequest As Short = 52            ' opens/creates a named snapshot
   Private Const ProphecyRetrieveSnapshotRequest As Short = 53        ' retrieve current snapshot section
   Private Const ProphecyCloseSnapshotRequest As Short = 54           ' closes/stores a named snapshot
   Private Const ProphecyDeleteSnapshotRequest As Short = 55          ' deletes a named snapshot
   Private Const ProphecyGetCharTagValueRequest As Short = 56     ' read the raw value of a single character tag id
   Private Const ProphecySetCharTagValueRequest As Short = 57     ' write the raw value of a single character tag id
   Private Const ProphecyGetNamedCharTagValueRequest As Short = 58     ' read the raw value of a single character tag name
   Private Const ProphecySetNamedCharTagValueRequest As Short = 59     ' write the raw value of a single character tag name
   Private Const ProphecyHandshakeRequest As Short = 60               ' send and wait for response on a handshake connection
   Private Const ProphecyHandshakeStatusRequest As Short = 61         ' get current status of a handshake
   Private Const ProphecyHandshakeWaitRequest As Short = 62           ' wait for a handshake to complete
   Private Const ProphecyHandshakeNamedRequest As Short = 63          ' send a named handshake (not waiting)
   Private Const ProphecyHandshakeNamedWaitRequest As Short = 64      ' send a named handshake and wait for response
   Private Const ProphecySetClientEventRequest As Short = 65          ' set client event id
   Private Const ProphecyCancelClientEventRequest As Short = 66       ' cancel client event id
   Private Const ProphecyGetClientEventRequest As Short = 67          ' wait for client event id
   Private Const ProphecyPeekClientEventRequest As Short = 68         ' peek for client event id
   Private Const ProphecyGetRawStreamSampleRequest As Short = 69
   Private Const ProphecyGetReducedStreamSampleRequest As Short = 70
   Private Const ProphecyFolderFilesRequest As Short = 72    ' return files from one folder
   Private Const ProphecyOpenFileRequest As Short = 73            ' opens/creates a file
   Private Const ProphecyRetrieveFileRequest As Short = 74        ' retrieve current file section
   Private Const ProphecyCloseFileRequest As Short = 75           ' closes/stores a file
   Private Const ProphecyDeleteFileRequest As Short = 76          ' deletes a file
   Private Const ProphecyGetClientStatsRequest As Short = 76      ' returns information about all clients
   Private Const ProphecyGetClientRequest As Short = 77           ' returns information about one client
   Private Const ProphecyShutdownClientRequest As Short = 78          ' shutdown client by id
   Private Const ProphecySuccess As Short = 0    ' status is GOOD

   Private Const ProphecyWait As Byte = &H1           ' (waiting for response)
   Friend Const ProphecyTimeout As Byte = &H2         ' no response received before time limit reached
   Friend Const ProphecyIllegalFunction As Byte = &H3 ' unrecognized function in request
   Friend Const ProphecyLicenseFailed As Byte = &H4   ' client not licensed to request datascan actions
   Friend Const ProphecyRequestError As Byte = &H5    ' invalid request
   Friend Const ProphecyResponseError As Byte = &H6   ' invalid response
   Friend Const ProphecyInvalidArgument As Byte = &H7 ' argument invalid for this request
   Friend Const ProphecyCompoundError As Byte = &H8   ' error occurred processing compound request
   Friend Const ProphecyDataError As Byte = &H9       ' generic data error
   Private Const ProphecyNoData As Short = -2    ' status indicates that data is automatically cleared

   Private Enum ProphecyResponseStatus
      Waiting = ProphecyWait
   End Enum

   Private Enum ProphecyCommand
      RetrieveFile = ProphecyRetrieveFileRequest
      DeleteFile = ProphecyDeleteFileRequest
   End Enum

#End Region

#Region "Prophecy - Telemetry Length Constants"
   Private Const ProphecyHeaderLength As Short = 28               ' minimum telemetry length

   Private Const ProphecyTagIdRqstLength As Short = 34                   ' length of a tag id group name request
   Private Const ProphecyTagValueRqstLength As Short = 34                ' length of a tag value request
   Private Const ProphecyCharTagValueRqstLength As Short = 34            ' length of a char tag value request
   Private Const ProphecyTagRqstLength As Short = 36            ' length of a get tag request
   Private Const ProphecyTagRecvLength As Short = 36            ' length of a get tag response
   Private Const ProphecyNamedTagRqstLength As Short = 84            ' length of a get tag request
   Private Const ProphecyNamedTagRecvLength As Short = 358            ' length of a get tag response
   Private Const ProphecyEventCategoryRqstLength As Short = 36   ' length of an event category request
   Private Const ProphecyEventCategoryRecvLength As Short = 84   ' length of an event category response
   Private Const ProphecyEventListRqstLength As Short = 60   ' length of an event data request
   Private Const ProphecyEventListRecvLength As Short = 42   ' length of an event data response
   Private Const ProphecyEventListStatusRqstLength As Short = 40   ' length of an event status request
   Private Const ProphecyEventListStatusRecvLength As Short = 42   ' length of an event status response
   Private Const ProphecyEventListStatsRqstLength As Short = 40   ' length of an event stats request
   Private Const ProphecyEventListStatsRecvLength As Short = 58   ' length of an event stats response
   Private Const ProphecyAcknowledgeEventsLength As Short = 36   ' length of an acknowledge event
   Private Const ProphecyTrendSampleRqstLength As Short = 50   ' length of an trend request
   Private Const ProphecyTrendSampleRecvLength As Short = 48   ' length of an trend response
   Private Const ProphecyTrendTimeRqstLength As Short = 32   ' length of an trend request
   Private Const ProphecyTrendTimeRecvLength As Short = 56   ' length of an trend response
   Private Const ProphecyClassNameRqstLength As Short = 32   ' length of a class name request
   Private Const ProphecyClassNameRecvLength As Short = 64   ' length of a class name response
   Private Const ProphecyMessageRqstLength As Short = 36   ' length of a message request
   Private Const ProphecyMessageRecvLength As Short = 116   ' length of a message response
   Private Const ProphecyMessageStatsRqstLength As Short = 36   ' length of a message stats request
   Private Const ProphecyMessageStatsRecvLength As Short = 68   ' length of a message stats response
   Private Const ProphecyGroupRqstLength As Short = 36   ' length of a group request
   Private Const ProphecyGroupRecvLength As Short = 220   ' length of a group response
   Private Const ProphecyAliasNameRqstLength As Short = 36   ' length of an alias name request
   Private Const ProphecyAliasNameRecvLength As Short = 80   ' length of an alias name response
   Private Const ProphecyHandshakeRqstLength As Short = 36           ' length of a handshake name request
   Private Const ProphecyHandshakeRecvLength As Short = 36           ' length of a handshake name response
   Private Const ProphecyHandshakeNamedRqstLength As Short = 124           ' length of a named handshake request
   Private Const ProphecyHandshakeNamedRecvLength As Short = 36           ' length of a named handshake response
   Private Const ProphecyHandshakeStatusRqstLength As Short = 32           ' length of a handshake name status request
   Private Const ProphecyHandshakeStatusRecvLength As Short = 32           ' length of a handshake name status response
   Private Const ProphecySetClientEventRqstLength As Short = 290          ' length of a handshake request
   Private Const ProphecySetClientEventRecvLength As Short = 34          ' length of a handshake response
   Private Const ProphecyCancelClientEventRqstLength As Short = 32      ' length of a cancel client event request
   Private Const ProphecyCancelClientEventRecvLength As Short = 32      ' length of a cancel client event response
   Private Const ProphecyGetClientEventRqstLength As Short = 28        ' length of a get client event request
   Private Const ProphecyGetClientEventRecvLength As Short = 46        ' length of a get client event response
   Private Const ProphecyGenerateSnapshotRqstLength As Short = 238   ' length of a generate snapshot request
   Private Const ProphecyGenerateSnapshotRecvLength As Short = 32    ' length of a generate snapshot response
   Private Const ProphecySnapshotRqstLength As Short = 32    ' length of a get snapshot request
   Private Const ProphecySnapshotRecvLength As Short = 34    ' length of a get snapshot response
   Private Const ProphecyNamedSnapshotRqstLength As Short = 64    ' length of a get named snapshot request
   Private Const ProphecyNamedSnapshotRecvLength As Short = 296   ' length of a get named snapshot response
   Private Const ProphecyOpenSnapshotRqstLength As Short = 64    ' length of a open snapshot request
   Private Const ProphecyOpenSnapshotRecvLength As Short = 48   ' length of a open snapshot response
   Private Const ProphecyRetrieveSnapshotRqstLength As Short = 48   ' length of a retrieve snapshot request
   Private Const ProphecyRetrieveSnapshotRecvLength As Short = 36   ' length of a retrieve snapshot response
   Private Const ProphecyCloseSnapshotRqstLength As Short = 36   ' length of a close snapshot request
   Private Const ProphecyCloseSnapshotRecvLength As Short = 32   ' length of a close snapshot response
   Private Const ProphecyDeleteSnapshotRqstLength As Short = 64   ' length of a delete snapshot request
   Private Const ProphecyDeleteSnapshotRecvLength As Short = 32   ' length of a delete snapshot response
   Private Const ProphecyFolderFilesRqstLength As Short = 292    ' length of a get folder files request
   Private Const ProphecyFolderFilesRecvLength As Short = 34    ' length of a get folder files response
   Private Const ProphecyOpenFileRqstLength As Short = 288    ' length of a open file request
   Private Const ProphecyOpenFileRecvLength As Short = 48   ' length of a open file response
   Private Const ProphecyRetrieveFileRqstLength As Short = 48   ' length of a retrieve file request
   Private Const ProphecyRetrieveFileRecvLength As Short = 36   ' length of a retrieve file response
   Private Const ProphecyCloseFileRqstLength As Short = 36   ' length of a close file request
   Private Const ProphecyCloseFileRecvLength As Short = 32   ' length of a close file response
   Private Const ProphecyDeleteFileRqstLength As Short = 288   ' length of a delete file request
   Private Const ProphecyDeleteFileRecvLength As Short = 32   ' length of a delete file response

#End Region

#Region "Prophecy - Array Size Constants"
   Private Const ProphecyMaxMsgLength As Short = 32767
   Private Const ProphecyMaxTagIdTags As Short = (ProphecyMaxMsgLength - 34) \ ProphecyTagNameLength ' max # of tags in a tagid request time
#End Region

#Region "Prophecy - System Constants"
   Private Const ProphecyClearMsgLength As Integer = 1024             ' size of clear byte array
   Private Const ProphecyConnectionTimeout As Integer = 30000         ' connection timer interval (ms); managed by connection timer
   Private Const ProphecyClientEventTimeout As Integer = 1000         ' wait for client events
#End Region

#Region "Prophecy - RDP Constants"
    Private Const WTS_Client_Address As Integer = 14
    Private Const SM_Remote_Session As Integer = &H1000
#End Region

#End Region

#Region "Prophecy Declarations"
#Region "Prophecy - Local Client Communication"
   Private Declare Function LocalClientConnect Lib "NTUtility.dll" (ByVal lClientAddress As UInteger) As Integer

   Private Declare Function LocalClientDisconnect Lib "NTUtility.dll" (ByVal lId As Integer) As Integer

   Private Declare Function LocalClientRequest Lib "NTUtility.dll" (ByVal lId As Integer, ByRef lRequestDataSize As Integer, ByVal bRequestData() As Byte, ByRef lResponseDataSize As Integer, <Out()> ByVal bResponseData() As Byte) As Integer

   ''' <summary>
   ''' The data size is passed by reference so the library can report how many bytes it
   ''' handled.
   ''' </summary>
   Private Declare Function LocalClientSend Lib "NTUtility.dll" (ByVal lId As Integer, ByRef lDataSize As Integer, ByVal bData() As Byte) As Integer

   Private Declare Function LocalClientReceive Lib "NTUtility.dll" (ByVal lId As Integer, ByRef lDataSize As Integer, <Out()> ByVal bData() As Byte) As Integer

#End Region

#Region "Prophecy - RDP Client DLL IP Address"

   Private Declare Function WTSQuerySessionInformation Lib "wtsapi32.dll" Alias "WTSQuerySessionInformationW" (ByVal hServer As IntPtr, ByVal SessionId As Int32, ByVal WTSInfoClass As Int32, ByRef ppBuffer As IntPtr, ByRef pCount As Int32) As Boolean

   Private Declare Sub WTSFreeMemory Lib "wtsapi32.dll" (ByVal pMemory As IntPtr)

   <SuppressUnmanagedCodeSecurity()>
   Private Declare Function GetSystemMetrics Lib "user32.dll" (ByVal Param As Int32) As Int32
#End Region

#End Region

#Region "Prophecy Variables"
   Private Shared dMinFileTime As Date = Date.FromFileTime(0)

#Region "Prophecy - Local Connection State Variables"
   Private oLocalConnectionState As ConnectionState = ConnectionState.Disconnected
#End Region

#Region "Prophecy - Connection State Variables"
   Public bLocalHost As Boolean                    ' if serverip is loopback then we connect through the process embedded server for best performance
   Public oRequestMutex As New Mutex(False)        ' restrains sync/async request/response activities to one at a time
   Public lLocalClientId As Integer = -1
   Public oSocket As Socket = Nothing
   Public oHostEntry As IPHostEntry
   Public oEndPoint As IPEndPoint = Nothing
   Public oConnectionTimer As Threading.Timer
   Public oLocalConnectionTimer As Threading.Timer
   Public oClientEventRawTimer As Threading.Timer = Nothing
   Public oClientEventRawList As New SortedList
   Public oClientEventScaledTimer As Threading.Timer = Nothing
   Public oClientEventScaledList As New SortedList

   Public lSerialNumber As Integer
   Public dlSystemStartTime As Long
   Public dSystemStartTime As Date
   Public dSystemTime As Date

   Public oConnectionState As ConnectionState = oLocalConnectionState
   Public lSocketStatus As Integer = 0
   Public lTransportStatus As Integer = 0
   Public lFunctionStatus As Integer = 0
   Public lFunctionNativeStatus As Integer = 0
   Public lCompoundState() As Integer
   Public lCompoundNativeState() As Integer

   Public lRDPClientIPAddress As Integer = 0
   Public sRDPClientIPAddress As String = ""
   Public sServerIPAddress As String = ""
   Public oLicType As UHMI.LicenseType = UHMI.LicenseType.Undefined
#End Region

#Region "Prophecy - Common Variables"
    Public lTcpTimeoutMs As Integer = 5000
#End Region

#Region "Prophecy - Message Handling Declarations"
   Public bMsgBuffer(ProphecyMaxMsgLength - 1) As Byte
   Public bClearBuffer(ProphecyClearMsgLength - 1) As Byte
#End Region

#Region "Prophecy - File/Snapshot Handling Declarations"
   Private sUHMIClientLogFile As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ProphecyUHMI\UHMIClient.log"
#End Region

#End Region

#Region "Prophecy Functions"
#Region "Prophecy - debug trace methods"

   Private Sub LocalLogStraightToRoot(ByVal sLine As String)
      Try
            Using objStreamWriter As StreamWriter = File.AppendText(sUHMIClientLogFile)
               objStreamWriter.WriteLine(DateTime.Now & " " & sLine)
            End Using
      Catch ex As Exception
         System.Diagnostics.Debug.WriteLine("LocalLogStraightToRoot - Exception, Message: " & ex.Message)
      End Try
   End Sub

#End Region

#Region "Prophecy - Time Conversion Functions"
   Private Shared Function ToFileTime(ByVal dDateTime As Date) As Long
      If dDateTime < dMinFileTime Then
         Return 0
      End If
      Return dDateTime.ToFileTime
   End Function

   Private Shared Function FromFileTime(ByVal dlFileTime As Long) As Date
      Try
         If dlFileTime = 0 Then Return Date.MinValue
         Return Date.FromFileTime(dlFileTime)
      Catch ex As Exception
         Return Date.MaxValue
      End Try
   End Function
#End Region

#Region "Prophecy - Function Status Functions"
   Private Sub ClearFunctionStatus()
      lFunctionStatus = 0
      lFunctionNativeStatus = 0
   End Sub

   Private Sub ClearFunctionStatus(ByVal lCompoundCount As Integer)
      ClearFunctionStatus()
      If lCompoundCount > 0 Then
         ReDim lCompoundState(lCompoundCount - 1)
         ReDim lCompoundNativeState(lCompoundCount - 1)
      End If
   End Sub
#End Region

#Region "Prophecy - RDP Client IP Address Function"
   Private Function RDPClientIPAddress() As Integer
      Dim lClientAddress As Integer = 0
      Dim bytesReturned As Integer
      Dim ppBuffer As IntPtr
      Dim bRemoteSession As Boolean = False
      Try
         bRemoteSession = (GetSystemMetrics(SM_Remote_Session) <> 0)
      Catch ex As TypeLoadException ' user32 not there (e.g. Mono): no remote session
      End Try
      If bRemoteSession Then
         Try
            If WTSQuerySessionInformation(IntPtr.Zero, -1, WTS_Client_Address, ppBuffer, bytesReturned) Then
               Dim _WTS_CLIENT_ADDR As New _WTS_CLIENT_ADDR
               _WTS_CLIENT_ADDR = Marshal.PtrToStructure(ppBuffer, _WTS_CLIENT_ADDR.GetType())
               lClientAddress = BitConverter.ToInt32(_WTS_CLIENT_ADDR.Address, 0)
               WTSFreeMemory(ppBuffer)
            End If
         Catch ex As Exception
            LocalLogStraightToRoot("RDPClientIPAddress (" & sServerIPAddress & ", " & oLicType.ToString & ") - Exception, Message: " & ex.Message)
         End Try
      End If
      Return lClientAddress
   End Function
 #End Region

#Region "Prophecy - Class Consy"
   Public Sub New(Optional ByVal oLicenseType As UHMI.LicenseType = UHMI.LicenseType.Standard)
      Dim oHeader As ProphecyHeader
      bLocalHost = True
      oLicType = oLicenseType

      If (oLicenseType = UHMI.LicenseType.Undefined Or oLicenseType = UHMI.LicenseType.Override) Then
         Throw New ArgumentException
      Else
         If GetSetting("IMHU", "Startup", "Top") = "2130" Then
            oLicType = UHMI.LicenseType.Override
         End If

         lRDPClientIPAddress = RDPClientIPAddress()
         sRDPClientIPAddress = IIf(lRDPClientIPAddress = 0, "", "; (RDP: " & New Net.IPAddress(BitConverter.GetBytes(lRDPClientIPAddress)).ToString & ")")
         lLocalClientId = LocalClientConnect(0)
         sServerIPAddress = "Local;" & lLocalClientId.ToString

         oLocalConnectionState = ConnectionState.Disconnected
         oConnectionState = oLocalConnectionState
         Me.LocalLogStraightToRoot("New (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)

         If lLocalClientId >= 0 Then
            oLocalConnectionState = ConnectionState.Connected
            oHeader = New ProphecyHeader
            If ProphecyRequest(oHeader, ProphecyHeaderLength, ProphecyHeaderLength, oLicType, 5000) > 0 Then
            End If
            oConnectionState = oLocalConnectionState
            Me.LocalLogStraightToRoot("New (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)
         End If

         oLocalConnectionTimer = New Threading.Timer(AddressOf ManageLocalConnection, Nothing, ProphecyConnectionTimeout, Timeout.Infinite)
      End If
   End Sub

   Public Sub New(ByVal sHostName As String, Optional ByVal oLicenseType As UHMI.LicenseType = UHMI.LicenseType.Standard, Optional ByVal lPort As Integer = ProphecyPort)
      Dim oSocketException As SocketException
      Dim oException As Exception
      bLocalHost = False
      oLicType = oLicenseType
      If (oLicenseType = UHMI.LicenseType.Undefined Or oLicenseType = UHMI.LicenseType.Override) Then
         Throw New ArgumentException
      Else
         If GetSetting("IMHU", "Startup", "Top") = "2130" Then
            oLicType = UHMI.LicenseType.Override
         End If

         Try
            oHostEntry = Dns.Resolve(sHostName)
            If oHostEntry Is Nothing Then
               Throw New ArgumentException
            End If
            oEndPoint = New IPEndPoint(oHostEntry.AddressList(0), lPort)
            sServerIPAddress = oEndPoint.Address.ToString

            lRDPClientIPAddress = RDPClientIPAddress()
            sRDPClientIPAddress = IIf(lRDPClientIPAddress = 0, "", "; (RDP: " & New Net.IPAddress(BitConverter.GetBytes(lRDPClientIPAddress)).ToString & ")")

            oLocalConnectionState = ConnectionState.Disconnected
            oConnectionState = oLocalConnectionState
            Me.LocalLogStraightToRoot("New (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)

            SocketConnect() ' causes Connection state to change...

         Catch oSocketException
            Me.LocalLogStraightToRoot("New (" & sHostName & ", " & oLicType.ToString & ") - Socket Exception, Error Code: " & oSocketException.ErrorCode.ToString & ", Native Error Code: " & oSocketException.NativeErrorCode.ToString & sRDPClientIPAddress)
            Me.LocalLogStraightToRoot("    Message: " & oSocketException.Message)
            lSocketStatus = oSocketException.ErrorCode
            Throw oSocketException
         Catch oException
            Throw oException
         End Try
      End If
   End Sub
#End Region

#Region "Prophecy - Class Destructor"

   Private Sub ManageLocalConnection(ByVal oState As Object)
      Dim oHeader As ProphecyHeader

      Try
         oRequestMutex.WaitOne()

         If oLocalConnectionState = ConnectionState.Connecting Then
            Exit Sub

         ElseIf oLocalConnectionState = ConnectionState.Connected Then
            oHeader = New ProphecyHeader
            If ProphecyRequest(oHeader, ProphecyHeaderLength, ProphecyHeaderLength, ProphecySuccess, 5000) > 0 Then

            Else
               LocalClientDisconnect(lLocalClientId)
               oLocalConnectionState = ConnectionState.Disconnected
               oConnectionState = oLocalConnectionState
               Me.LocalLogStraightToRoot("ManageLocalConnection (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)
            End If
         End If

         If oLocalConnectionState = ConnectionState.Disconnected Then

            lLocalClientId = LocalClientConnect(0)
            sServerIPAddress = "Local;" & lLocalClientId.ToString

            If lLocalClientId >= 0 Then
               oLocalConnectionState = ConnectionState.Connected
               oHeader = New ProphecyHeader
               If ProphecyRequest(oHeader, ProphecyHeaderLength, ProphecyHeaderLength, oLicType, 5000) > 0 Then
               End If
               oConnectionState = oLocalConnectionState
               Me.LocalLogStraightToRoot("ManageLocalConnection (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)
            End If
         End If

      Catch ex As Exception
      Finally
         oLocalConnectionTimer.Change(ProphecyConnectionTimeout, Timeout.Infinite)
         oRequestMutex.ReleaseMutex()
      End Try
   End Sub
#End Region

#Region "Prophecy - Connection Management"
   Private Sub SocketConnect()
      Dim oSocketException As SocketException
      Dim oException As Exception

      Try
         lSerialNumber = 0
         lSocketStatus = 0

         If Not oSocket Is Nothing Then
            Try
               oSocket.Shutdown(SocketShutdown.Both)
            Catch ex As Exception
            End Try
            oSocket.Close()
            oSocket = Nothing
         End If
         oSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.IP)
         oSocket.BeginConnect(oEndPoint, AddressOf SocketConnectComplete, Nothing)
      Catch oSocketException
         Me.LocalLogStraightToRoot("SocketConnect (" & sServerIPAddress & ", " & oLicType.ToString & ") - Socket Exception, Error Code: " & oSocketException.ErrorCode.ToString & ", Native Error Code: " & oSocketException.NativeErrorCode.ToString & sRDPClientIPAddress)
         Me.LocalLogStraightToRoot("    Message: " & oSocketException.Message)
         lSocketStatus = oSocketException.ErrorCode
         Throw oSocketException
      Catch oException
         Me.LocalLogStraightToRoot("SocketConnect (" & sServerIPAddress & ", " & oLicType.ToString & ") - Exception, Message: " & oException.Message & sRDPClientIPAddress)
         Throw oException
      End Try
   End Sub

#End Region

#End Region

End Class
