Option Explicit On
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

''' <summary>
''' Client for a binary request/reply protocol carried over one TCP socket, plus a local copy of the
''' server's tag database read through OLE DB. Every public call builds a fixed-layout message and
''' sends it through SIGMARequest under oRequestMutex, then decodes the reply from the shared
''' bMsgBuffer. Status lands in nRequestStatus and nFunctionStatus, and for multi-tag calls also in
''' nCompoundStatus and nCompoundState. A one-shot timer re-runs ManageSocket every 30 seconds to
''' probe and rebuild the link. Two more one-shot timers poll the server's log queue for subscribed
''' callbacks.
''' </summary>
Class SIGMA
    ''' <summary>
    ''' Default TCP port the constructor uses when the caller gives none.
    ''' </summary>
    Private Const SIGMAPort As Integer = 25856
    ''' <summary>
    ''' Type and subtype bytes that SIGMARequest stamps into bytes 3 and 2 of every outgoing header.
    ''' </summary>
    Private Const SIGMAMsgType As Byte = 83
    Private Const SIGMAMsgSubtype As Byte = 1
    ''' <summary>
    ''' A reply whose byte 2 holds this subtype is treated as an interim message. SIGMARequest cuts
    ''' it out of the buffer and keeps reading for the real reply.
    ''' </summary>
    Private Const SIGMAMsgWaitSubtype As Byte = 99
    ''' <summary>
    ''' Request identifiers, written into header bytes 32–33 (nSrvRqstId). Each public method passes
    ''' exactly one of these to SIGMARequest. The named variants make the server look the tag up by
    ''' its 32-byte name instead of its id.
    ''' </summary>
    Private Const SIGMAHelloRequest As Short = 9998
    Private Const SIGMATagIdRequest As Short = 0
    Private Const SIGMAGetRawTagValueRequest As Short = 1
    Private Const SIGMAGetScaledTagValueRequest As Short = 15
    Private Const SIGMAGetCharTagValueRequest As Short = 27
    Private Const SIGMAGetRawNamedTagValueRequest As Short = 2
    Private Const SIGMAGetScaledNamedTagValueRequest As Short = 14
    Private Const SIGMAGetCharNamedTagValueRequest As Short = 24
    Private Const SIGMASetRawTagValueRequest As Short = 9
    Private Const SIGMASetScaledTagValueRequest As Short = 11
    Private Const SIGMASetCharTagValueRequest As Short = 26
    Private Const SIGMASetRawNamedTagValueRequest As Short = 8
    Private Const SIGMASetScaledNamedTagValueRequest As Short = 10
    Private Const SIGMASetCharNamedTagValueRequest As Short = 25
    Private Const SIGMASetDelayedRestoreRawRequest As Short = 19
    Private Const SIGMASetDelayedSetRawRequest As Short = 20
    Private Const SIGMADelayedSetRawRequest As Short = 21
    Private Const SIGMASetDelayedSetRawRetriggerRequest As Short = 61
    Private Const SIGMADelayedSetRawRetriggerRequest As Short = 62
    Private Const SIGMAInitializeTemplateRequest As Short = 5
    Private Const SIGMAReadTemplateRequest As Short = 6
    Private Const SIGMAWriteTemplateRequest As Short = 7
    Private Const SIGMANamedTagInfoRequest As Short = 16
    Private Const SIGMATagInfoRequest As Short = 17
    Private Const SIGMAConfigRequest As Short = 28
    Private Const SIGMATrendDataRequest As Short = 43
    Private Const SIGMAExceptionListRequest As Short = 32
    Private Const SIGMAAcknowledgeExceptionsRequest As Short = 33
    Private Const SIGMAExceptionListStatsRequest As Short = 34
    Private Const SIGMAExceptionListChangedRequest As Short = 35
    Private Const SIGMAExceptionHistoryRequest As Short = 38
    Private Const SIGMAExceptionHistoryStatsRequest As Short = 40
    Private Const SIGMAExceptionHistoryChangedRequest As Short = 41
    Private Const SIGMAHandshakeRequest As Short = 22
    Private Const SIGMAHandshakeStatusRequest As Short = 31
    Private Const SIGMAHandshakeWaitRequest As Short = 23
    Private Const SIGMALogSetRequest As Short = 52
    Private Const SIGMALogCancelRequest As Short = 53
    Private Const SIGMALogGetRequest As Short = 54
    Private Const SIGMALogPeekRequest As Short = 55
    ''' <summary>
    ''' Handshake codes go into byte 34 of the handshake message: 1 starts a handshake and 2 asks
    ''' for the state of an existing one.
    ''' </summary>
    Private Const SIGMAHandshakeStartCode As Short = 1
    Private Const SIGMAHandshakeInquireCode As Short = 2
    ''' <summary>
    ''' Status values compared against reply fields. SIGMASuccess is zero, which is also what a
    ''' freshly allocated nCompoundState array holds. SIGMANoData turns a log read into a plain
    ''' False return.
    ''' </summary>
    Private Const SIGMASuccess As Short = 0
    Private Const SIGMATrendTruncated As Short = 2
    Private Const SIGMABadTagId As Short = 22534
    Private Const SIGMANoData As Short = 16902
    Private Const SIGMAHandshakeInProgress As Short = 16899
    Private Const SIGMAHandshakeTimeout As Short = 18946
    ''' <summary>
    ''' Total message sizes in bytes, header included. Every message starts with the shared 34-byte
    ''' header, so bodies begin at byte 34, and callers add variable parts on top of these base
    ''' sizes.
    ''' </summary>
    Private Const SIGMAHeaderLength As Short = 34
    Private Const SIGMATagIdLength As Short = 86
    Private Const SIGMATagValueLength As Short = 86
    Private Const SIGMACharTagValueLength As Short = 82
    Private Const SIGMATagValueDelayedLength As Short = 102
    Private Const SIGMAInitializeTemplateRqstLength As Short = 46
    Private Const SIGMAReadTemplateRqstLength As Short = 58
    Private Const SIGMAWriteTemplateRqstLength As Short = 58
    Private Const SIGMATagInfoRqstLength As Short = 162
    Private Const SIGMATagInfoRecvLength As Short = 124
    Private Const SIGMAConfigLength As Short = 727
    Private Const SIGMATrendDataRqstLength As Short = 116
    Private Const SIGMAExceptionListRqstLength As Short = 98
    Private Const SIGMAExceptionListStatsLength As Short = 52
    Private Const SIGMAAcknowledgeExceptionsLength As Short = 52
    Private Const SIGMAExceptionsChangedLength As Short = 52
    Private Const SIGMAHandshakeLength As Short = 56
    Private Const SIGMALogSetLength As Short = 324
    Private Const SIGMALogCancelLength As Short = 324
    Private Const SIGMALogGetLength As Short = 324
    ''' <summary>
    ''' Tag names travel as 32-byte zero-terminated ASCII fields, so at most 31 characters fit, and
    ''' callers cut longer names with Left before encoding. SIGMARequest also waits for at least
    ''' this many bytes before it reads a reply header.
    ''' </summary>
    Private Const SIGMATagNameLength As Integer = 32
    Private Const SIGMAExceptionTypeLength As Short = 32
    Private Const SIGMAExceptionLength As Short = 64
    ''' <summary>
    ''' Width of each database path field in the config reply.
    ''' </summary>
    Private Const SIGMAPathLength As Integer = 80
    Private Const SIGMANameLength As Integer = 9
    ''' <summary>
    ''' Size of bMsgBuffer. It is also the ceiling the template, trend and exception methods use to
    ''' work out how many items fit in one message.
    ''' </summary>
    Private Const SIGMAMaxMsgLength As Integer = 32767
    Private Const SIGMAMaxMsgLength_Slow As Integer = 1452
    ''' <summary>
    ''' Chunk size for draining surplus socket bytes and for FTP data reads.
    ''' </summary>
    Private Const SIGMAClearMsgLength As Integer = 1024
    ''' <summary>
    ''' Delay in milliseconds before each ManageSocket check. The timer is one-shot and is re-armed
    ''' at the end of every run, so two checks never overlap.
    ''' </summary>
    Private Const SIGMAConnectionTimeout As Integer = 30000
    ''' <summary>
    ''' Polling period of the log callback timers, which are also re-armed after each run.
    ''' </summary>
    Private Const SIGMAClientEventTimeout As Integer = 1000
    Private Const SIGMAMaxChannels As Short = 4
    ''' <summary>
    ''' Character tag values are clamped to this many bytes before a message is sized.
    ''' </summary>
    Private Const SIGMAMaxCharValueLength As Long = 128
    ''' <summary>
    ''' Upper bound on tags per InitializeTemplate batch, per log subscription and per log read.
    ''' </summary>
    Private Const SIGMAMaxInitializeTemplateTags As Short = 500
    Private Const SIGMAMaxInitializeTemplateTags_Slow As Short = 35
    Private Const SIGMAMaxTrendSampleRqst As Integer = 2040

    ''' <summary>
    ''' Disconnected after Shutdown or a failed socket, Connecting while ManageSocket rebuilds the
    ''' link, and Connected once requests may be sent.
    ''' </summary>
    Public Enum ConnectionState
        Disconnected
        Connecting
        Connected
    End Enum

    ''' <summary>
    ''' One tag's description, filled from the server by GetTag or from the local database by
    ''' GetTagDb. lTagId and bLoaded are set only by the bulk GetTagDb, and sDescription and sUnits
    ''' only by the database readers.
    ''' </summary>
    Public Structure Tag
        Public lTagId As Integer
        Public sTagName As String
        Public oDataType As DataType
        Public fdOffset As Double
        Public fdScale As Double
        Public bException As Boolean
        Public bTrended As Boolean
        Public lExceptionId As Integer
        Public lUserItem1 As Integer
        Public lUserItem2 As Integer
        Public sDescription As String
        Public sUnits As String
        Public bLoaded As Boolean

        ''' <summary>
        ''' Codes that SIGMATagInfo.DataType accepts from byte 74 of a tag info reply; any other
        ''' code maps to Undefined. The database readers cast the DATA_TYPE column to this enum
        ''' without that check.
        ''' </summary>
        Public Enum DataType
            Undefined = 0
            FloatingPoint = 8
            DoubleInteger = 16
            DoubleIntegerA = 17
            DoubleIntegerB = 18
            DoubleIntegerC = 19
            SingleInteger = 32
            Bit = 64
            Character = 128
        End Enum
    End Structure

    ''' <summary>
    ''' One exception record, copied field by field by GetExceptionList and GetExceptionHistory from
    ''' a 170-byte reply record.
    ''' </summary>
    Public Structure Exceptions
        Public dExceptionTime As Date
        Public dClearTime As Date
        Public dAcknowledgeTime As Date
        Public oExceptionType As ExceptionType
        Public lClassMask As Integer
        Public lTagId As Integer
        Public lExceptionId As Integer
        Public sTagName As String
        Public sExceptionType As String
        Public sExceptionMessage As String

        ''' <summary>
        ''' Codes accepted when a record is decoded. All is not among them, so a decoded record
        ''' never carries it, and an unknown code becomes Undefined.
        ''' </summary>
        Public Enum ExceptionType
            Undefined = 0
            HighFault = 2
            LowFault = 4
            HighAlarm = 8
            LowAlarm = 16
            HighOperatorEvent = 32
            LowOperatorEvent = 64
            All = 128
        End Enum
    End Structure


    ''' <summary>
    ''' Written as a 2-byte per-tag type code (0 to 3) in template and log messages. It also selects
    ''' the value width: 2, 4, 4 or 8 bytes.
    ''' </summary>
    Public Enum TemplateDataType
        SingleInteger
        DoubleInteger
        SingleFloat
        DoubleFloat
    End Enum


    ''' <summary>
    ''' Unix epoch, used to turn the server's second and hundredth-of-a-second counters into Date
    ''' values.
    ''' </summary>
    Private d1970 As Date
    ''' <summary>
    ''' FTP session and worker thread that copy the tag database files. oFTPThread is checked so
    ''' that a second download does not start while one is running.
    ''' </summary>
    Private oFTP As FTP
    Private oFTPThread As Thread
    ''' <summary>
    ''' Open only between a successful OpenTagDb and CloseTagDb. FTPStartupFiles waits while
    ''' bTagDbOpened is True, so it never overwrites a file that is in use.
    ''' </summary>
    Private oTagDbConnection As OleDb.OleDbConnection
    ''' <summary>
    ''' Internal connection state that gates SIGMARequest. oConnectionState is the published copy,
    ''' set only after connect or reconnect work finishes, so outside readers do not see Connected
    ''' in the middle of setup.
    ''' </summary>
    Private oLocalConnectionState As ConnectionState
    Private bTagDbOpened As Boolean
    ''' <summary>
    ''' Becomes True once the local tag database is settled: its timestamp matched, the download
    ''' attempt finished, or the first connect failed. OpenTagDb waits on it.
    ''' </summary>
    Private bTagDbInquired As Boolean

    ''' <summary>
    ''' Serialises all socket use. A Mutex is re-entrant for its owning thread, which lets
    ''' ManageSocket and SocketConnectComplete call SIGMARequest while they already hold it.
    ''' </summary>
    Public oRequestMutex As Mutex
    Public oSocket As Socket
    Public oHostEntry As IPHostEntry
    Public oEndPoint As IPEndPoint
    ''' <summary>
    ''' One-shot timer that drives ManageSocket. SocketConnectComplete creates it at its end, and
    ''' SIGMARequest forces it to fire at once when the socket is found disconnected.
    ''' </summary>
    Public oConnectionTimer As Threading.Timer
    Public oClientEventRawTimer As Threading.Timer
    ''' <summary>
    ''' Log subscriptions keyed by log id, each holding the delegate to call. The matching timer
    ''' exists only while its list is not empty.
    ''' </summary>
    Public oClientEventRawList As SortedList
    Public oClientEventScaledTimer As Threading.Timer
    Public oClientEventScaledList As SortedList
    ''' <summary>
    ''' Incremented for every request and written into the header; replies carrying another serial
    ''' number are discarded. It is reset to zero on each reconnect.
    ''' </summary>
    Public lSerialNumber As Integer
    ''' <summary>
    ''' Creation time of the local slcvar.dbf as this class knows it. It is set equal to
    ''' dTrendBaseTime when the copy is considered current, and OpenTagDb opens the database only
    ''' when the two match.
    ''' </summary>
    Public dTagFileCreateTime As Date
    ''' <summary>
    ''' Server trend base time, kept both as seconds since 1970 (header bytes 20–23) and as a Date.
    ''' Every hundredths-of-a-second offset sent or received for trends and exceptions is relative
    ''' to it.
    ''' </summary>
    Public dTrendBaseTime As Date
    Public lTrendBaseTime As Integer
    ''' <summary>
    ''' Hundredths of a second elapsed since the trend base time, refreshed from header bytes 24–27
    ''' of every successful reply.
    ''' </summary>
    Public dlTrendUpdateTime As Long
    ''' <summary>
    ''' Raw trend interval: the config ticks times 10. GetTrendData treats it as milliseconds,
    ''' dividing by 1000 for seconds and by 10 for hundredths.
    ''' </summary>
    Public fdTrendSampleRate As Double
    Public lTrendReductionRate As Integer
    Public fdTrendRawHours As Double
    Public fdTrendReducedHours As Double
    Public lExceptionHistoryCount As Integer
    ''' <summary>
    ''' Database directory on the server (RMX) and its local counterpart (DOS). File names are
    ''' appended directly, so each path must already end in a separator.
    ''' </summary>
    Public sDatabaseDirectoryDOS As String
    Public sDatabaseDirectoryRMX As String
    Public oConnectionState As ConnectionState
    ''' <summary>
    ''' Last socket error code, reset to 0 at the start of each request.
    ''' </summary>
    Public lSocketStatus As Integer
    ''' <summary>
    ''' Server status word from header bytes 8–11 of the latest reply.
    ''' </summary>
    Public lTcpStatus As Integer
    ''' <summary>
    ''' nRequestStatus is -1 when a request could not be sent or completed and 0 otherwise.
    ''' nFunctionStatus holds the status field of the reply. nCompoundStatus becomes -1 when any
    ''' per-tag entry is not SIGMASuccess.
    ''' </summary>
    Public nRequestStatus As Short
    Public nFunctionStatus As Short
    Public nCompoundStatus As Short
    ''' <summary>
    ''' Per-tag status of the last multi-tag call, indexed like the caller's arrays.
    ''' ClearFunctionStatus reallocates it with all entries zero whenever it is given a count.
    ''' </summary>
    Public nCompoundState() As Short
    Public lTcpTimeoutMs As Integer
    ''' <summary>
    ''' bMsgBuffer receives every reply, and callers decode it after SIGMARequest returns.
    ''' bClearBuffer only swallows surplus bytes.
    ''' </summary>
    Public bMsgBuffer() As Byte
    Public bClearBuffer() As Byte

    ''' <summary>
    ''' Resolves the host, builds the endpoint from its first address and starts an asynchronous
    ''' connect. The constructor returns before the link is up, so early calls fail with
    ''' nRequestStatus = -1. A socket error is recorded in lSocketStatus and rethrown, and an empty
    ''' lookup throws ArgumentException.
    ''' </summary>
    Public Sub New(ByVal sHostName As String, Optional ByVal lPort As Integer = SIGMAPort)
        d1970 = New Date(1970, 1, 1)
        oRequestMutex = New Mutex(False)
        ReDim bMsgBuffer(SIGMAMaxMsgLength - 1)
        ReDim bClearBuffer(SIGMAClearMsgLength - 1)
        oClientEventRawList = New SortedList
        oClientEventScaledList = New SortedList
        oFTP = New FTP
        Try
            oHostEntry = Dns.Resolve(sHostName)
            If oHostEntry Is Nothing Then
                Throw New ArgumentException
            End If
            ' Only the first resolved address is used, here and for the FTP connection.
            oEndPoint = New IPEndPoint(oHostEntry.AddressList(0), lPort)
            SocketConnect() ' causes Connection state to change...
        Catch oSocketException As SocketException
            lSocketStatus = oSocketException.ErrorCode
            Throw oSocketException
        End Try
    End Sub

    ''' <summary>
    ''' Resets the per-call status to success. Every public request method calls one of these
    ''' overloads first, so the status fields always describe the most recent call only.
    ''' </summary>
    Private Sub ClearFunctionStatus()
        nFunctionStatus = SIGMASuccess
        nCompoundStatus = SIGMASuccess
    End Sub

    ''' <summary>
    ''' Also reallocates nCompoundState to lCompoundCount zeroed entries, all SIGMASuccess. A count
    ''' of zero or less keeps the previous array.
    ''' </summary>
    Private Sub ClearFunctionStatus(ByVal lCompoundCount As Integer)
        ClearFunctionStatus()
        If lCompoundCount > 0 Then ReDim nCompoundState(lCompoundCount - 1)
    End Sub

    ''' <summary>
    ''' Closes any old socket and begins a new asynchronous connect whose completion runs
    ''' SocketConnectComplete. Both states become Disconnected and the serial number restarts at
    ''' zero, so the first request on the new link carries serial 1.
    ''' </summary>
    Private Sub SocketConnect()
        Try
            lSerialNumber = 0
            lSocketStatus = 0
            oLocalConnectionState = ConnectionState.Disconnected
            oConnectionState = oLocalConnectionState
            If oSocket IsNot Nothing Then
                ' Shutdown can throw on a socket that never connected; that is ignored so that
                ' Close still runs.
                Try
                    oSocket.Shutdown(SocketShutdown.Both)
                Catch
                End Try
                oSocket.Close()
                oSocket = Nothing
            End If
            oSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.IP)
            ' Only socket errors are caught and recorded here; any other exception goes back to
            ' the constructor.
            oSocket.BeginConnect(oEndPoint, AddressOf SocketConnectComplete, Nothing)
        Catch oSocketException As SocketException
            lSocketStatus = oSocketException.ErrorCode
        Catch oException As Exception
            Throw oException
        End Try
    End Sub

    ''' <summary>
    ''' Completion of the first connect. While holding the mutex it finishes the connect, sends a
    ''' hello to learn the trend base time and reads the configuration. It then compares the local
    ''' tag file's creation time with the base time to decide whether a fresh copy must be fetched
    ''' by FTP. Whatever happens, it creates the health-check timer and releases the mutex, so
    ''' ManageSocket takes over from here.
    ''' </summary>
    Private Sub SocketConnectComplete(ByVal oIAsyncResult As IAsyncResult)
        Try
            oRequestMutex.WaitOne()
            ' If the connect failed, the socket is not connected. The database is then marked
            ' settled so OpenTagDb does not wait forever, and the timer created below retries the
            ' link.
            If oSocket.Connected Then
                oSocket.EndConnect(oIAsyncResult)
                ' The internal state must read Connected before the hello and config requests,
                ' because SIGMARequest refuses to send otherwise. The public state follows only at
                ' the end.
                oLocalConnectionState = ConnectionState.Connected
                Dim oSIGMAHeader As New SIGMAHeader
                ' Hello is a header-only request. A 32-byte reply covers every header field read
                ' here.
                If SIGMARequest(oSIGMAHeader, SIGMAHeaderLength, SIGMATagNameLength, SIGMAHelloRequest, 5000) > 0 Then
                    lTrendBaseTime = oSIGMAHeader.TrendBaseTime(bMsgBuffer)
                    dlTrendUpdateTime = oSIGMAHeader.TrendUpdateTime(bMsgBuffer)
                    ' Example: a base of 1,000,000 seconds gives 1970-01-12 13:46:40.
                    dTrendBaseTime = d1970.AddSeconds(lTrendBaseTime)
                End If

                Dim oSIGMAConfig As New SIGMAConfig
                If SIGMARequest(oSIGMAConfig.Header, SIGMAHeaderLength, SIGMAConfigLength, SIGMAConfigRequest, 5000) > 0 Then
                    sDatabaseDirectoryRMX = oSIGMAConfig.DatabaseDirectoryRMX(bMsgBuffer)
                    sDatabaseDirectoryDOS = oSIGMAConfig.DatabaseDirectoryDOS(bMsgBuffer)
                    ' Config fields are read straight from bMsgBuffer at the fixed offsets defined
                    ' in SIGMAConfig.
                    fdTrendSampleRate = oSIGMAConfig.RawTrendTicks(bMsgBuffer) * 10
                    lTrendReductionRate = oSIGMAConfig.TrendReductionRate(bMsgBuffer)
                    fdTrendRawHours = oSIGMAConfig.TrendRawHours(bMsgBuffer)
                    fdTrendReducedHours = oSIGMAConfig.TrendReducedHours(bMsgBuffer)
                    lExceptionHistoryCount = oSIGMAConfig.ExceptionHistoryCount(bMsgBuffer)
                End If

                ' Date.MinValue marks "no usable local copy". A missing directory is created so
                ' the download has somewhere to write, and any file-system error leaves the marker
                ' in place.
                Dim oFileInfo As FileInfo = Nothing
                dTagFileCreateTime = Date.MinValue
                Try
                    Dim oDirectoryInfo As New DirectoryInfo(sDatabaseDirectoryDOS)
                    If oDirectoryInfo.Exists Then
                        oFileInfo = New FileInfo(sDatabaseDirectoryDOS & "slcvar.dbf")
                        If oFileInfo.Exists Then
                            dTagFileCreateTime = oFileInfo.CreationTime
                        End If
                    Else
                        oDirectoryInfo.Create()
                    End If
                Catch
                End Try

                ' The creation time of slcvar.dbf doubles as a version stamp. Within five minutes
                ' of the base time the copy is accepted and its creation time is snapped exactly
                ' to the base. Otherwise the stamp is cleared and a background thread downloads
                ' the files. Example: base 08:00:00 and file created 08:03:10 differ by -3.2
                ' minutes, so the copy is accepted; a file from the previous day is replaced.
                If dTrendBaseTime <> dTagFileCreateTime Then
                    Dim oTimeSpan As TimeSpan = dTrendBaseTime.Subtract(dTagFileCreateTime)
                    If Math.Abs(oTimeSpan.TotalMinutes) < 5 Then
                        bTagDbInquired = True
                        dTagFileCreateTime = dTrendBaseTime
                        ' Only reachable when the file exists: with no file the marker is
                        ' Date.MinValue, and the gap is far above five minutes.
                        oFileInfo.CreationTime = dTagFileCreateTime
                    Else
                        dTagFileCreateTime = Date.MinValue
                        oFTPThread = New Thread(New ThreadStart(AddressOf FTPStartupFiles))
                        oFTPThread.Start()
                    End If
                Else
                    bTagDbInquired = True
                End If

                ' The state is published last, so outside code never sees Connected before the
                ' configuration fields are filled.
                oConnectionState = oLocalConnectionState
            Else
                bTagDbInquired = True
            End If
        Catch SocketError As SocketException
        Catch OtherError As Exception
        Finally
            ' Created in Finally so that the periodic checks start even after a failed connect.
            oConnectionTimer = New Threading.Timer(AddressOf ManageSocket, Nothing, SIGMAConnectionTimeout, Threading.Timeout.Infinite)
            oRequestMutex.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Periodic link check run by oConnectionTimer, which probes the socket with a zero-byte send.
    ''' A healthy link gets a hello that refreshes lTcpStatus and dlTrendUpdateTime, while a dead
    ''' link is torn down and reconnected synchronously. After a reconnect, a changed trend base
    ''' time triggers the same config read and database check as the first connect. Every exit, the
    ''' early Return included, passes through Finally, which re-arms the timer and releases the
    ''' mutex.
    ''' </summary>
    Private Sub ManageSocket(ByVal oState As Object)
        Try
            Dim bBlocking As Boolean
            Dim bConnected As Boolean
            Dim bTemp(0) As Byte

            oRequestMutex.WaitOne()
            ' A run that finds the state still Connecting does nothing but reschedule.
            If oLocalConnectionState = ConnectionState.Connecting Then
                Return
            End If

            bConnected = True
            bBlocking = oSocket.Blocking
            Try
                ' A zero-byte send fails on a broken connection, and any error other than native
                ' code 10035 counts as disconnected. The Blocking flag is restored in Finally.
                oSocket.Send(bTemp, 0, SocketFlags.None)
            Catch SocketError As SocketException
                If SocketError.NativeErrorCode <> 10035 Then bConnected = False
            Finally
                oSocket.Blocking = bBlocking
            End Try
            If Not oSocket.Connected Then bConnected = False ' Mono: a zero-byte send on a broken link does not fail

            If bConnected = False Then
                ' Published as Connecting so callers can see a rebuild in progress. Requests are
                ' refused until the internal state turns Connected after Connect succeeds.
                oLocalConnectionState = ConnectionState.Connecting
                oConnectionState = oLocalConnectionState
                lSerialNumber = 0
                lSocketStatus = 0

                If oSocket IsNot Nothing Then
                    Try
                        oSocket.Shutdown(SocketShutdown.Both)
                    Catch
                    End Try
                    oSocket.Close()
                    oSocket = Nothing
                End If

                oSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.IP)
                ' Synchronous connect. A failure raises SocketException, which the handler below
                ' answers by marking the link Disconnected, and the next timer run tries again.
                oSocket.Connect(oEndPoint)
                oLocalConnectionState = ConnectionState.Connected

                Dim oSIGMAHeader As New SIGMAHeader
                If SIGMARequest(oSIGMAHeader, SIGMAHeaderLength, SIGMATagNameLength, SIGMAHelloRequest, 5000) > 0 Then
                    ' The configuration and database check are repeated only when the base time
                    ' differs from the cached one; the same base time means the cached settings
                    ' and local copy still apply.
                    If oSIGMAHeader.TrendBaseTime(bMsgBuffer) <> lTrendBaseTime Then
                        lTrendBaseTime = oSIGMAHeader.TrendBaseTime(bMsgBuffer)
                        dlTrendUpdateTime = oSIGMAHeader.TrendUpdateTime(bMsgBuffer)
                        dTrendBaseTime = d1970.AddSeconds(lTrendBaseTime)

                        Dim oSIGMAConfig As New SIGMAConfig
                        If SIGMARequest(oSIGMAConfig.Header, SIGMAHeaderLength, SIGMAConfigLength, SIGMAConfigRequest, 5000) > 0 Then
                            sDatabaseDirectoryRMX = oSIGMAConfig.DatabaseDirectoryRMX(bMsgBuffer)
                            sDatabaseDirectoryDOS = oSIGMAConfig.DatabaseDirectoryDOS(bMsgBuffer)
                            fdTrendSampleRate = oSIGMAConfig.RawTrendTicks(bMsgBuffer) * 10
                            lTrendReductionRate = oSIGMAConfig.TrendReductionRate(bMsgBuffer)
                            fdTrendRawHours = oSIGMAConfig.TrendRawHours(bMsgBuffer)
                            fdTrendReducedHours = oSIGMAConfig.TrendReducedHours(bMsgBuffer)
                            lExceptionHistoryCount = oSIGMAConfig.ExceptionHistoryCount(bMsgBuffer)
                        End If

                        ' A download already in progress is left alone and the check is skipped.
                        If oFTPThread Is Nothing OrElse oFTPThread.ThreadState = ThreadState.Stopped Then
                            Dim oFileInfo As FileInfo = Nothing
                            Dim dCreateTime As Date = Date.MinValue

                            Try
                                Dim oDirectoryInfo As New DirectoryInfo(sDatabaseDirectoryDOS)
                                If oDirectoryInfo.Exists Then
                                    oFileInfo = New FileInfo(sDatabaseDirectoryDOS & "slcvar.dbf")
                                    ' Unlike the first connect, this reads the creation time even
                                    ' if the file is absent. FileInfo then reports a fixed early
                                    ' date far from the base time, so a download follows.
                                    dCreateTime = oFileInfo.CreationTime
                                Else
                                    oDirectoryInfo.Create()
                                End If
                            Catch
                            End Try

                            If dTrendBaseTime <> dCreateTime Then
                                Dim oTimeSpan As TimeSpan = dTrendBaseTime.Subtract(dCreateTime)
                                If Math.Abs(oTimeSpan.TotalMinutes) < 5 Then
                                    dCreateTime = dTrendBaseTime
                                    oFileInfo.CreationTime = dCreateTime
                                Else
                                    dCreateTime = Date.MinValue
                                    oFTPThread = New Thread(New ThreadStart(AddressOf FTPStartupFiles))
                                    oFTPThread.Start()
                                End If
                            End If
                            ' dTagFileCreateTime equals the base time only when the copy was
                            ' accepted. Otherwise it holds Date.MinValue until FTPStartupFiles
                            ' stamps the new file.
                            dTagFileCreateTime = dCreateTime
                        End If
                    End If
                End If
                oConnectionState = oLocalConnectionState

            Else
                ' Healthy link: a hello keeps the connection in use and refreshes the status and
                ' elapsed-time fields.
                Dim oSIGMAHeader As New SIGMAHeader
                If SIGMARequest(oSIGMAHeader, SIGMAHeaderLength, SIGMATagNameLength, SIGMAHelloRequest, 5000) > 0 Then
                    lTcpStatus = oSIGMAHeader.TcpStatus(bMsgBuffer)
                    dlTrendUpdateTime = oSIGMAHeader.TrendUpdateTime(bMsgBuffer)
                End If
            End If

        Catch SocketError As SocketException
            ' Only a socket error changes the state. Other exceptions are ignored, and the next
            ' run retries.
            lSocketStatus = SocketError.ErrorCode
            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
            End If
        Catch
        Finally
            oConnectionTimer.Change(SIGMAConnectionTimeout, Threading.Timeout.Infinite)
            oRequestMutex.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Background download of the tag database index and table from the server's database directory
    ''' to the local one. It waits until no database connection is open, logs in over FTP and
    ''' fetches the .cdx before the .dbf. Only when the .dbf arrives is its creation time set to the
    ''' trend base time, which is what OpenTagDb checks. The session is always closed and
    ''' bTagDbInquired set, so waiting callers are released even after a failed transfer.
    ''' </summary>
    Private Sub FTPStartupFiles()
        ' The open OLE DB connection holds the file, so the download polls every 200 ms until
        ' CloseTagDb clears the flag.
        Do While bTagDbOpened
            Thread.Sleep(200)
        Loop

        ' Port 21 is the FTP control port; the host is the first address the constructor resolved.
        If oFTP.Open(oHostEntry.AddressList(0).ToString, 21, "super", "<FTP_PASSWORD>") Then
            If oFTP.ReceiveFile(sDatabaseDirectoryDOS & "slcvar.cdx", sDatabaseDirectoryRMX & "slcvar.cdx") Then
                If oFTP.ReceiveFile(sDatabaseDirectoryDOS & "slcvar.dbf", sDatabaseDirectoryRMX & "slcvar.dbf") Then
                    Try
                        Dim oFileInfo As FileInfo = New FileInfo(sDatabaseDirectoryDOS & "slcvar.dbf")
                        If oFileInfo.Exists Then
                            ' Setting dTagFileCreateTime before bTagDbInquired means OpenTagDb,
                            ' once it stops waiting, finds the two stamps equal.
                            dTagFileCreateTime = dTrendBaseTime
                            oFileInfo.CreationTime = dTagFileCreateTime
                        End If
                    Catch
                    End Try
                End If
            End If
        End If

        oFTP.Close()
        bTagDbInquired = True
    End Sub

    ''' <summary>
    ''' Sends one request and collects its reply in bMsgBuffer. The header fields are filled here,
    ''' so callers supply only the body; this overload sends the bare 34-byte header. Reading
    ''' continues until nMsgRecvLength bytes of the matching reply have arrived, and interim or
    ''' older-serial replies are cut out along the way. It returns the byte count (above zero on
    ''' success) or 0. On failure nRequestStatus is -1 or lSocketStatus holds the socket error.
    ''' </summary>
    Private Function SIGMARequest(ByVal oMsgHeader As SIGMAHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Try
            oRequestMutex.WaitOne()
            ' A disconnected socket makes the health-check timer fire at once, so ManageSocket
            ' rebuilds the link in the background while this call fails.
            If oSocket.Connected = False Then oConnectionTimer.Change(0, Threading.Timeout.Infinite)
            If oLocalConnectionState <> ConnectionState.Connected Then
                nRequestStatus = -1
                Return 0
            End If

            nRequestStatus = SIGMASuccess
            lSocketStatus = 0
            ' The serial number pairs each reply with its request; see the serial check below.
            lSerialNumber += 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.bMsgSubType = SIGMAMsgSubtype
            oMsgHeader.bMsgType = SIGMAMsgType
            oMsgHeader.lSerialNumber = lSerialNumber
            oMsgHeader.nSrvRqstId = nMsgId
            ' lTimeout applies to each Receive call, not to the whole exchange, and a timeout
            ' raises SocketException.
            oSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, lTimeout)
            oSocket.Send(oMsgHeader.ToByteArray(), nMsgRqstLength, SocketFlags.None)

            Dim lMsgLength As Integer = 0
            Dim bMsgComplete As Boolean = False
            Dim nMsgLength As Short

            ' Example: expecting 86 bytes, the first Receive brings a 34-byte interim message
            ' followed by 52 bytes of the real reply. The interim message is dropped by shifting
            ' the 52 bytes to the front. The real header then matches the serial, and the outer
            ' loop reads the last 34 bytes.
            Do While lMsgLength < nMsgRecvLength
                Dim nReceived As Integer = oSocket.Receive(bMsgBuffer, lMsgLength, nMsgRecvLength - lMsgLength, SocketFlags.None)
                lMsgLength += nReceived
                ' Zero bytes received means the peer closed the connection.
                If nReceived = 0 Then
                    nRequestStatus = -1
                    Return 0
                End If

                ' The header is inspected only once at least 32 bytes are present, which covers
                ' every header field SIGMAHeader reads. After the matching reply is found, the
                ' inner loop no longer runs.
                Do While Not bMsgComplete And lMsgLength >= SIGMATagNameLength
                    bMsgComplete = True
                    nMsgLength = oMsgHeader.MsgLength(bMsgBuffer)
                    ' A zero or negative length leaves bMsgComplete True, so the bytes are taken
                    ' as the reply without further checks.
                    If nMsgLength > 0 Then
                        If oMsgHeader.Waiting(bMsgBuffer) Then
                            bMsgComplete = False
                            If lMsgLength > nMsgLength Then
                                Array.Copy(bMsgBuffer, nMsgLength, bMsgBuffer, 0, lMsgLength - nMsgLength)
                            End If
                            lMsgLength -= nMsgLength
                        Else
                            If oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber Then
                                bMsgComplete = False
                                If lMsgLength > nMsgLength Then
                                    Array.Copy(bMsgBuffer, nMsgLength, bMsgBuffer, 0, lMsgLength - nMsgLength)
                                End If
                                lMsgLength -= nMsgLength
                            Else
                                ' A reply shorter than expected, such as a bare error reply, ends
                                ' the outer loop as soon as its own length has arrived.
                                If nMsgRecvLength > nMsgLength Then
                                    nMsgRecvLength = nMsgLength
                                End If
                            End If
                        End If
                    End If
                Loop
            Loop

            ' Bytes beyond the expected reply are read off and discarded so the next request
            ' starts on a message boundary. Available is an Integer, and any nonzero value counts
            ' as True.
            Do While oSocket.Available
                oSocket.Receive(bClearBuffer, 0, SIGMAClearMsgLength, SocketFlags.None)
            Loop

            ' The status word and elapsed time ride on every reply, so each request refreshes
            ' them.
            lTcpStatus = oMsgHeader.TcpStatus(bMsgBuffer)
            dlTrendUpdateTime = oMsgHeader.TrendUpdateTime(bMsgBuffer)
            Return lMsgLength

        Catch oSocketException As SocketException
            lSocketStatus = oSocketException.ErrorCode
            ' The state is downgraded only when the socket itself reports disconnected. A receive
            ' timeout on a live socket keeps it Connected.
            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
            End If
            Return 0

        Catch
            nRequestStatus = -1
            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Same exchange as the overload above, but the caller supplies the whole request in bMsg. The
    ''' filled header is copied over its first 34 bytes, which the message classes leave zero, and
    ''' the first nMsgRqstLength bytes of bMsg are sent.
    ''' </summary>
    Private Function SIGMARequest(ByVal bMsg() As Byte, ByVal oMsgHeader As SIGMAHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Try
            oRequestMutex.WaitOne()
            If oSocket.Connected = False Then oConnectionTimer.Change(0, Threading.Timeout.Infinite)
            If oLocalConnectionState <> ConnectionState.Connected Then
                nRequestStatus = -1
                Return 0
            End If

            nRequestStatus = SIGMASuccess
            lSocketStatus = 0
            lSerialNumber += 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.bMsgSubType = SIGMAMsgSubtype
            oMsgHeader.bMsgType = SIGMAMsgType
            oMsgHeader.lSerialNumber = lSerialNumber
            oMsgHeader.nSrvRqstId = nMsgId
            Array.Copy(oMsgHeader.ToByteArray, 0, bMsg, 0, SIGMAHeaderLength)
            oSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, lTimeout)
            oSocket.Send(bMsg, nMsgRqstLength, SocketFlags.None)

            Dim lMsgLength As Integer = 0
            Dim bMsgComplete As Boolean = False
            Dim nMsgLength As Short

            Do While lMsgLength < nMsgRecvLength
                Dim nReceived As Integer = oSocket.Receive(bMsgBuffer, lMsgLength, nMsgRecvLength - lMsgLength, SocketFlags.None)
                lMsgLength += nReceived
                If nReceived = 0 Then
                    nRequestStatus = -1
                    Return 0
                End If

                Do While Not bMsgComplete And lMsgLength >= SIGMATagNameLength
                    bMsgComplete = True
                    nMsgLength = oMsgHeader.MsgLength(bMsgBuffer)
                    If nMsgLength > 0 Then
                        If oMsgHeader.Waiting(bMsgBuffer) Then
                            bMsgComplete = False
                            If lMsgLength > nMsgLength Then
                                Array.Copy(bMsgBuffer, nMsgLength, bMsgBuffer, 0, lMsgLength - nMsgLength)
                            End If
                            lMsgLength -= nMsgLength
                        Else
                            If oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber Then
                                bMsgComplete = False
                                If lMsgLength > nMsgLength Then
                                    Array.Copy(bMsgBuffer, nMsgLength, bMsgBuffer, 0, lMsgLength - nMsgLength)
                                End If
                                lMsgLength -= nMsgLength
                            Else
                                If nMsgRecvLength > nMsgLength Then
                                    nMsgRecvLength = nMsgLength
                                End If
                            End If
                        End If
                    End If
                Loop
            Loop

            Do While oSocket.Available
                oSocket.Receive(bClearBuffer, 0, SIGMAClearMsgLength, SocketFlags.None)
            Loop

            lTcpStatus = oMsgHeader.TcpStatus(bMsgBuffer)
            dlTrendUpdateTime = oMsgHeader.TrendUpdateTime(bMsgBuffer)
            Return lMsgLength

        Catch oSocketException As SocketException
            lSocketStatus = oSocketException.ErrorCode
            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
            End If
            Return 0

        Catch
            nRequestStatus = -1
            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Timer callback for raw-value log subscriptions. It peeks at the next queued log entry and
    ''' takes it only when its id is not a scaled subscription, leaving those to
    ''' CheckClientEventsScaled. The values are fetched with LogGetRaw and passed to the delegate
    ''' registered for the fetched id. At the end the timer is re-armed under the list lock, and
    ''' only if LogCancel has not removed it.
    ''' </summary>
    Private Sub CheckClientEventsRaw(ByVal oState As Object)
        Dim dTime As Date
        Dim lLogId As Integer
        Dim nTagQty As Short
        Dim ClientEventRaw As UHMI.ClientEventRawDelegate
        Dim lTagVal() As Integer
        Dim lIndex As Integer

        If LogPeek(lLogId, dTime, nTagQty) AndAlso oClientEventScaledList.IndexOfKey(lLogId) < 0 Then
            ' The array is sized from the peeked quantity, so LogGetRaw asks for exactly that many
            ' values, capped at 500.
            ReDim lTagVal(nTagQty - 1)
            If LogGetRaw(lLogId, dTime, nTagQty, lTagVal) Then
                ' The delegate runs while the list is locked, so LogCancel on another thread waits
                ' until it returns.
                SyncLock oClientEventRawList
                    lIndex = oClientEventRawList.IndexOfKey(lLogId)
                    If lIndex >= 0 Then
                        ClientEventRaw = CType(oClientEventRawList.GetByIndex(lIndex), UHMI.ClientEventRawDelegate)
                        ClientEventRaw(lLogId, dTime, lTagVal)
                    End If
                End SyncLock
            End If
        End If

        SyncLock oClientEventRawList
            If Not oClientEventRawTimer Is Nothing Then oClientEventRawTimer.Change(SIGMAClientEventTimeout, Threading.Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Mirror of CheckClientEventsRaw for scaled subscriptions. Entries whose id is in the raw list
    ''' are skipped here, and the values arrive as doubles through LogGetScaled.
    ''' </summary>
    Private Sub CheckClientEventsScaled(ByVal oState As Object)
        Dim dTime As Date
        Dim lLogId As Integer
        Dim nTagQty As Short
        Dim ClientEventScaled As UHMI.ClientEventScaledDelegate
        Dim fdTagVal() As Double
        Dim lIndex As Integer

        If LogPeek(lLogId, dTime, nTagQty) AndAlso oClientEventRawList.IndexOfKey(lLogId) < 0 Then
            ReDim fdTagVal(nTagQty - 1)
            If LogGetScaled(lLogId, dTime, nTagQty, fdTagVal) Then
                SyncLock oClientEventScaledList
                    lIndex = oClientEventScaledList.IndexOfKey(lLogId)
                    If lIndex >= 0 Then
                        ClientEventScaled = CType(oClientEventScaledList.GetByIndex(lIndex), UHMI.ClientEventScaledDelegate)
                        ClientEventScaled(lLogId, dTime, fdTagVal)
                    End If
                End SyncLock
            End If
        End If

        SyncLock oClientEventScaledList
            If Not oClientEventScaledTimer Is Nothing Then oClientEventScaledTimer.Change(SIGMAClientEventTimeout, Threading.Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Closes the link and stops the health-check timer, so no automatic reconnect follows.
    ''' Afterwards oSocket is Nothing, and later requests fail inside SIGMARequest with
    ''' nRequestStatus = -1.
    ''' </summary>
    Public Sub Shutdown()
        Try
            oRequestMutex.WaitOne()
            ClearFunctionStatus()
            lSocketStatus = 0
            oLocalConnectionState = ConnectionState.Disconnected
            oConnectionState = oLocalConnectionState
            If oSocket IsNot Nothing Then
                Try
                    oSocket.Shutdown(SocketShutdown.Both)
                Catch
                End Try
                oSocket.Close()
                oSocket = Nothing
            End If
            oConnectionTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
        Catch
        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the local tag table for the GetTagDb readers. It polls every 200 ms until no FTP
    ''' transfer is running and the connect logic has settled the database, reporting progress once
    ''' through fStatusDelegate. It returns False unless the local file's stamp equals the server's
    ''' trend base time, meaning the copy was accepted or freshly downloaded. Calling it again while
    ''' open returns True at once.
    ''' </summary>
    Public Function OpenTagDb(Optional ByVal fStatusDelegate As UHMI.StatusDelegate = Nothing) As Boolean
        If bTagDbOpened Then Return True
        Try
            Dim bInitMsg As Boolean = True
            Do While oFTP.Connected Or Not bTagDbInquired
                Thread.Sleep(200)
                ' The progress message is sent only on the first pass through the loop.
                If fStatusDelegate IsNot Nothing And bInitMsg Then
                    fStatusDelegate("Copying Database... " & "Server: " & oEndPoint.Address.ToString & vbCrLf & sDatabaseDirectoryDOS)
                    bInitMsg = False
                End If
            Loop

            If dTrendBaseTime <> dTagFileCreateTime Then Return False

            ' The data source is the local slcvar.dbf in the DOS directory, later queried as the
            ' table SLCVAR.
            oTagDbConnection = New OleDb.OleDbConnection("Provider=VFPOLEDB.1;Data Source=" & sDatabaseDirectoryDOS & "slcvar.dbf;")
            oTagDbConnection.Open()
            bTagDbOpened = True
            Return True

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases the database file. FTPStartupFiles waits on bTagDbOpened, so a pending download
    ''' proceeds only after this.
    ''' </summary>
    Public Sub CloseTagDb()
        If oTagDbConnection IsNot Nothing Then
            oTagDbConnection.Close()
            oTagDbConnection = Nothing
        End If
        bTagDbOpened = False
    End Sub

    ''' <summary>
    ''' Reads one column of the named tag into vValue. The column name goes into the SQL text as
    ''' given, while the tag name is a positional parameter: OLE DB binds ? by position, so the
    ''' parameter name is only a label. Nothing is sent as an empty string. When no row matches or
    ''' an error occurs, vValue is left unchanged.
    ''' </summary>
    Public Sub GetTagDb(ByVal sTagName As String, ByVal sField As String, ByRef vValue As Object)
        Dim sQuery As String = "SELECT " & sField & " FROM SLCVAR WHERE SLC_GNAME = ?"

        Try
            Dim oCommand As New OleDb.OleDbCommand(sQuery, oTagDbConnection)
            oCommand.Parameters.AddWithValue("@SLC_GNAME", If(sTagName, String.Empty))
            Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader(CommandBehavior.SingleRow)
            If oReader.Read Then vValue = oReader.GetValue(0)
            oReader.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Several columns at once. The select list is built by appending each name and a comma, then
    ''' dropping the last comma, so {"UNITS","DESCRIP"} yields SELECT UNITS,DESCRIP FROM SLCVAR.
    ''' Values are copied by position, and the length of vValue decides how many columns are read.
    ''' </summary>
    Public Sub GetTagDb(ByVal sTagName As String, ByVal sField() As String, ByVal vValue() As Object)
        Dim sQuery As String = "SELECT "
        Dim i As Integer

        For i = 0 To sField.Length - 1
            sQuery &= sField(i) & ","
        Next
        sQuery = sQuery.Substring(0, sQuery.Length - 1) & " FROM SLCVAR WHERE SLC_GNAME = ?"

        Try
            Dim oCommand As New OleDb.OleDbCommand(sQuery, oTagDbConnection)
            oCommand.Parameters.AddWithValue("@SLC_GNAME", If(sTagName, String.Empty))
            Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader(CommandBehavior.SingleRow)
            If oReader.Read Then
                For i = 0 To vValue.Length - 1
                    vValue(i) = oReader.GetValue(i)
                Next
            End If
            oReader.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Fills oTag from the database row of the named tag. Fields the table does not supply (lTagId,
    ''' lExceptionId, bLoaded) keep the values oTag already had. With no match or an error, only
    ''' fields assigned before the error change.
    ''' </summary>
    Public Sub GetTagDb(ByVal sTagName As String, ByRef oTag As Tag)

        Try
            Dim oCommand As New OleDb.OleDbCommand("SELECT * FROM SLCVAR WHERE SLC_GNAME = ?", oTagDbConnection)
            oCommand.Parameters.AddWithValue("@SLC_GNAME", If(sTagName, String.Empty))
            Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader()

            If oReader.Read Then
                oTag.sTagName = Trim(CStr(oReader.GetValue(oReader.GetOrdinal("SLC_GNAME"))))
                oTag.oDataType = CType(oReader.GetValue(oReader.GetOrdinal("DATA_TYPE")), Tag.DataType)
                oTag.fdOffset = CDbl(oReader.GetValue(oReader.GetOrdinal("OFFSET")))
                oTag.fdScale = CDbl(oReader.GetValue(oReader.GetOrdinal("SCALE_FACT")))
                ' EVENT is compared with the string "1", while TREND_NUM is compared numerically
                ' with zero.
                oTag.bException = (oReader.GetValue(oReader.GetOrdinal("EVENT")) = "1")
                oTag.bTrended = (oReader.GetValue(oReader.GetOrdinal("TREND_NUM")) <> 0)
                oTag.lUserItem1 = CInt(oReader.GetValue(oReader.GetOrdinal("USER1")))
                oTag.lUserItem2 = CInt(oReader.GetValue(oReader.GetOrdinal("USER2")))
                oTag.sDescription = CStr(oReader.GetValue(oReader.GetOrdinal("DESCRIP")))
                oTag.sUnits = CStr(oReader.GetValue(oReader.GetOrdinal("UNITS")))
            End If

            oReader.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Loads every tag row ordered by name, then resolves all the names to server ids in one
    ''' InitializeTemplate pass. bLoaded marks the tags the server accepted, and the statuses are
    ''' then reset to success, so they no longer reflect the lookup. The result is Nothing when the
    ''' table is empty or an error occurs before the array exists. An error after that returns the
    ''' array as far as it was filled.
    ''' </summary>
    Public Function GetTagDb(Optional ByVal fStatusDelegate As UHMI.StatusDelegate = Nothing) As Tag()
        Dim i As Integer = 0
        Dim lTagId() As Integer
        Dim oTag() As Tag = Nothing

        Try
            Dim oCommand As New OleDb.OleDbCommand("SELECT * FROM SLCVAR ORDER BY SLC_GNAME", oTagDbConnection)
            Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader()
            Do While oReader.Read
                ' The array grows by one element per row, and ReDim Preserve copies it each time.
                ReDim Preserve oTag(i)
                If fStatusDelegate IsNot Nothing Then
                    ' Progress is reported on rows 1, 21, 41 and so on.
                    If i Mod 20 = 0 Then fStatusDelegate("Getting Tag Information... " & "Tag: " & (i + 1).ToString & vbCrLf & oTagDbConnection.Database)
                End If
                oTag(i).sTagName = Trim(CStr(oReader.GetValue(oReader.GetOrdinal("SLC_GNAME"))))
                oTag(i).oDataType = CType(oReader.GetValue(oReader.GetOrdinal("DATA_TYPE")), Tag.DataType)
                oTag(i).fdOffset = CDbl(oReader.GetValue(oReader.GetOrdinal("OFFSET")))
                oTag(i).fdScale = CDbl(oReader.GetValue(oReader.GetOrdinal("SCALE_FACT")))
                oTag(i).bException = (oReader.GetValue(oReader.GetOrdinal("EVENT")) = "1")
                oTag(i).bTrended = (oReader.GetValue(oReader.GetOrdinal("TREND_NUM")) <> 0)
                oTag(i).lUserItem1 = CInt(oReader.GetValue(oReader.GetOrdinal("USER1")))
                oTag(i).lUserItem2 = CInt(oReader.GetValue(oReader.GetOrdinal("USER2")))
                oTag(i).sDescription = CStr(oReader.GetValue(oReader.GetOrdinal("DESCRIP")))
                oTag(i).sUnits = CStr(oReader.GetValue(oReader.GetOrdinal("UNITS")))
                i += 1
            Loop
            oReader.Close()

            Dim ssTagName(oTag.Length) As String
            For i = 0 To oTag.Length - 1
                ssTagName(i) = oTag(i).sTagName
            Next
            If fStatusDelegate IsNot Nothing Then fStatusDelegate("Verifying Tag Ids... " & " Server: " & oEndPoint.Address.ToString)
            ReDim lTagId(oTag.Length)
            InitializeTemplate(ssTagName, lTagId)

            For i = 0 To oTag.Length - 1
                oTag(i).lTagId = lTagId(i)
                ' InitializeTemplate filled nCompoundState in the same order as ssTagName, so
                ' index i refers to oTag(i).
                oTag(i).bLoaded = (nCompoundState(i) = SIGMASuccess)
                nCompoundState(i) = SIGMASuccess
            Next
            nCompoundStatus = SIGMASuccess
            nFunctionStatus = SIGMASuccess

        Catch
        End Try

        Return oTag
    End Function

    ''' <summary>
    ''' Server time is the base in seconds times 100, plus the elapsed hundredths, converted to
    ''' milliseconds after 1970. Example: base 1,000,000 s and 360,000 elapsed (one hour) give
    ''' 1970-01-12 14:46:40. The first raw trend time is that server time minus the raw retention
    ''' hours once that much time has passed since the base, otherwise the base itself; the reduced
    ''' time works the same way. A failed hello returns Date.MinValue and leaves the ByRef dates
    ''' unchanged.
    ''' </summary>
    Public Function GetServerTime(ByRef dRawFirstTime As Date, ByRef dReducedFirstTime As Date) As Date
        ClearFunctionStatus()
        Dim oSIGMAHeader As New SIGMAHeader
        If SIGMARequest(oSIGMAHeader, SIGMAHeaderLength, SIGMATagNameLength, SIGMAHelloRequest, 5000) > 0 Then
            Dim dMilliseconds As Double
            Dim dTime As Date

            dlTrendUpdateTime = oSIGMAHeader.TrendUpdateTime(bMsgBuffer)

            ' The Long literal makes the multiplication run in Long, so a large base time does not
            ' overflow Integer.
            dMilliseconds = lTrendBaseTime * 100L
            dMilliseconds += dlTrendUpdateTime
            dTime = d1970.AddMilliseconds(dMilliseconds * 10)
            ' Example: with 24 raw hours, a server time 30 hours after the base gives base + 6 h,
            ' and 10 hours after the base gives the base.
            dRawFirstTime = CType(IIf(dTime > dTrendBaseTime.AddHours(fdTrendRawHours), dTime.AddHours(fdTrendRawHours * -1), dTrendBaseTime), Date)
            dReducedFirstTime = CType(IIf(dTime > dTrendBaseTime.AddHours(fdTrendReducedHours), dTime.AddHours(fdTrendReducedHours * -1), dTrendBaseTime), Date)

            Return dTime
        End If
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' As above, and it also returns in dSynchTime the base time alone, before the elapsed part is
    ''' added. That is the same moment as dTrendBaseTime.
    ''' </summary>
    Public Function GetServerTime(ByRef dSynchTime As Date, ByRef dRawFirstTime As Date, ByRef dReducedFirstTime As Date) As Date
        ClearFunctionStatus()
        Dim oSIGMAHeader As New SIGMAHeader
        If SIGMARequest(oSIGMAHeader, SIGMAHeaderLength, SIGMATagNameLength, SIGMAHelloRequest, 5000) > 0 Then
            Dim dMilliseconds As Double
            Dim dTime As Date

            dMilliseconds = lTrendBaseTime * 100L
            dSynchTime = d1970.AddMilliseconds(dMilliseconds * 10)
            dlTrendUpdateTime = oSIGMAHeader.TrendUpdateTime(bMsgBuffer)
            dMilliseconds += dlTrendUpdateTime
            dTime = d1970.AddMilliseconds(dMilliseconds * 10)
            dRawFirstTime = CType(IIf(dTime > dTrendBaseTime.AddHours(fdTrendRawHours), dTime.AddHours(fdTrendRawHours * -1), dTrendBaseTime), Date)
            dReducedFirstTime = CType(IIf(dTime > dTrendBaseTime.AddHours(fdTrendReducedHours), dTime.AddHours(fdTrendReducedHours * -1), dTrendBaseTime), Date)

            Return dTime
        End If
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Resolves a tag name to its server id. It returns -1 when the request fails or when the reply
    ''' status, left in nFunctionStatus, is not success.
    ''' </summary>
    Public Function GetTagId(ByVal sTagName As String) As Integer
        ClearFunctionStatus()
        Dim oSIGMATagId As New SIGMATagId

        ' Example: a 40-character name is cut to its first 31 characters and byte 31 is set to
        ' zero. Characters outside ASCII are encoded as '?'.
        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagId.bTagName, 0)
        oSIGMATagId.bTagName(sTagName.Length) = 0

        ' The reply keeps the request layout: the id comes back at byte 68 and the status at byte
        ' 84.
        If SIGMARequest(oSIGMATagId.ToByteArray, oSIGMATagId.Header, SIGMATagIdLength, SIGMATagIdLength, SIGMATagIdRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagId.Status(bMsgBuffer)
            If nFunctionStatus <> SIGMASuccess Then
                Return -1
            End If
            Return oSIGMATagId.TagId(bMsgBuffer)
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Reads a tag's raw integer by id. The value is returned even when nFunctionStatus reports
    ''' failure, and a failed request returns 0, so only the status fields tell a real zero apart.
    ''' </summary>
    Public Function GetRawTagValue(ByVal lTagId As Integer) As Integer
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        oSIGMATagValue.lTagId = lTagId
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMAGetRawTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
            Return oSIGMATagValue.RawValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same read, addressed by name through the named request code.
    ''' </summary>
    Public Function GetRawTagValue(ByVal sTagName As String) As Integer
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagValue.bTagName, 0)
        oSIGMATagValue.bTagName(sTagName.Length) = 0

        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMAGetRawNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
            Return oSIGMATagValue.RawValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Scaled value, read as a double from byte 76 of the reply. A failed request gives 0, with the
    ''' same status rules as the raw read.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal lTagId As Integer) As Double
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        oSIGMATagValue.lTagId = lTagId
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMAGetScaledTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
            Return oSIGMATagValue.ScaledValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Scaled read addressed by name; the name is truncated and terminated as in GetTagId.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal sTagName As String) As Double
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagValue.bTagName, 0)
        oSIGMATagValue.bTagName(sTagName.Length) = 0

        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMAGetScaledNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
            Return oSIGMATagValue.ScaledValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a character tag of up to lLength bytes, clamped to 128. The message is 82 bytes plus
    ''' the value length, so 20 bytes give 102. Reply bytes from offset 82 are copied into the
    ''' request object's buffer, and that buffer is returned. A failed request returns Nothing.
    ''' </summary>
    Public Function GetCharTagValue(ByVal lTagId As Integer, ByVal lLength As Integer) As Byte()
        lLength = CType(IIf(lLength > SIGMAMaxCharValueLength, SIGMAMaxCharValueLength, lLength), Integer)
        ClearFunctionStatus()
        Dim oSIGMACharTagValue As New SIGMACharTagValue(lLength)
        Dim nLen As Short

        oSIGMACharTagValue.lTagId = lTagId
        nLen = CShort(SIGMACharTagValueLength + lLength)
        If SIGMARequest(oSIGMACharTagValue.ToByteArray, oSIGMACharTagValue.Header, nLen, nLen, SIGMAGetCharTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMACharTagValue.Status(bMsgBuffer)
            Return oSIGMACharTagValue.CharValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Named form of the character read; same clamping and message size.
    ''' </summary>
    Public Function GetCharTagValue(ByVal sTagName As String, ByVal lLength As Integer) As Byte()
        lLength = CType(IIf(lLength > SIGMAMaxCharValueLength, SIGMAMaxCharValueLength, lLength), Integer)
        ClearFunctionStatus()
        Dim oSIGMACharTagValue As New SIGMACharTagValue(lLength)
        Dim nLen As Short

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMACharTagValue.bTagName, 0)
        oSIGMACharTagValue.bTagName(sTagName.Length) = 0
        nLen = CShort(SIGMACharTagValueLength + lLength)
        If SIGMARequest(oSIGMACharTagValue.ToByteArray, oSIGMACharTagValue.Header, nLen, nLen, SIGMAGetCharNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMACharTagValue.Status(bMsgBuffer)
            Return oSIGMACharTagValue.CharValue(bMsgBuffer)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a raw integer to a tag by id. Only nFunctionStatus and nRequestStatus report the
    ''' outcome.
    ''' </summary>
    Public Sub SetRawTagValue(ByVal lTagId As Integer, ByVal lValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        oSIGMATagValue.lTagId = lTagId
        oSIGMATagValue.lRawValue = lValue
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMASetRawTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named raw write; the name is truncated and terminated as in GetTagId.
    ''' </summary>
    Public Sub SetRawTagValue(ByVal sTagName As String, ByVal lValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagValue.bTagName, 0)
        oSIGMATagValue.bTagName(sTagName.Length) = 0
        oSIGMATagValue.lRawValue = lValue
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMASetRawNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Writes a scaled double into bytes 76–83 of the message, addressed by id.
    ''' </summary>
    Public Sub SetScaledTagValue(ByVal lTagId As Integer, ByVal fdValue As Double)
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        oSIGMATagValue.lTagId = lTagId
        oSIGMATagValue.fdScaledValue = fdValue
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMASetScaledTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
        End If
    End Sub

    Public Sub SetScaledTagValue(ByVal sTagName As String, ByVal fdValue As Double)
        ClearFunctionStatus()
        Dim oSIGMATagValue As New SIGMATagValue

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagValue.bTagName, 0)
        oSIGMATagValue.bTagName(sTagName.Length) = 0
        oSIGMATagValue.fdScaledValue = fdValue
        If SIGMARequest(oSIGMATagValue.ToByteArray, oSIGMATagValue.Header, SIGMATagValueLength, SIGMATagValueLength, SIGMASetScaledNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValue.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Writes up to 128 bytes of bValue and cuts longer input: 200 bytes send only the first 128,
    ''' in a 210-byte message.
    ''' </summary>
    Public Sub SetCharTagValue(ByVal lTagId As Integer, ByVal bValue() As Byte)
        Dim lLength As Integer = CType(IIf(bValue.Length > SIGMAMaxCharValueLength, SIGMAMaxCharValueLength, bValue.Length), Integer)
        ClearFunctionStatus()
        Dim oSIGMACharTagValue As New SIGMACharTagValue(lLength)
        Dim nLen As Short

        oSIGMACharTagValue.lTagId = lTagId
        Array.Copy(bValue, 0, oSIGMACharTagValue.bCharValue, 0, lLength)
        nLen = CShort(SIGMACharTagValueLength + lLength)
        If SIGMARequest(oSIGMACharTagValue.ToByteArray, oSIGMACharTagValue.Header, nLen, nLen, SIGMASetCharTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMACharTagValue.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named form. No explicit zero follows the name here, but the name field is a new zero-filled
    ''' array, so any name shorter than 32 bytes is still terminated.
    ''' </summary>
    Public Sub SetCharTagValue(ByVal sTagName As String, ByVal bValue() As Byte)
        Dim lLength As Integer = CType(IIf(bValue.Length > SIGMAMaxCharValueLength, SIGMAMaxCharValueLength, bValue.Length), Integer)
        ClearFunctionStatus()
        Dim oSIGMACharTagValue As New SIGMACharTagValue(lLength)
        Dim nLen As Short

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMACharTagValue.bTagName, 0)
        Array.Copy(bValue, 0, oSIGMACharTagValue.bCharValue, 0, lLength)
        nLen = CShort(SIGMACharTagValueLength + lLength)
        If SIGMARequest(oSIGMACharTagValue.ToByteArray, oSIGMACharTagValue.Header, nLen, nLen, SIGMASetCharNamedTagValueRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMACharTagValue.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Delayed writes, with the parameter order selecting the overload and so the request type.
    ''' (id, delay, final) sends only the final value with request 21. (id, initial, delay) sends
    ''' only the initial value with request 19. The four-argument form sends both with request 20.
    ''' </summary>
    Public Sub SetRawTagValueDelayed(ByVal lTagId As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValueDelayed As New SIGMATagValueDelayed

        oSIGMATagValueDelayed.lTagId = lTagId
        oSIGMATagValueDelayed.lRawValue = lFinalValue
        oSIGMATagValueDelayed.nDelayHSec = nDelayHSec
        If SIGMARequest(oSIGMATagValueDelayed.ToByteArray, oSIGMATagValueDelayed.Header, SIGMATagValueDelayedLength, SIGMATagValueDelayedLength, SIGMADelayedSetRawRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValueDelayed.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the name first and passes GetTagId's result on unchanged, -1 included. The delayed
    ''' call's own ClearFunctionStatus then overwrites the lookup status.
    ''' </summary>
    Public Sub SetRawTagValueDelayed(ByVal sTagName As String, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        Me.SetRawTagValueDelayed(Me.GetTagId(sTagName), nDelayHSec, lFinalValue)
    End Sub

    Public Sub SetRawTagValueDelayed(ByVal lTagId As Integer, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short)
        ClearFunctionStatus()
        Dim oSIGMATagValueDelayed As New SIGMATagValueDelayed

        oSIGMATagValueDelayed.lTagId = lTagId
        oSIGMATagValueDelayed.lInitRawValue = lInitialValue
        oSIGMATagValueDelayed.nDelayHSec = nDelayHSec
        If SIGMARequest(oSIGMATagValueDelayed.ToByteArray, oSIGMATagValueDelayed.Header, SIGMATagValueDelayedLength, SIGMATagValueDelayedLength, SIGMASetDelayedRestoreRawRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValueDelayed.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named form of the (id, initial, delay) overload. The looked-up id, or -1, is passed on as
    ''' is.
    ''' </summary>
    Public Sub SetRawTagValueDelayed(ByVal sTagName As String, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short)
        Me.SetRawTagValueDelayed(Me.GetTagId(sTagName), lInitialValue, nDelayHSec)
    End Sub

    Public Sub SetRawTagValueDelayed(ByVal lTagId As Integer, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValueDelayed As New SIGMATagValueDelayed

        oSIGMATagValueDelayed.lTagId = lTagId
        oSIGMATagValueDelayed.lInitRawValue = lInitialValue
        oSIGMATagValueDelayed.lRawValue = lFinalValue
        oSIGMATagValueDelayed.nDelayHSec = nDelayHSec
        If SIGMARequest(oSIGMATagValueDelayed.ToByteArray, oSIGMATagValueDelayed.Header, SIGMATagValueDelayedLength, SIGMATagValueDelayedLength, SIGMASetDelayedSetRawRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValueDelayed.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named form of the four-argument delayed write, with the same lookup behaviour.
    ''' </summary>
    Public Sub SetRawTagValueDelayed(ByVal sTagName As String, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        Me.SetRawTagValueDelayed(Me.GetTagId(sTagName), lInitialValue, nDelayHSec, lFinalValue)
    End Sub

    ''' <summary>
    ''' Retrigger variants use the same message as the delayed writes, with request 62 for the final
    ''' value only or 61 for initial and final.
    ''' </summary>
    Public Sub ResetRawTagValueDelayed(ByVal lTagId As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValueDelayed As New SIGMATagValueDelayed

        oSIGMATagValueDelayed.lTagId = lTagId
        oSIGMATagValueDelayed.lRawValue = lFinalValue
        oSIGMATagValueDelayed.nDelayHSec = nDelayHSec
        If SIGMARequest(oSIGMATagValueDelayed.ToByteArray, oSIGMATagValueDelayed.Header, SIGMATagValueDelayedLength, SIGMATagValueDelayedLength, SIGMADelayedSetRawRetriggerRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValueDelayed.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named retrigger; the looked-up id, or -1, is passed on.
    ''' </summary>
    Public Sub ResetRawTagValueDelayed(ByVal sTagName As String, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        Me.ResetRawTagValueDelayed(Me.GetTagId(sTagName), nDelayHSec, lFinalValue)
    End Sub


    Public Sub ResetRawTagValueDelayed(ByVal lTagId As Integer, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        ClearFunctionStatus()
        Dim oSIGMATagValueDelayed As New SIGMATagValueDelayed

        oSIGMATagValueDelayed.lTagId = lTagId
        oSIGMATagValueDelayed.lInitRawValue = lInitialValue
        oSIGMATagValueDelayed.lRawValue = lFinalValue
        oSIGMATagValueDelayed.nDelayHSec = nDelayHSec
        If SIGMARequest(oSIGMATagValueDelayed.ToByteArray, oSIGMATagValueDelayed.Header, SIGMATagValueDelayedLength, SIGMATagValueDelayedLength, SIGMASetDelayedSetRawRetriggerRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagValueDelayed.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Named four-argument retrigger, with the same lookup behaviour.
    ''' </summary>
    Public Sub ResetRawTagValueDelayed(ByVal sTagName As String, ByVal lInitialValue As Integer, ByVal nDelayHSec As Short, ByVal lFinalValue As Integer)
        Me.ResetRawTagValueDelayed(Me.GetTagId(sTagName), lInitialValue, nDelayHSec, lFinalValue)
    End Sub

    ''' <summary>
    ''' Resolves many tag names to ids in batches of up to 500. Each name takes a 40-byte entry
    ''' after a 46-byte base, so a full batch is 20,046 bytes, and 1,200 names go out as 500, 500
    ''' and 200 (8,046 bytes). Ids and per-tag statuses are stored by position, and nFunctionStatus
    ''' keeps the first non-success batch status. Returns the number of names processed, stopping at
    ''' the first failed request. Names over 31 characters are shortened in the caller's array
    ''' itself.
    ''' </summary>
    Public Function InitializeTemplate(ByVal sTagName() As String, ByVal lTagId() As Integer) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim j As Short
        Dim nCount As Short
        Dim bTagName(SIGMATagNameLength - 1) As Byte

        Dim oSIGMAInitializeTemplate As New SIGMAInitializeTemplate

        ' Only as many entries as the shorter of the two arrays are processed.
        nCount = CShort(IIf(lTagId.Length > sTagName.Length, sTagName.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                ' Setting Quantity at the start of each batch reallocates the name table, so
                ' nothing from the previous batch is carried over. The last batch is sized to the
                ' remainder.
                oSIGMAInitializeTemplate.Quantity = CInt(IIf(nCount - nIndex > SIGMAMaxInitializeTemplateTags, SIGMAMaxInitializeTemplateTags, nCount - nIndex))
            End If
            nQuantity += 1
            If sTagName(i) Is Nothing Then
                ' A Nothing name is sent as an empty name.
                oSIGMAInitializeTemplate.bTagName(nQuantity - 1, 0) = 0
            Else
                If sTagName(i).Length >= SIGMATagNameLength Then sTagName(i) = Microsoft.VisualBasic.Left(sTagName(i), SIGMATagNameLength - 1)
                Encoding.ASCII.GetBytes(sTagName(i), 0, sTagName(i).Length, bTagName, 0)
                For j = 0 To sTagName(i).Length - 1
                    oSIGMAInitializeTemplate.bTagName(nQuantity - 1, j) = bTagName(j)
                Next
                ' j has run one past the last character, so this zero terminates the name.
                oSIGMAInitializeTemplate.bTagName(nQuantity - 1, j) = 0
            End If

            If nQuantity = SIGMAMaxInitializeTemplateTags Or i = nCount - 1 Then
                nLen = CShort(SIGMAInitializeTemplateRqstLength + nQuantity * (SIGMATagNameLength + 8))
                ' The 20-second timeout allows for large batches. The reply is the same length as
                ' the request.
                If SIGMARequest(oSIGMAInitializeTemplate.ToByteArray, oSIGMAInitializeTemplate.Header, nLen, nLen, SIGMAInitializeTemplateRequest, 20000) > 0 Then
                    ' Only the first failing batch status is kept.
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAInitializeTemplate.Status(bMsgBuffer)
                    End If
                    For j = 0 To nQuantity - 1
                        lTagId(nIndex + j) = oSIGMAInitializeTemplate.TagId(bMsgBuffer, j)
                        nCompoundState(nIndex + j) = oSIGMAInitializeTemplate.TagStatus(bMsgBuffer, j)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + j) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Reads 2-byte values for a list of tag ids. Each request entry is a 2-byte type plus a 4-byte
    ''' id, so up to 5,451 tags fit after the 58-byte base. The reply holds one 2-byte status per
    ''' tag followed by all the values. Example: 10 tags send 118 bytes and expect 58 + 20 + 20 =
    ''' 98. Returns the count of tags handled before any failed request.
    ''' </summary>
    Public Function ReadTemplate(ByVal lTagId() As Integer, ByVal nTagValue() As Short) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim nRecvLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAReadTemplate As New SIGMAReadTemplate

        nMaxQty = (SIGMAMaxMsgLength - SIGMAReadTemplateRqstLength) \ 6
        nCount = CShort(IIf(lTagId.Length > nTagValue.Length, nTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAReadTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAReadTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAReadTemplate.nDataType(nQuantity - 1) = TemplateDataType.SingleInteger

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 6)
                nRecvLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 2 + nQuantity * 2)
                If SIGMARequest(oSIGMAReadTemplate.ToByteArray, oSIGMAReadTemplate.Header, nLen, nRecvLen, SIGMAReadTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAReadTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        nTagValue(nIndex + k) = oSIGMAReadTemplate.SingleIntegerTagValue(bMsgBuffer, k)
                        nCompoundState(nIndex + k) = oSIGMAReadTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' 4-byte integer variant with the same limit of 5,451 tags per request. 10 tags expect 58 + 20
    ''' + 40 = 118 bytes.
    ''' </summary>
    Public Function ReadTemplate(ByVal lTagId() As Integer, ByVal lTagValue() As Integer) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim nRecvLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAReadTemplate As New SIGMAReadTemplate

        nMaxQty = (SIGMAMaxMsgLength - SIGMAReadTemplateRqstLength) \ 6
        nCount = CShort(IIf(lTagId.Length > lTagValue.Length, lTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAReadTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAReadTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAReadTemplate.nDataType(nQuantity - 1) = TemplateDataType.DoubleInteger

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 6)
                nRecvLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 2 + nQuantity * 4)
                If SIGMARequest(oSIGMAReadTemplate.ToByteArray, oSIGMAReadTemplate.Header, nLen, nRecvLen, SIGMAReadTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAReadTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        lTagValue(nIndex + k) = oSIGMAReadTemplate.DoubleIntegerTagValue(bMsgBuffer, k)
                        nCompoundState(nIndex + k) = oSIGMAReadTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Single-precision variant, sized like the 4-byte integer read.
    ''' </summary>
    Public Function ReadTemplate(ByVal lTagId() As Integer, ByVal fsTagValue() As Single) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim nRecvLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAReadTemplate As New SIGMAReadTemplate

        nMaxQty = (SIGMAMaxMsgLength - SIGMAReadTemplateRqstLength) \ 6
        nCount = CShort(IIf(lTagId.Length > fsTagValue.Length, fsTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAReadTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAReadTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAReadTemplate.nDataType(nQuantity - 1) = TemplateDataType.SingleFloat

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 6)
                nRecvLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 2 + nQuantity * 4)
                If SIGMARequest(oSIGMAReadTemplate.ToByteArray, oSIGMAReadTemplate.Header, nLen, nRecvLen, SIGMAReadTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAReadTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        fsTagValue(nIndex + k) = oSIGMAReadTemplate.SingleFloatTagValue(bMsgBuffer, k)
                        nCompoundState(nIndex + k) = oSIGMAReadTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Double variant. The limit counts 10 bytes per tag, giving (32,767 − 58) \ 10 = 3,270, so a
    ''' full reply of 58 + 3,270 × 10 = 32,758 bytes still fits the buffer.
    ''' </summary>
    Public Function ReadTemplate(ByVal lTagId() As Integer, ByVal fdTagValue() As Double) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim nRecvLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAReadTemplate As New SIGMAReadTemplate

        nMaxQty = (SIGMAMaxMsgLength - SIGMAReadTemplateRqstLength) \ (2 + 8)
        nCount = CShort(IIf(lTagId.Length > fdTagValue.Length, fdTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAReadTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAReadTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAReadTemplate.nDataType(nQuantity - 1) = TemplateDataType.DoubleFloat

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 6)
                nRecvLen = CShort(SIGMAReadTemplateRqstLength + nQuantity * 2 + nQuantity * 8)
                If SIGMARequest(oSIGMAReadTemplate.ToByteArray, oSIGMAReadTemplate.Header, nLen, nRecvLen, SIGMAReadTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAReadTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        fdTagValue(nIndex + k) = oSIGMAReadTemplate.DoubleFloatTagValue(bMsgBuffer, k)
                        nCompoundState(nIndex + k) = oSIGMAReadTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Writes 2-byte values to a list of tag ids. Each entry carries type, id and value in 8 bytes,
    ''' allowing 4,088 tags per request. The reply carries only per-tag statuses, 58 bytes plus 2
    ''' per tag. Example: 3 tags send 82 bytes and expect 64. Returns the count of tags handled
    ''' before any failed request.
    ''' </summary>
    Public Function WriteTemplate(ByVal lTagId() As Integer, ByVal nTagValue() As Short) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAWriteTemplate As New SIGMAWriteTemplate(TemplateDataType.SingleInteger)

        nMaxQty = (SIGMAMaxMsgLength - SIGMAWriteTemplateRqstLength) \ (6 + 2)
        nCount = CShort(IIf(lTagId.Length > nTagValue.Length, nTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAWriteTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAWriteTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAWriteTemplate.nTagValue(nQuantity - 1) = nTagValue(i)
            oSIGMAWriteTemplate.nDataType(nQuantity - 1) = TemplateDataType.SingleInteger

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAWriteTemplateRqstLength + nQuantity * 6 + nQuantity * 2)
                If SIGMARequest(oSIGMAWriteTemplate.ToByteArray, oSIGMAWriteTemplate.Header, nLen, SIGMAWriteTemplateRqstLength + nQuantity * 2, SIGMAWriteTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAWriteTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        nCompoundState(nIndex + k) = oSIGMAWriteTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' 4-byte integer write: 10 bytes per entry, at most 3,270 tags per request.
    ''' </summary>
    Public Function WriteTemplate(ByVal lTagId() As Integer, ByVal lTagValue() As Integer) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAWriteTemplate As New SIGMAWriteTemplate(TemplateDataType.DoubleInteger)

        nMaxQty = (SIGMAMaxMsgLength - SIGMAWriteTemplateRqstLength) \ (6 + 4)
        nCount = CShort(IIf(lTagId.Length > lTagValue.Length, lTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAWriteTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAWriteTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAWriteTemplate.lTagValue(nQuantity - 1) = lTagValue(i)
            oSIGMAWriteTemplate.nDataType(nQuantity - 1) = TemplateDataType.DoubleInteger

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAWriteTemplateRqstLength + nQuantity * 6 + nQuantity * 4)
                If SIGMARequest(oSIGMAWriteTemplate.ToByteArray, oSIGMAWriteTemplate.Header, nLen, SIGMAWriteTemplateRqstLength + nQuantity * 2, SIGMAWriteTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAWriteTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        nCompoundState(nIndex + k) = oSIGMAWriteTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Single-precision write: 10 bytes per entry, at most 3,270 tags per request.
    ''' </summary>
    Public Function WriteTemplate(ByVal lTagId() As Integer, ByVal fsTagValue() As Single) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAWriteTemplate As New SIGMAWriteTemplate(TemplateDataType.SingleFloat)

        nMaxQty = (SIGMAMaxMsgLength - SIGMAWriteTemplateRqstLength) \ (6 + 4)
        nCount = CShort(IIf(lTagId.Length > fsTagValue.Length, fsTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAWriteTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAWriteTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAWriteTemplate.fsTagValue(nQuantity - 1) = fsTagValue(i)
            oSIGMAWriteTemplate.nDataType(nQuantity - 1) = TemplateDataType.SingleFloat

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAWriteTemplateRqstLength + nQuantity * 6 + nQuantity * 4)
                If SIGMARequest(oSIGMAWriteTemplate.ToByteArray, oSIGMAWriteTemplate.Header, nLen, SIGMAWriteTemplateRqstLength + nQuantity * 2, SIGMAWriteTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAWriteTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        nCompoundState(nIndex + k) = oSIGMAWriteTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Double write: 14 bytes per entry, at most (32,767 − 58) \ 14 = 2,336 tags. Three tags send
    ''' 100 bytes and expect 64.
    ''' </summary>
    Public Function WriteTemplate(ByVal lTagId() As Integer, ByVal fdTagValue() As Double) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nQuantity As Short
        Dim nLen As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQty As Short

        Dim oSIGMAWriteTemplate As New SIGMAWriteTemplate(TemplateDataType.DoubleFloat)

        nMaxQty = (SIGMAMaxMsgLength - SIGMAWriteTemplateRqstLength) \ (6 + 8)
        nCount = CShort(IIf(lTagId.Length > fdTagValue.Length, fdTagValue.Length, lTagId.Length))
        ClearFunctionStatus(nCount)

        For i = 0 To nCount - 1
            If nQuantity = 0 Then
                oSIGMAWriteTemplate.Quantity = CInt(IIf(nCount - nIndex > nMaxQty, nMaxQty, nCount - nIndex))
            End If
            nQuantity += 1
            oSIGMAWriteTemplate.lTagId(nQuantity - 1) = lTagId(i)
            oSIGMAWriteTemplate.fdTagValue(nQuantity - 1) = fdTagValue(i)
            oSIGMAWriteTemplate.nDataType(nQuantity - 1) = TemplateDataType.DoubleFloat

            If nQuantity = nMaxQty Or i = nCount - 1 Then
                nLen = CShort(SIGMAWriteTemplateRqstLength + nQuantity * 6 + nQuantity * 8)
                If SIGMARequest(oSIGMAWriteTemplate.ToByteArray, oSIGMAWriteTemplate.Header, nLen, SIGMAWriteTemplateRqstLength + nQuantity * 2, SIGMAWriteTemplateRequest, 5000) > 0 Then
                    If nFunctionStatus = SIGMASuccess Then
                        nFunctionStatus = oSIGMAWriteTemplate.Status(bMsgBuffer)
                    End If
                    For k = 0 To nQuantity - 1
                        nCompoundState(nIndex + k) = oSIGMAWriteTemplate.TagStatus(bMsgBuffer, k)
                        If nCompoundStatus = SIGMASuccess And nCompoundState(nIndex + k) <> SIGMASuccess Then nCompoundStatus = -1
                    Next
                    nIndex += nQuantity
                Else
                    Return nIndex
                End If
                nQuantity = 0
            End If
        Next

        Return nIndex
    End Function

    ''' <summary>
    ''' Fetches a tag's description from the server by id, sending 162 bytes and expecting 124.
    ''' Fields are copied even when nFunctionStatus reports failure, and a failed request returns an
    ''' empty Tag. This call does not fill sDescription, sUnits or bLoaded.
    ''' </summary>
    Public Function GetTag(ByVal lTagId As Integer) As Tag
        Dim oTag As New Tag
        ClearFunctionStatus()
        Dim oSIGMATagInfo As New SIGMATagInfo

        oSIGMATagInfo.lTagId = lTagId
        If SIGMARequest(oSIGMATagInfo.ToByteArray, oSIGMATagInfo.Header, SIGMATagInfoRqstLength, SIGMATagInfoRecvLength, SIGMATagInfoRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagInfo.Status(bMsgBuffer)
            oTag.lTagId = lTagId
            oTag.sTagName = oSIGMATagInfo.TagName(bMsgBuffer)
            oTag.oDataType = oSIGMATagInfo.DataType(bMsgBuffer)
            oTag.fdOffset = oSIGMATagInfo.Offset(bMsgBuffer)
            oTag.fdScale = oSIGMATagInfo.ScaleFactor(bMsgBuffer)
            oTag.bException = oSIGMATagInfo.Exception(bMsgBuffer)
            oTag.bTrended = oSIGMATagInfo.Trended(bMsgBuffer)
            oTag.lExceptionId = oSIGMATagInfo.ExceptionId(bMsgBuffer)
            oTag.lUserItem1 = oSIGMATagInfo.UserValue1(bMsgBuffer)
            oTag.lUserItem2 = oSIGMATagInfo.UserValue2(bMsgBuffer)
        End If

        Return oTag
    End Function

    ''' <summary>
    ''' By name. sTagName in the result is the caller's name after truncation to 31 characters, not
    ''' a name echoed by the server.
    ''' </summary>
    Public Function GetTag(ByVal sTagName As String) As Tag
        Dim oTag As New Tag
        ClearFunctionStatus()
        Dim oSIGMATagInfo As New SIGMATagInfo

        If sTagName.Length >= SIGMATagNameLength Then sTagName = Microsoft.VisualBasic.Left(sTagName, SIGMATagNameLength - 1)
        Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, oSIGMATagInfo.bTagName, 0)
        oSIGMATagInfo.bTagName(sTagName.Length) = 0

        If SIGMARequest(oSIGMATagInfo.ToByteArray, oSIGMATagInfo.Header, SIGMATagInfoRqstLength, SIGMATagInfoRecvLength, SIGMANamedTagInfoRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMATagInfo.Status(bMsgBuffer)
            oTag.sTagName = sTagName
            oTag.lTagId = oSIGMATagInfo.TagId(bMsgBuffer)
            oTag.oDataType = oSIGMATagInfo.DataType(bMsgBuffer)
            oTag.fdOffset = oSIGMATagInfo.Offset(bMsgBuffer)
            oTag.fdScale = oSIGMATagInfo.ScaleFactor(bMsgBuffer)
            oTag.bException = oSIGMATagInfo.Exception(bMsgBuffer)
            oTag.bTrended = oSIGMATagInfo.Trended(bMsgBuffer)
            oTag.lExceptionId = oSIGMATagInfo.ExceptionId(bMsgBuffer)
            oTag.lUserItem1 = oSIGMATagInfo.UserValue1(bMsgBuffer)
            oTag.lUserItem2 = oSIGMATagInfo.UserValue2(bMsgBuffer)
        End If

        Return oTag
    End Function

    ''' <summary>
    ''' Reads trend samples for several tags into one flat array, where tag t's samples start at
    ''' index t × n. n is the per-tag count, limited to fsData.Length \ tag count. Tags go out up to
    ''' four per request, and long series are split into chunks of at most 8,161 samples. Samples
    ''' not returned, and whole chunks whose request fails, are set to negative infinity. The return
    ''' value is the sample count reached for the last tag group.
    ''' </summary>
    Public Function GetTrendData(ByVal lTagId() As Integer, ByVal dStartTime As Date, ByVal nReductionFactor As Short, ByVal nSamplesRequested As Short, ByVal fsData() As Single) As Short
        Dim i As Integer
        Dim j As Short
        Dim m, n, p As Integer
        Dim nReturned As Short = 0
        Dim nLoop As Short
        Dim nTagQty As Short
        Dim nLen As Short
        Dim nMaxSamples As Short = (SIGMAMaxMsgLength - (SIGMATrendDataRqstLength + 4)) \ 4
        Dim nCount As Short
        Dim oTimeSpan As TimeSpan
        Dim lTimeDiff As Long
        Dim nMaxBlocks As Short

        ' Example: 3 tags, 500 requested, fsData with 1,200 slots. Since 1,500 exceeds 1,200, n =
        ' 400 per tag.
        n = CInt(If(lTagId.Length * nSamplesRequested > fsData.Length, fsData.Length \ lTagId.Length, nSamplesRequested))
        ' nCount, the per-tag count capped at 8,161, only sizes nMaxBlocks; the chunk loop below
        ' works from n.
        nCount = CType(IIf(n > nMaxSamples, nMaxSamples, n), Short)
        ' Tags per request is how many full-size sample blocks fit in one message, at most four
        ' because the message has four tag slots. Example: 5,000 samples need 20,000 bytes per
        ' tag, and 32,647 \ 20,000 = 1.
        nMaxBlocks = (SIGMAMaxMsgLength - (SIGMATrendDataRqstLength + 4)) \ (nCount * 4)
        nMaxBlocks = CType(IIf(nMaxBlocks > 4, 4, nMaxBlocks), Short)

        ClearFunctionStatus()
        Dim oSIGMATrendData As New SIGMATrendData
        oSIGMATrendData.nMessageId = 0
        oSIGMATrendData.nStartSub = 0
        ' Seconds between returned samples: the raw interval divided by 1000, times the reduction
        ' factor.
        oSIGMATrendData.fdResolution = fdTrendSampleRate / 1000 * nReductionFactor
        For i = 0 To lTagId.Length - 1
            nTagQty += 1
            oSIGMATrendData.lTagId(nTagQty - 1) = lTagId(i)
            If nTagQty = nMaxBlocks Or i = lTagId.Length - 1 Then
                m = 0
                oSIGMATrendData.nTagQty = nTagQty
                ' Unused tag slots are set to -1.
                For j = nTagQty To 3
                    oSIGMATrendData.lTagId(j) = -1
                Next

                ' The start is sent as hundredths of a second after the trend base time; 90.5
                ' seconds after the base is 9,050.
                oTimeSpan = dStartTime.Subtract(dTrendBaseTime)
                lTimeDiff = CType(Math.Round(oTimeSpan.TotalMilliseconds / 10), Long)
                ' Chunks for one tag group. Example: n = 20,000 with one tag per request gives
                ' chunks of 8,161, 8,161 and 3,678.
                Do Until m >= n
                    oSIGMATrendData.nSize = CType(IIf(n - m > nMaxSamples, nMaxSamples, n - m), Short)
                    oSIGMATrendData.nSamples = oSIGMATrendData.nSize
                    ' Expected reply size: 120 bytes plus 4 bytes per sample per tag. The request
                    ' itself is the fixed 116 bytes.
                    nLen = CShort((oSIGMATrendData.nSize * 4 * nTagQty) + (SIGMATrendDataRqstLength + 4))
                    Try
                        ' A start before the base is negative and cannot become UInt32, and
                        ' neither can one beyond its range. The call then stops with
                        ' nFunctionStatus 22528 and returns the count so far.
                        oSIGMATrendData.ulTrendTime = CType(lTimeDiff, UInt32)
                    Catch
                        nFunctionStatus = 22528
                        Return nReturned
                    End Try
                    If SIGMARequest(oSIGMATrendData.ToByteArray, oSIGMATrendData.Header, SIGMATrendDataRqstLength, nLen, SIGMATrendDataRequest, 10000) > 0 Then
                        If nFunctionStatus = SIGMASuccess Then
                            nFunctionStatus = oSIGMATrendData.Status(bMsgBuffer)
                        End If
                        ' The reply reports how many samples per tag it actually carries, which
                        ' may be fewer than asked.
                        nSamplesRequested = oSIGMATrendData.Samples(bMsgBuffer)
                        p = 0
                        ' Each tag's data takes nSize × 4 bytes of the reply, starting at byte
                        ' 116. p also steps past the unfilled tail so the next tag starts at the
                        ' right place. Example: 100 asked, 80 returned: tag one reads bytes
                        ' 116–435, its slots 80–99 get negative infinity, and tag two starts at
                        ' byte 516.
                        For nLoop = CShort(i - nTagQty + 1) To i
                            For j = m To (m + nSamplesRequested) - 1
                                fsData(nLoop * n + j) = BitConverter.ToSingle(bMsgBuffer, (SIGMATrendDataRqstLength + p))
                                p += 4
                            Next
                            For j = m + nSamplesRequested To (m + oSIGMATrendData.nSamples) - 1
                                fsData(nLoop * n + j) = Single.NegativeInfinity
                                p += 4
                            Next
                        Next
                    Else
                        ' A failed request marks the whole chunk of every tag in the group as
                        ' missing.
                        For nLoop = CShort(i - nTagQty + 1) To i
                            For j = m To (m + oSIGMATrendData.nSamples) - 1
                                fsData(nLoop * n + j) = Single.NegativeInfinity
                            Next
                        Next
                    End If
                    ' The start time advances by the samples just requested: count × interval in
                    ' hundredths × reduction factor. Example: 100 samples at 1,000 ms with factor
                    ' 2 add 20,000.
                    m += oSIGMATrendData.nSamples
                    lTimeDiff = CLng(Math.Round(lTimeDiff + (oSIGMATrendData.nSamples * (fdTrendSampleRate / 10) * nReductionFactor)))
                Loop
                ' Reset so that the next group fills its tag slots from zero.
                nTagQty = 0
            End If
        Next
        nReturned = CShort(m)

        Return nReturned
    End Function

    ''' <summary>
    ''' Reads a page of the current exception list into oException, in the order bReverseList
    ''' chooses. Up to 8,167 exception ids can narrow the list, and each reply record is 170 bytes,
    ''' so without a filter one request holds 192 records. Requests repeat with an advancing start
    ''' subscript until oException is full, a reply is short, or a request fails. Returns the number
    ''' of records stored, and dCollectionTime gets the list's last-change time.
    ''' </summary>
    Public Function GetExceptionList(ByVal dStartTime As Date, ByVal dStopTime As Date, ByVal lTypeFilter As Integer, ByVal lExceptionIdFilter() As Integer, ByVal nExceptionSubscript As Short, ByVal bReverseList As Boolean, ByRef dCollectionTime As Date, ByVal oException() As Exceptions) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nRecvLen As Short
        Dim nLen As Short
        Dim j As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQuantity As Short
        Dim nMsgQty As Short
        Dim lTimeHSec As Double

        Dim oSIGMAExceptionList As SIGMAExceptionList
        If lExceptionIdFilter Is Nothing Then
            i = 0
        Else
            nMaxQuantity = (SIGMAMaxMsgLength - SIGMAExceptionListRqstLength) \ 4
            i = CShort(IIf(lExceptionIdFilter.Length > nMaxQuantity, nMaxQuantity, lExceptionIdFilter.Length))
        End If

        ' Records per request shrink as the filter grows; 100 ids give (32,669 − 400) \ 170 = 189.
        nMsgQty = CShort((SIGMAMaxMsgLength - SIGMAExceptionListRqstLength - i * 4) \ (SIGMAHeaderLength + 136))
        nCount = CShort(oException.Length)
        ClearFunctionStatus()
        oSIGMAExceptionList = New SIGMAExceptionList(i)
        oSIGMAExceptionList.nMessageId = 4
        ' CShort(True) is -1 in Visual Basic, so the flag is sent as -1 or 0.
        oSIGMAExceptionList.nReverseFlag = CShort(bReverseList)
        ' Start and stop go out as OLE Automation dates, a day count held in a double.
        oSIGMAExceptionList.fdStartTime = dStartTime.ToOADate
        oSIGMAExceptionList.fdStopTime = dStopTime.ToOADate
        oSIGMAExceptionList.lTypeFilter = lTypeFilter

        ' Forward paging starts one past the given subscript, while reverse paging starts at it.
        If bReverseList Then
            oSIGMAExceptionList.nStartSub = nExceptionSubscript
        Else
            oSIGMAExceptionList.nStartSub = CShort(nExceptionSubscript + 1)
        End If

        For j = 0 To i - 1
            oSIGMAExceptionList.lExceptionId(j) = lExceptionIdFilter(j)
        Next

        nLen = CShort(SIGMAExceptionListRqstLength + (i * 4))
        Do Until nIndex >= nCount
            oSIGMAExceptionList.nExceptionQty = CType(IIf(nCount - nIndex > nMsgQty, nMsgQty, nCount - nIndex), Short)
            nRecvLen = CShort(SIGMAExceptionListRqstLength + (i * 4) + (oSIGMAExceptionList.nExceptionQty * (SIGMAHeaderLength + 136)))

            If SIGMARequest(oSIGMAExceptionList.ToByteArray, oSIGMAExceptionList.Header, nLen, nRecvLen, SIGMAExceptionListRequest, 5000) > 0 Then
                ' The change time is in hundredths after the base time; base 1,000,000 s plus 500
                ' gives 1970-01-12 13:46:45.
                lTimeHSec = CDbl(lTrendBaseTime) * 100 + oSIGMAExceptionList.LastChanged(bMsgBuffer)
                dCollectionTime = d1970.AddMilliseconds(lTimeHSec * 10)
                k = oSIGMAExceptionList.ExceptionQty(bMsgBuffer)
                For j = 0 To k - 1
                    oException(nIndex + j).dExceptionTime = oSIGMAExceptionList.ExceptionTime(bMsgBuffer, j)
                    oException(nIndex + j).dAcknowledgeTime = oSIGMAExceptionList.AcknowledgeTime(bMsgBuffer, j)
                    oException(nIndex + j).dClearTime = oSIGMAExceptionList.ClearTime(bMsgBuffer, j)
                    oException(nIndex + j).oExceptionType = oSIGMAExceptionList.ExceptionType(bMsgBuffer, j)
                    oException(nIndex + j).lClassMask = oSIGMAExceptionList.ClassMask(bMsgBuffer, j)
                    oException(nIndex + j).lTagId = oSIGMAExceptionList.TagId(bMsgBuffer, j)
                    oException(nIndex + j).lExceptionId = oSIGMAExceptionList.ExceptionId(bMsgBuffer, j)
                    oException(nIndex + j).sTagName = oSIGMAExceptionList.TagName(bMsgBuffer, j)
                    oException(nIndex + j).sExceptionType = oSIGMAExceptionList.TypeName(bMsgBuffer, j)
                    oException(nIndex + j).sExceptionMessage = oSIGMAExceptionList.Message(bMsgBuffer, j)
                Next
            Else
                Return nIndex
            End If
            nIndex += k
            ' A reply with fewer records than asked means the list is exhausted.
            If k < oSIGMAExceptionList.nExceptionQty Then Return nIndex
            ' The next page begins after the records just read.
            oSIGMAExceptionList.nStartSub += k
        Loop

        Return nIndex
    End Function

    ''' <summary>
    ''' Reports whether the exception list changed since dChangedSinceTime, together with its
    ''' counts. The time goes out as hundredths after the base time, or 0 when it is before the
    ''' base; 10.25 s after the base sends 1,025. A failed request returns False and leaves the
    ''' counts unchanged.
    ''' </summary>
    Public Function GetExceptionListStats(ByVal dChangedSinceTime As Date, ByRef nTotal As Short, ByRef nActive As Short, ByRef nInactive As Short, ByRef nUnacknowledged As Short) As Boolean
        ClearFunctionStatus()
        Dim oSIGMAExceptionListStats As New SIGMAExceptionListStats
        oSIGMAExceptionListStats.nMessageId = 5
        If dChangedSinceTime < dTrendBaseTime Then
            oSIGMAExceptionListStats.lLastChanged = 0
        Else
            Dim oTimeSpan As TimeSpan = dChangedSinceTime.Subtract(d1970.AddSeconds(lTrendBaseTime))
            oSIGMAExceptionListStats.lLastChanged = CInt(Math.Round(oTimeSpan.TotalMilliseconds / 10))
        End If
        If SIGMARequest(oSIGMAExceptionListStats.ToByteArray, oSIGMAExceptionListStats.Header, SIGMAExceptionListStatsLength, SIGMAExceptionListStatsLength, SIGMAExceptionListStatsRequest, 5000) > 0 Then
            nTotal = oSIGMAExceptionListStats.TotalCount(bMsgBuffer)
            nActive = oSIGMAExceptionListStats.ActiveCount(bMsgBuffer)
            nInactive = oSIGMAExceptionListStats.InactiveCount(bMsgBuffer)
            nUnacknowledged = oSIGMAExceptionListStats.UnacknowledgedCount(bMsgBuffer)
            Return oSIGMAExceptionListStats.Changed(bMsgBuffer)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends an acknowledge-all request. The reply is not examined, so nFunctionStatus stays
    ''' success whatever the server answers.
    ''' </summary>
    Public Sub AcknowledgeExceptions()
        ClearFunctionStatus()
        Dim oSIGMAAcknowledgeExceptions As New SIGMAAcknowledgeExceptions
        oSIGMAAcknowledgeExceptions.nMessageId = 2
        If SIGMARequest(oSIGMAAcknowledgeExceptions.ToByteArray, oSIGMAAcknowledgeExceptions.Header, SIGMAAcknowledgeExceptionsLength, SIGMAAcknowledgeExceptionsLength, SIGMAAcknowledgeExceptionsRequest, 5000) > 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Same change test without the counts. lLastChanged is a Long, but SIGMAExceptionListChanged
    ''' writes only its first 4 bytes.
    ''' </summary>
    Public Function GetExceptionListChanged(ByVal dChangedSinceTime As Date) As Boolean
        ClearFunctionStatus()
        Dim oSIGMAExceptionListChanged As New SIGMAExceptionListChanged
        oSIGMAExceptionListChanged.nMessageId = 3
        If dChangedSinceTime < dTrendBaseTime Then
            oSIGMAExceptionListChanged.lLastChanged = 0
        Else
            Dim oTimeSpan As TimeSpan = dChangedSinceTime.Subtract(d1970.AddSeconds(lTrendBaseTime))
            oSIGMAExceptionListChanged.lLastChanged = CLng(Math.Round(oTimeSpan.TotalMilliseconds / 10))
        End If
        If SIGMARequest(oSIGMAExceptionListChanged.ToByteArray, oSIGMAExceptionListChanged.Header, SIGMAExceptionsChangedLength, SIGMAExceptionsChangedLength, SIGMAExceptionListChangedRequest, 5000) > 0 Then
            Return oSIGMAExceptionListChanged.Changed(bMsgBuffer)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same paging as GetExceptionList, sent as request 38 for the exception history.
    ''' </summary>
    Public Function GetExceptionHistory(ByVal dStartTime As Date, ByVal dStopTime As Date, ByVal lTypeFilter As Integer, ByVal lExceptionIdFilter() As Integer, ByVal nExceptionSubscript As Short, ByVal bReverseList As Boolean, ByRef dCollectionTime As Date, ByVal oException() As Exceptions) As Short
        Dim i As Short = 0
        Dim nIndex As Short = 0
        Dim nRecvLen As Short
        Dim nLen As Short
        Dim j As Short
        Dim k As Short
        Dim nCount As Short
        Dim nMaxQuantity As Short
        Dim nMsgQty As Short
        Dim lTimeHSec As Double

        Dim oSIGMAExceptionList As SIGMAExceptionList
        If lExceptionIdFilter Is Nothing Then
            i = 0
        Else
            nMaxQuantity = (SIGMAMaxMsgLength - SIGMAExceptionListRqstLength) \ 4
            i = CShort(IIf(lExceptionIdFilter.Length > nMaxQuantity, nMaxQuantity, lExceptionIdFilter.Length))
        End If

        nMsgQty = CShort((SIGMAMaxMsgLength - SIGMAExceptionListRqstLength - i * 4) \ (SIGMAHeaderLength + 136))
        nCount = CShort(oException.Length)
        ClearFunctionStatus()
        oSIGMAExceptionList = New SIGMAExceptionList(i)
        oSIGMAExceptionList.nMessageId = 4
        oSIGMAExceptionList.nReverseFlag = CShort(bReverseList)
        oSIGMAExceptionList.fdStartTime = dStartTime.ToOADate
        oSIGMAExceptionList.fdStopTime = dStopTime.ToOADate
        oSIGMAExceptionList.lTypeFilter = lTypeFilter

        If bReverseList Then
            oSIGMAExceptionList.nStartSub = nExceptionSubscript
        Else
            oSIGMAExceptionList.nStartSub = CShort(nExceptionSubscript + 1)
        End If

        For j = 0 To i - 1
            oSIGMAExceptionList.lExceptionId(j) = lExceptionIdFilter(j)
        Next

        nLen = CShort(SIGMAExceptionListRqstLength + (i * 4))
        Do Until nIndex >= nCount
            oSIGMAExceptionList.nExceptionQty = CType(IIf(nCount - nIndex > nMsgQty, nMsgQty, nCount - nIndex), Short)
            nRecvLen = CShort(SIGMAExceptionListRqstLength + (i * 4) + (oSIGMAExceptionList.nExceptionQty * (SIGMAHeaderLength + 136)))

            If SIGMARequest(oSIGMAExceptionList.ToByteArray, oSIGMAExceptionList.Header, nLen, nRecvLen, SIGMAExceptionHistoryRequest, 5000) > 0 Then
                lTimeHSec = CDbl(lTrendBaseTime) * 100 + oSIGMAExceptionList.LastChanged(bMsgBuffer)
                dCollectionTime = d1970.AddMilliseconds(lTimeHSec * 10)
                k = oSIGMAExceptionList.ExceptionQty(bMsgBuffer)
                For j = 0 To k - 1
                    oException(nIndex + j).dExceptionTime = oSIGMAExceptionList.ExceptionTime(bMsgBuffer, j)
                    oException(nIndex + j).dAcknowledgeTime = oSIGMAExceptionList.AcknowledgeTime(bMsgBuffer, j)
                    oException(nIndex + j).dClearTime = oSIGMAExceptionList.ClearTime(bMsgBuffer, j)
                    oException(nIndex + j).oExceptionType = oSIGMAExceptionList.ExceptionType(bMsgBuffer, j)
                    oException(nIndex + j).lClassMask = oSIGMAExceptionList.ClassMask(bMsgBuffer, j)
                    oException(nIndex + j).lTagId = oSIGMAExceptionList.TagId(bMsgBuffer, j)
                    oException(nIndex + j).lExceptionId = oSIGMAExceptionList.ExceptionId(bMsgBuffer, j)
                    oException(nIndex + j).sTagName = oSIGMAExceptionList.TagName(bMsgBuffer, j)
                    oException(nIndex + j).sExceptionType = oSIGMAExceptionList.TypeName(bMsgBuffer, j)
                    oException(nIndex + j).sExceptionMessage = oSIGMAExceptionList.Message(bMsgBuffer, j)
                Next
            Else
                Return nIndex
            End If
            nIndex += k
            If k < oSIGMAExceptionList.nExceptionQty Then Return nIndex
            oSIGMAExceptionList.nStartSub += k
        Loop

        Return nIndex
    End Function

    ''' <summary>
    ''' History counterpart of the stats call; it returns only the total.
    ''' </summary>
    Public Function GetExceptionHistoryStats(ByVal dChangedSinceTime As Date, ByRef nTotal As Short) As Boolean
        ClearFunctionStatus()
        Dim oSIGMAExceptionListStats As New SIGMAExceptionListStats
        oSIGMAExceptionListStats.nMessageId = 5
        If dChangedSinceTime < dTrendBaseTime Then
            oSIGMAExceptionListStats.lLastChanged = 0
        Else
            Dim oTimeSpan As TimeSpan = dChangedSinceTime.Subtract(d1970.AddSeconds(lTrendBaseTime))
            oSIGMAExceptionListStats.lLastChanged = CInt(Math.Round(oTimeSpan.TotalMilliseconds / 10))
        End If
        If SIGMARequest(oSIGMAExceptionListStats.ToByteArray, oSIGMAExceptionListStats.Header, SIGMAExceptionListStatsLength, SIGMAExceptionListStatsLength, SIGMAExceptionHistoryStatsRequest, 5000) > 0 Then
            nTotal = oSIGMAExceptionListStats.TotalCount(bMsgBuffer)
            Return oSIGMAExceptionListStats.Changed(bMsgBuffer)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' History counterpart of the change test. The flag comes back as an Integer: True becomes -1,
    ''' and a failed request gives 0.
    ''' </summary>
    Public Function GetExceptionHistoryChanged(ByVal dChangedSinceTime As Date) As Integer
        ClearFunctionStatus()
        Dim oSIGMAExceptionListChanged As New SIGMAExceptionListChanged
        oSIGMAExceptionListChanged.nMessageId = 3
        If dChangedSinceTime < dTrendBaseTime Then
            oSIGMAExceptionListChanged.lLastChanged = 0
        Else
            Dim oTimeSpan As TimeSpan = dChangedSinceTime.Subtract(d1970.AddSeconds(lTrendBaseTime))
            oSIGMAExceptionListChanged.lLastChanged = CLng(Math.Round(oTimeSpan.TotalMilliseconds / 10))
        End If
        If SIGMARequest(oSIGMAExceptionListChanged.ToByteArray, oSIGMAExceptionListChanged.Header, SIGMAExceptionsChangedLength, SIGMAExceptionsChangedLength, SIGMAExceptionHistoryChangedRequest, 5000) > 0 Then
            Return CInt(oSIGMAExceptionListChanged.Changed(bMsgBuffer))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts a handshake between a request tag and a response tag. Returns the id the server
    ''' assigns (reply byte 48), or -1 if the request fails.
    ''' </summary>
    Public Function Handshake(ByVal lRequestTagId As Integer, ByVal lResponseTagId As Integer) As Short
        ClearFunctionStatus()
        Dim oSIGMAHandshake As New SIGMAHandshake

        oSIGMAHandshake.nHandshakeCode = SIGMAHandshakeStartCode
        oSIGMAHandshake.lRequestTagId = lRequestTagId
        oSIGMAHandshake.lResponseTagId = lResponseTagId
        If SIGMARequest(oSIGMAHandshake.ToByteArray, oSIGMAHandshake.Header, SIGMAHandshakeLength, SIGMAHandshakeLength, SIGMAHandshakeRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMAHandshake.Status(bMsgBuffer)
            Return oSIGMAHandshake.HandshakeId(bMsgBuffer)
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Both names are resolved first, and a failed lookup passes -1 as the id.
    ''' </summary>
    Public Function Handshake(ByVal sRequestTagName As String, ByVal sResponseTagName As String) As Short
        Return Handshake(GetTagId(sRequestTagName), GetTagId(sResponseTagName))
    End Function

    ''' <summary>
    ''' Asks for the state of an earlier handshake. The reply status is returned directly (-1 on a
    ''' failed request) rather than stored in nFunctionStatus.
    ''' </summary>
    Public Function HandshakeStatus(ByVal nHandshakeId As Short) As Short
        ClearFunctionStatus()
        Dim oSIGMAHandshake As New SIGMAHandshake

        oSIGMAHandshake.nHandshakeCode = SIGMAHandshakeInquireCode
        oSIGMAHandshake.nHandshakeId = nHandshakeId
        If SIGMARequest(oSIGMAHandshake.ToByteArray, oSIGMAHandshake.Header, SIGMAHandshakeLength, SIGMAHandshakeLength, SIGMAHandshakeStatusRequest, 5000) > 0 Then
            Return oSIGMAHandshake.Status(bMsgBuffer)
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Start message sent with the wait request id and a 10-second receive timeout. Only
    ''' nFunctionStatus reports the outcome.
    ''' </summary>
    Public Sub HandshakeWait(ByVal lRequestTagId As Integer, ByVal lResponseTagId As Integer)
        ClearFunctionStatus()
        Dim oSIGMAHandshake As New SIGMAHandshake

        oSIGMAHandshake.nHandshakeCode = SIGMAHandshakeStartCode
        oSIGMAHandshake.lRequestTagId = lRequestTagId
        oSIGMAHandshake.lResponseTagId = lResponseTagId
        If SIGMARequest(oSIGMAHandshake.ToByteArray, oSIGMAHandshake.Header, SIGMAHandshakeLength, SIGMAHandshakeLength, SIGMAHandshakeWaitRequest, 10000) > 0 Then
            nFunctionStatus = oSIGMAHandshake.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Names are resolved first, and a failed lookup passes -1.
    ''' </summary>
    Public Sub HandshakeWait(ByVal sRequestTagName As String, ByVal sResponseTagName As String)
        HandshakeWait(GetTagId(sRequestTagName), GetTagId(sResponseTagName))
    End Sub

    ''' <summary>
    ''' Subscribes lLogId to raw integer values of up to 500 tags, optionally triggered by
    ''' sTriggerTagName. Each tag takes a 40-byte entry after a 324-byte base, so 10 tags make 724
    ''' bytes. When the server accepts and a delegate is given, it replaces any earlier one for that
    ''' id and starts the polling timer if needed. Returns the number of tags sent, or 0 on a failed
    ''' request. The id is narrowed to Short, and names are truncated in the caller's array.
    ''' </summary>
    Public Function LogSetRaw(ByVal lLogId As Integer, ByVal sTriggerTagName As String, ByVal sTagName() As String, Optional ByVal fEventDelegate As UHMI.ClientEventRawDelegate = Nothing) As Short
        Dim k As Short
        Dim bTagName(SIGMATagNameLength - 1) As Byte
        Dim nLen As Short
        Dim nIndex As Short
        Dim i As Integer

        Dim nCount As Short = CType(IIf(sTagName.Length > SIGMAMaxInitializeTemplateTags, SIGMAMaxInitializeTemplateTags, sTagName.Length), Short)
        ClearFunctionStatus(nCount)

        Dim oSIGMALogSet As New SIGMALogSet(nCount, TemplateDataType.DoubleInteger)
        oSIGMALogSet.nLogRequestId = CType(lLogId, Short)

        ' Nothing as the trigger sends an empty trigger name.
        If sTriggerTagName Is Nothing Then
            oSIGMALogSet.bTriggerTagName(0) = 0
        Else
            If sTriggerTagName.Length >= SIGMATagNameLength Then sTriggerTagName = Microsoft.VisualBasic.Left(sTriggerTagName, SIGMATagNameLength - 1)
            Encoding.ASCII.GetBytes(sTriggerTagName, 0, sTriggerTagName.Length, bTagName, 0)
            For k = 0 To sTriggerTagName.Length - 1
                oSIGMALogSet.bTriggerTagName(k) = bTagName(k)
            Next
            oSIGMALogSet.bTriggerTagName(k) = 0
        End If

        For i = 0 To nCount - 1
            If sTagName(i) Is Nothing Then
                oSIGMALogSet.bTagName(i, 0) = 0
            Else
                If sTagName(i).Length >= SIGMATagNameLength Then sTagName(i) = Microsoft.VisualBasic.Left(sTagName(i), SIGMATagNameLength - 1)
                Encoding.ASCII.GetBytes(sTagName(i), 0, sTagName(i).Length, bTagName, 0)
                For k = 0 To sTagName(i).Length - 1
                    oSIGMALogSet.bTagName(i, k) = bTagName(k)
                Next
                oSIGMALogSet.bTagName(i, k) = 0
            End If
        Next

        nLen = CShort(SIGMALogSetLength + (nCount * (SIGMATagNameLength + 8)))

        If SIGMARequest(oSIGMALogSet.ToByteArray, oSIGMALogSet.Header, nLen, nLen, SIGMALogSetRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogSet.Status(bMsgBuffer)
            For k = 0 To nCount - 1
                nCompoundState(k) = oSIGMALogSet.TagStatus(bMsgBuffer, k)
                If nCompoundStatus = SIGMASuccess And nCompoundState(k) <> SIGMASuccess Then nCompoundStatus = -1
            Next

            If nFunctionStatus = SIGMASuccess And fEventDelegate IsNot Nothing Then
                nIndex = CType(oClientEventRawList.IndexOfKey(lLogId), Short)
                If nIndex >= 0 Then
                    oClientEventRawList.Remove(lLogId)
                End If
                oClientEventRawList.Add(lLogId, fEventDelegate)
                If oClientEventRawTimer Is Nothing Then
                    oClientEventRawTimer = New Threading.Timer(AddressOf CheckClientEventsRaw, Nothing, SIGMAClientEventTimeout, Threading.Timeout.Infinite)
                End If
            End If

            Return nCount
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Same subscription with double values. The delegate goes to the scaled list, which has its
    ''' own timer.
    ''' </summary>
    Public Function LogSetScaled(ByVal lLogId As Integer, ByVal sTriggerTagName As String, ByVal sTagName() As String, Optional ByVal fEventDelegate As UHMI.ClientEventScaledDelegate = Nothing) As Short
        Dim k As Short
        Dim bTagName(SIGMATagNameLength - 1) As Byte
        Dim nLen As Short
        Dim nIndex As Short
        Dim i As Integer

        Dim nCount As Short = CType(IIf(sTagName.Length > SIGMAMaxInitializeTemplateTags, SIGMAMaxInitializeTemplateTags, sTagName.Length), Short)
        ClearFunctionStatus(nCount)

        Dim oSIGMALogSet As New SIGMALogSet(nCount, TemplateDataType.DoubleFloat)
        oSIGMALogSet.nLogRequestId = CType(lLogId, Short)

        If sTriggerTagName Is Nothing Then
            oSIGMALogSet.bTriggerTagName(0) = 0
        Else
            If sTriggerTagName.Length >= SIGMATagNameLength Then sTriggerTagName = Microsoft.VisualBasic.Left(sTriggerTagName, SIGMATagNameLength - 1)
            Encoding.ASCII.GetBytes(sTriggerTagName, 0, sTriggerTagName.Length, bTagName, 0)
            For k = 0 To sTriggerTagName.Length - 1
                oSIGMALogSet.bTriggerTagName(k) = bTagName(k)
            Next
            oSIGMALogSet.bTriggerTagName(k) = 0
        End If

        For i = 0 To nCount - 1
            If sTagName(i) Is Nothing Then
                oSIGMALogSet.bTagName(i, 0) = 0
            Else
                If sTagName(i).Length >= SIGMATagNameLength Then sTagName(i) = Microsoft.VisualBasic.Left(sTagName(i), SIGMATagNameLength - 1)
                Encoding.ASCII.GetBytes(sTagName(i), 0, sTagName(i).Length, bTagName, 0)
                For k = 0 To sTagName(i).Length - 1
                    oSIGMALogSet.bTagName(i, k) = bTagName(k)
                Next
                oSIGMALogSet.bTagName(i, k) = 0
            End If
        Next

        nLen = CShort(SIGMALogSetLength + (nCount * (SIGMATagNameLength + 8)))

        If SIGMARequest(oSIGMALogSet.ToByteArray, oSIGMALogSet.Header, nLen, nLen, SIGMALogSetRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogSet.Status(bMsgBuffer)
            For k = 0 To nCount - 1
                nCompoundState(k) = oSIGMALogSet.TagStatus(bMsgBuffer, k)
                If nCompoundStatus = SIGMASuccess And nCompoundState(k) <> SIGMASuccess Then nCompoundStatus = -1
            Next

            If nFunctionStatus = SIGMASuccess And fEventDelegate IsNot Nothing Then
                nIndex = CType(oClientEventScaledList.IndexOfKey(lLogId), Short)
                If nIndex >= 0 Then
                    oClientEventScaledList.Remove(lLogId)
                End If
                oClientEventScaledList.Add(lLogId, fEventDelegate)
                If oClientEventScaledTimer Is Nothing Then
                    oClientEventScaledTimer = New Threading.Timer(AddressOf CheckClientEventsScaled, Nothing, SIGMAClientEventTimeout, Threading.Timeout.Infinite)
                End If
            End If

            Return nCount
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Removes the callback for lLogId from whichever list holds it, raw list first, and disposes
    ''' that list's timer once the list is empty. It then tells the server to cancel the log,
    ''' whether or not a callback was registered.
    ''' </summary>
    Public Sub LogCancel(ByVal lLogId As Integer)
        ClearFunctionStatus()
        Dim lIndex As Integer = oClientEventRawList.IndexOfKey(lLogId)

        If lIndex >= 0 Then
            SyncLock oClientEventRawList
                oClientEventRawList.Remove(lLogId)
                If oClientEventRawList.Count = 0 Then
                    oClientEventRawTimer.Dispose()
                    oClientEventRawTimer = Nothing
                End If
            End SyncLock
        Else
            lIndex = oClientEventScaledList.IndexOfKey(lLogId)
            If lIndex >= 0 Then
                SyncLock oClientEventScaledList
                    oClientEventScaledList.Remove(lLogId)
                    If oClientEventScaledList.Count = 0 Then
                        oClientEventScaledTimer.Dispose()
                        oClientEventScaledTimer = Nothing
                    End If
                End SyncLock
            End If
        End If

        Dim oSIGMALogCancel As New SIGMALogCancel
        oSIGMALogCancel.nLogRequestId = CType(lLogId, Short)
        If SIGMARequest(oSIGMALogCancel.ToByteArray, oSIGMALogCancel.Header, SIGMALogCancelLength, SIGMALogCancelLength, SIGMALogCancelRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogCancel.Status(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the next queued log entry with up to min(lTagValue.Length, 500) 4-byte values. The
    ''' request is a zero-filled body of 324 bytes plus 40 per value slot. nTagQuantity reports the
    ''' server's count, which can exceed the number of values copied. Each copied value's compound
    ''' state takes the reply status.
    ''' </summary>
    Public Function LogGetRaw(ByRef lLogId As Integer, ByRef dLogTime As Date, ByRef nTagQuantity As Short, ByVal lTagValue() As Integer) As Boolean
        Dim k As Short
        Dim nMaxQuantity As Short = CType(IIf(lTagValue.Length > SIGMAMaxInitializeTemplateTags, SIGMAMaxInitializeTemplateTags, lTagValue.Length), Short)
        Dim nLen As Short
        Dim nCount As Short

        ClearFunctionStatus()

        Dim oSIGMALogGet As New SIGMALogGet(nMaxQuantity)
        nLen = CShort(SIGMALogGetLength + (nMaxQuantity * (SIGMATagNameLength + 8)))
        If SIGMARequest(oSIGMALogGet.ToByteArray, oSIGMALogGet.Header, nLen, nLen, SIGMALogGetRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogGet.Status(bMsgBuffer)
            ' An empty queue is not an error, so the status is reset to success and False is
            ' returned.
            If nFunctionStatus = SIGMANoData Then
                nFunctionStatus = SIGMASuccess
                Return False
            End If
            lLogId = oSIGMALogGet.LogRequestId(bMsgBuffer)
            dLogTime = oSIGMALogGet.LogTime(bMsgBuffer)
            nTagQuantity = CType(oSIGMALogGet.ReturnQuantity(bMsgBuffer), Short)
            ' Example: the server reports 12 values and the array holds 8, so nTagQuantity is 12
            ' and only 8 values are copied.
            nCount = CType(IIf(nTagQuantity > nMaxQuantity, nMaxQuantity, nTagQuantity), Short)
            ' Reallocating here resets nCompoundState for exactly the copied values.
            ClearFunctionStatus(nCount)
            For k = 0 To nCount - 1
                lTagValue(k) = oSIGMALogGet.DoubleIntegerTagValue(bMsgBuffer, k)
                nCompoundState(k) = nFunctionStatus
                If nCompoundStatus = SIGMASuccess And nCompoundState(k) <> SIGMASuccess Then nCompoundStatus = -1
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Double variant, with 8-byte values from byte 324.
    ''' </summary>
    Public Function LogGetScaled(ByRef lLogId As Integer, ByRef dLogTime As Date, ByRef nTagQuantity As Short, ByVal fdTagValue() As Double) As Boolean
        Dim k As Short
        Dim nMaxQuantity As Short = CType(IIf(fdTagValue.Length > SIGMAMaxInitializeTemplateTags, SIGMAMaxInitializeTemplateTags, fdTagValue.Length), Short)
        Dim nLen As Short
        Dim nCount As Short

        ClearFunctionStatus()

        Dim oSIGMALogGet As New SIGMALogGet(nMaxQuantity)
        nLen = CShort(SIGMALogGetLength + (nMaxQuantity * (SIGMATagNameLength + 8)))
        If SIGMARequest(oSIGMALogGet.ToByteArray, oSIGMALogGet.Header, nLen, nLen, SIGMALogGetRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogGet.Status(bMsgBuffer)
            If nFunctionStatus = SIGMANoData Then
                nFunctionStatus = SIGMASuccess
                Return False
            End If
            lLogId = oSIGMALogGet.LogRequestId(bMsgBuffer)
            dLogTime = oSIGMALogGet.LogTime(bMsgBuffer)
            nTagQuantity = CType(oSIGMALogGet.ReturnQuantity(bMsgBuffer), Short)
            nCount = CType(IIf(nTagQuantity > nMaxQuantity, nMaxQuantity, nTagQuantity), Short)
            ClearFunctionStatus(nCount)
            For k = 0 To nCount - 1
                fdTagValue(k) = oSIGMALogGet.DoubleFloatTagValue(bMsgBuffer, k)
                nCompoundState(k) = nFunctionStatus
                If nCompoundStatus = SIGMASuccess And nCompoundState(k) <> SIGMASuccess Then nCompoundStatus = -1
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the id, time and value count of the next log entry, using a bare 324-byte message with
    ''' the peek request id. The callback timers use it to size the array and to choose raw or
    ''' scaled before fetching.
    ''' </summary>
    Public Function LogPeek(ByRef lLogId As Integer, ByRef dLogTime As Date, ByRef nTagQuantity As Short) As Boolean
        ClearFunctionStatus()
        Dim oSIGMALogGet As New SIGMALogGet
        If SIGMARequest(oSIGMALogGet.ToByteArray, oSIGMALogGet.Header, SIGMALogGetLength, SIGMALogGetLength, SIGMALogPeekRequest, 5000) > 0 Then
            nFunctionStatus = oSIGMALogGet.Status(bMsgBuffer)
            If nFunctionStatus = SIGMANoData Then
                nFunctionStatus = SIGMASuccess
                Return False
            End If
            lLogId = oSIGMALogGet.LogRequestId(bMsgBuffer)
            dLogTime = oSIGMALogGet.LogTime(bMsgBuffer)
            nTagQuantity = CType(oSIGMALogGet.ReturnQuantity(bMsgBuffer), Short)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The 34-byte header at the start of every message. ToByteArray writes length (bytes 0–1),
    ''' subtype (2), type (3), serial (4–7) and request id (32–33), leaving the rest zero. The read
    ''' properties decode the same positions from a reply.
    ''' </summary>
    Private Class SIGMAHeader
        Public nMsgLength As Short
        Public bMsgSubType As Byte
        Public bMsgType As Byte
        Public lSerialNumber As Integer
        Public lTcpStatus As Integer
        Public lTime(4) As Integer
        Public nSrvRqstId As Short

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAHeaderLength - 1) As Byte

            Array.Copy(BitConverter.GetBytes(nMsgLength), 0, bMsg, 0, 2)
            ' On a little-endian host the first byte of the 2-byte conversion is the low byte,
            ' which holds the whole value.
            Array.Copy(BitConverter.GetBytes(CShort(bMsgSubType)), 0, bMsg, 2, 1)
            Array.Copy(BitConverter.GetBytes(CShort(bMsgType)), 0, bMsg, 3, 1)
            Array.Copy(BitConverter.GetBytes(lSerialNumber), 0, bMsg, 4, 4)
            Array.Copy(BitConverter.GetBytes(nSrvRqstId), 0, bMsg, 32, 2)
            Return bMsg
        End Function

        Public ReadOnly Property MsgLength(ByVal bByteArray() As Byte) As Short
            Get
                MsgLength = BitConverter.ToInt16(bByteArray, 0)
            End Get
        End Property

        Public ReadOnly Property SerialNumber(ByVal bByteArray() As Byte) As Integer
            Get
                SerialNumber = BitConverter.ToInt32(bByteArray, 4)
            End Get
        End Property

        Public ReadOnly Property TcpStatus(ByVal bByteArray() As Byte) As Integer
            Get
                TcpStatus = BitConverter.ToInt32(bByteArray, 8)
            End Get
        End Property

        Public ReadOnly Property TrendBaseTime(ByVal bByteArray() As Byte) As Integer
            Get
                TrendBaseTime = BitConverter.ToInt32(bByteArray, 20)
            End Get
        End Property

        ''' <summary>
        ''' Unsigned 4-byte count widened to Long, so values above 2^31 stay positive.
        ''' </summary>
        Public ReadOnly Property TrendUpdateTime(ByVal bByteArray() As Byte) As Long
            Get
                TrendUpdateTime = Convert.ToInt64(BitConverter.ToUInt32(bByteArray, 24))
            End Get
        End Property

        ''' <summary>
        ''' Byte 2 is the subtype, and replies carrying the wait subtype are interim.
        ''' </summary>
        Public ReadOnly Property Waiting(ByVal bByteArray() As Byte) As Boolean
            Get
                Waiting = (bByteArray(2) = SIGMAMsgWaitSubtype)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Name at byte 36 of the request; the reply has the id at 68 and the status at 84.
    ''' </summary>
    Private Class SIGMATagId
        Public Header As New SIGMAHeader
        Public bTagName(SIGMATagNameLength - 1) As Byte
        Public lTagId As Integer

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMATagIdLength - 1) As Byte

            Array.Copy(bTagName, 0, bMsg, 36, SIGMATagNameLength)
            Return bMsg
        End Function

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte) As Integer
            Get
                TagId = BitConverter.ToInt32(bByteArray, 68)
            End Get
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 84)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shared by raw and scaled get and set and by both addressing modes. Layout: name at 36–67, id
    ''' at 68–71, raw value at 72–75, scaled double at 76–83, reply status at 84. Fields left unset
    ''' go out as zero.
    ''' </summary>
    Private Class SIGMATagValue
        Public Header As New SIGMAHeader
        Public bTagName(SIGMATagNameLength - 1) As Byte
        Public lTagId As Integer
        Public lRawValue As Integer
        Public fdScaledValue As Double

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMATagValueLength - 1) As Byte

            Array.Copy(bTagName, 0, bMsg, 36, SIGMATagNameLength)
            Array.Copy(BitConverter.GetBytes(lTagId), 0, bMsg, 68, 4)
            Array.Copy(BitConverter.GetBytes(lRawValue), 0, bMsg, 72, 4)
            Array.Copy(BitConverter.GetBytes(fdScaledValue), 0, bMsg, 76, 8)
            Return bMsg
        End Function

        Public ReadOnly Property RawValue(ByVal bByteArray() As Byte) As Integer
            Get
                RawValue = BitConverter.ToInt32(bByteArray, 72)
            End Get
        End Property

        Public ReadOnly Property ScaledValue(ByVal bByteArray() As Byte) As Double
            Get
                ScaledValue = BitConverter.ToDouble(bByteArray, 76)
            End Get
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 84)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Name at 36, id at 68, value length at 72 and value bytes from 82; the reply status is at 80.
    ''' </summary>
    Private Class SIGMACharTagValue
        Public Header As New SIGMAHeader
        Public bTagName(SIGMATagNameLength - 1) As Byte
        Public bCharValue() As Byte
        Public lTagId As Integer
        Public lCharLength As Integer

        Public Sub New()
            lCharLength = 0
        End Sub

        ''' <summary>
        ''' The value buffer is sized to the requested length and is reused to return the reply
        ''' bytes.
        ''' </summary>
        Public Sub New(ByVal lLength As Integer)
            ReDim bCharValue(lLength - 1)
            lCharLength = lLength
        End Sub

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMACharTagValueLength + lCharLength - 1) As Byte

            Array.Copy(bTagName, 0, bMsg, 36, SIGMATagNameLength)
            Array.Copy(BitConverter.GetBytes(lTagId), 0, bMsg, 68, 4)
            Array.Copy(BitConverter.GetBytes(lCharLength), 0, bMsg, 72, 4)
            Array.Copy(bCharValue, 0, bMsg, SIGMACharTagValueLength, lCharLength)
            Return bMsg
        End Function

        Public Property Length() As Integer
            Get
                Return lCharLength
            End Get
            Set(ByVal Value As Integer)
                ReDim bCharValue(Value - 1)
                lCharLength = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 80)
            End Get
        End Property

        ''' <summary>
        ''' Copies the reply's value bytes into this object's own buffer and returns that array.
        ''' </summary>
        Public ReadOnly Property CharValue(ByVal bByteArray() As Byte) As Byte()
            Get
                Array.Copy(bByteArray, SIGMACharTagValueLength, bCharValue, 0, lCharLength)
                Return bCharValue
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Id at 70, initial value at 74, final value at 86 and delay at 100, in a 102-byte message;
    ''' the reply status is at 98.
    ''' </summary>
    Private Class SIGMATagValueDelayed
        Public Header As New SIGMAHeader
        Public lTagId As Integer
        Public lInitRawValue As Integer
        Public lRawValue As Integer
        Public nDelayHSec As Short

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMATagValueDelayedLength - 1) As Byte

            Array.Copy(BitConverter.GetBytes(lTagId), 0, bMsg, 70, 4)
            Array.Copy(BitConverter.GetBytes(lInitRawValue), 0, bMsg, 74, 4)
            Array.Copy(BitConverter.GetBytes(lRawValue), 0, bMsg, 86, 4)
            Array.Copy(BitConverter.GetBytes(nDelayHSec), 0, bMsg, 100, 2)
            Return bMsg
        End Function

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 98)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Count at 38, then 40-byte entries from byte 46, each starting with a 32-byte name. The reply
    ''' fills the rest of each entry: status at entry byte 34 and id at entry byte 36 (80 = 46 + 34,
    ''' 82 = 46 + 36).
    ''' </summary>
    Private Class SIGMAInitializeTemplate
        Public Header As New SIGMAHeader
        Private lTagQty As Integer
        Public bTagName(,) As Byte

        Public Sub New()
            lTagQty = 0
        End Sub

        Public Sub New(ByVal lQuantity As Integer)
            ReDim bTagName(lQuantity - 1, SIGMATagNameLength - 1)
            lTagQty = lQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim i, j As Short
            Dim bMsg(SIGMAInitializeTemplateRqstLength + (lTagQty * (SIGMATagNameLength + 8)) - 1) As Byte

            Array.Copy(BitConverter.GetBytes(lTagQty), 0, bMsg, 38, 4)
            For i = 0 To lTagQty - 1
                For j = 0 To SIGMATagNameLength - 1
                    bMsg(SIGMAInitializeTemplateRqstLength + (i * (SIGMATagNameLength + 8)) + j) = bTagName(i, j)
                Next
            Next
            Return bMsg
        End Function

        Public Property Quantity() As Integer
            Get
                Return lTagQty
            End Get
            Set(ByVal Value As Integer)
                ' Reallocation clears every name, so each batch starts from zeros.
                ReDim bTagName(Value - 1, SIGMATagNameLength - 1)
                lTagQty = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                TagStatus = BitConverter.ToInt16(bByteArray, 80 + (nTagIndex * (SIGMATagNameLength + 8)))
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                TagId = BitConverter.ToInt32(bByteArray, 80 + 2 + (nTagIndex * (SIGMATagNameLength + 8)))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Count at 38, then per tag a 2-byte type and a 4-byte id from byte 58. The reply holds all
    ''' statuses first, 2 bytes each from byte 58, then all values, so value i sits at 58 + 2 ×
    ''' count + i × width.
    ''' </summary>
    Private Class SIGMAReadTemplate
        Public Header As New SIGMAHeader
        Private lTagQty As Integer
        Public nDataType() As Short
        Public lTagId() As Integer

        Public Sub New()
            lTagQty = 0
        End Sub

        Public Sub New(ByVal lQuantity As Integer)
            ReDim nDataType(lQuantity - 1)
            ReDim lTagId(lQuantity - 1)
            lTagQty = lQuantity
        End Sub

        Public Function ToByteArray() As Byte()
            Dim i As Short
            Dim bMsg(SIGMAReadTemplateRqstLength + (lTagQty * 6) - 1) As Byte

            Array.Copy(BitConverter.GetBytes(lTagQty), 0, bMsg, 38, 4)
            For i = 0 To lTagQty - 1
                Array.Copy(BitConverter.GetBytes(nDataType(i)), 0, bMsg, SIGMAReadTemplateRqstLength + (i * 6), 2)
                Array.Copy(BitConverter.GetBytes(lTagId(i)), 0, bMsg, SIGMAReadTemplateRqstLength + 2 + (i * 6), 4)
            Next
            Return bMsg
        End Function

        Public Property Quantity() As Integer
            Get
                Return lTagQty
            End Get
            Set(ByVal Value As Integer)
                ReDim nDataType(Value - 1)
                ReDim lTagId(Value - 1)
                lTagQty = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                TagStatus = BitConverter.ToInt16(bByteArray, SIGMAReadTemplateRqstLength + (nTagIndex * 2))
            End Get
        End Property

        Public ReadOnly Property SingleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                ' Example: with 10 tags, 2-byte value 3 is at 58 + 20 + 6 = 84.
                SingleIntegerTagValue = BitConverter.ToInt16(bByteArray, SIGMAReadTemplateRqstLength + (lTagQty * 2) + (nTagIndex * 2))
            End Get
        End Property

        Public ReadOnly Property DoubleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                DoubleIntegerTagValue = BitConverter.ToInt32(bByteArray, SIGMAReadTemplateRqstLength + (lTagQty * 2) + (nTagIndex * 4))
            End Get
        End Property

        Public ReadOnly Property SingleFloatTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Single
            Get
                SingleFloatTagValue = BitConverter.ToSingle(bByteArray, SIGMAReadTemplateRqstLength + (lTagQty * 2) + (nTagIndex * 4))
            End Get
        End Property

        Public ReadOnly Property DoubleFloatTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
            Get
                DoubleFloatTagValue = BitConverter.ToDouble(bByteArray, SIGMAReadTemplateRqstLength + (lTagQty * 2) + (nTagIndex * 8))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Count at 38, then per tag a (6 + width)-byte entry from byte 58 holding type, id and value.
    ''' oDataType, fixed at construction, decides which value array is used. Reply statuses are 2
    ''' bytes each from byte 58.
    ''' </summary>
    Private Class SIGMAWriteTemplate
        Public Header As New SIGMAHeader
        Private lTagQty As Integer
        Private lDataTypeSize As Integer
        Public oDataType As TemplateDataType
        Public nDataType() As Short
        Public lTagId() As Integer
        Public nTagValue() As Short
        Public lTagValue() As Integer
        Public fsTagValue() As Single
        Public fdTagValue() As Double

        ''' <summary>
        ''' The per-entry width is set by the Quantity setter, which the write methods call before
        ''' serialising.
        ''' </summary>
        Public Sub New(ByVal oType As TemplateDataType)
            lTagQty = 0
            oDataType = oType
        End Sub

        Public Sub New(ByVal lQuantity As Integer, ByVal oType As TemplateDataType)
            ReDim nDataType(lQuantity - 1)
            ReDim lTagId(lQuantity - 1)
            Select Case oType
                Case TemplateDataType.SingleInteger
                    ReDim nTagValue(lTagQty - 1)
                    lDataTypeSize = 2

                Case TemplateDataType.DoubleInteger
                    ReDim lTagValue(lTagQty - 1)
                    lDataTypeSize = 4

                Case TemplateDataType.SingleFloat
                    ReDim fsTagValue(lTagQty - 1)
                    lDataTypeSize = 4

                Case TemplateDataType.DoubleFloat
                    ReDim fdTagValue(lTagQty - 1)
                    lDataTypeSize = 8
            End Select
            lTagQty = lQuantity
            oDataType = oType
        End Sub

        Public Function ToByteArray() As Byte()
            Dim i As Short
            Dim bMsg(SIGMAWriteTemplateRqstLength + (lTagQty * (6 + lDataTypeSize)) - 1) As Byte

            Array.Copy(BitConverter.GetBytes(lTagQty), 0, bMsg, 38, 4)
            For i = 0 To lTagQty - 1
                Array.Copy(BitConverter.GetBytes(nDataType(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + (i * (6 + lDataTypeSize)), 2)
                Array.Copy(BitConverter.GetBytes(lTagId(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + 2 + (i * (6 + lDataTypeSize)), 4)
                Select Case oDataType
                    Case TemplateDataType.SingleInteger
                        Array.Copy(BitConverter.GetBytes(nTagValue(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + 6 + (i * (6 + lDataTypeSize)), 2)

                    Case TemplateDataType.DoubleInteger
                        Array.Copy(BitConverter.GetBytes(lTagValue(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + 6 + (i * (6 + lDataTypeSize)), 4)

                    Case TemplateDataType.SingleFloat
                        Array.Copy(BitConverter.GetBytes(fsTagValue(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + 6 + (i * (6 + lDataTypeSize)), 4)

                    Case TemplateDataType.DoubleFloat
                        Array.Copy(BitConverter.GetBytes(fdTagValue(i)), 0, bMsg, SIGMAWriteTemplateRqstLength + 6 + (i * (6 + lDataTypeSize)), 8)

                End Select
            Next
            Return bMsg
        End Function

        Public Property Quantity() As Integer
            Get
                Return lTagQty
            End Get
            Set(ByVal Value As Integer)
                ' Reallocates the id and type arrays and the value array matching oDataType, and
                ' sets the per-entry width from that type.
                ReDim nDataType(Value - 1)
                ReDim lTagId(Value - 1)
                Select Case oDataType
                    Case TemplateDataType.SingleInteger
                        ReDim nTagValue(Value - 1)
                        lDataTypeSize = 2

                    Case TemplateDataType.DoubleInteger
                        ReDim lTagValue(Value - 1)
                        lDataTypeSize = 4

                    Case TemplateDataType.SingleFloat
                        ReDim fsTagValue(Value - 1)
                        lDataTypeSize = 4

                    Case TemplateDataType.DoubleFloat
                        ReDim fdTagValue(Value - 1)
                        lDataTypeSize = 8

                End Select
                lTagQty = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                TagStatus = BitConverter.ToInt16(bByteArray, SIGMAWriteTemplateRqstLength + (nTagIndex * 2))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Request: name at 36, id at 68. Reply: status 36, id 38, name 42 (up to 32 bytes,
    ''' zero-ended), type 74, offset 80, scale 88, exception flag 100, trended flag 102, exception
    ''' id 114, user values 116 and 120.
    ''' </summary>
    Private Class SIGMATagInfo
        Public Header As New SIGMAHeader
        Public lTagId As Integer
        Public bTagName(SIGMATagNameLength - 1) As Byte

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMATagInfoRqstLength - 1) As Byte

            Array.Copy(bTagName, 0, bMsg, 36, SIGMATagNameLength)
            Array.Copy(BitConverter.GetBytes(lTagId), 0, bMsg, 68, 4)
            Return bMsg
        End Function

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 36)
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte) As Integer
            Get
                TagId = BitConverter.ToInt32(bByteArray, 38)
            End Get
        End Property

        Public ReadOnly Property TagName(ByVal bByteArray() As Byte) As String
            Get
                ' The name ends at the first zero within 32 bytes, or after all 32 if there is
                ' none. IndexOf returns an absolute index, hence the subtraction.
                Dim lPosEnd As Integer = Array.IndexOf(bByteArray, CByte(0), 42, SIGMATagNameLength)
                If lPosEnd < 0 Then
                    lPosEnd = SIGMATagNameLength
                Else
                    lPosEnd -= 42
                End If
                TagName = ASCIIEncoding.ASCII.GetString(bByteArray, 42, lPosEnd)
            End Get
        End Property

        Public ReadOnly Property DataType(ByVal bByteArray() As Byte) As Tag.DataType
            Get
                Dim nType As Short = BitConverter.ToInt16(bByteArray, 74)
                Select Case nType
                    Case Tag.DataType.Bit, Tag.DataType.Character, Tag.DataType.DoubleInteger, Tag.DataType.DoubleIntegerA, Tag.DataType.DoubleIntegerB, Tag.DataType.DoubleIntegerC, Tag.DataType.FloatingPoint, Tag.DataType.SingleInteger : Return CType(nType, Tag.DataType)
                    Case Else : Return Tag.DataType.Undefined
                End Select
            End Get
        End Property

        Public ReadOnly Property Offset(ByVal bByteArray() As Byte) As Double
            Get
                Offset = BitConverter.ToDouble(bByteArray, 80)
            End Get
        End Property

        Public ReadOnly Property ScaleFactor(ByVal bByteArray() As Byte) As Double
            Get
                ScaleFactor = BitConverter.ToDouble(bByteArray, 88)
            End Get
        End Property

        Public ReadOnly Property Exception(ByVal bByteArray() As Byte) As Boolean
            Get
                Exception = (BitConverter.ToInt16(bByteArray, 100) <> 0)
            End Get
        End Property

        Public ReadOnly Property Trended(ByVal bByteArray() As Byte) As Boolean
            Get
                Trended = (BitConverter.ToInt16(bByteArray, 102) <> 0)
            End Get
        End Property

        Public ReadOnly Property ExceptionId(ByVal bByteArray() As Byte) As Integer
            Get
                ExceptionId = BitConverter.ToInt16(bByteArray, 114) * 98
            End Get
        End Property

        Public ReadOnly Property UserValue1(ByVal bByteArray() As Byte) As Integer
            Get
                UserValue1 = BitConverter.ToInt32(bByteArray, 116)
            End Get
        End Property

        Public ReadOnly Property UserValue2(ByVal bByteArray() As Byte) As Integer
            Get
                UserValue2 = BitConverter.ToInt32(bByteArray, 120)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Decodes the config reply. Database paths for the server (114) and local side (194) are 80
    ''' bytes each, zero-ended. Retention hours are doubles at 274 and 282, the reduction rate is at
    ''' 290, trend ticks at 614 and the history count at 622. Only the header of this message is
    ''' ever sent.
    ''' </summary>
    Private Class SIGMAConfig
        Public Header As New SIGMAHeader

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAConfigLength - 1) As Byte

            Return bMsg
        End Function

        Public ReadOnly Property DatabaseDirectoryRMX(ByVal bByteArray() As Byte) As String
            Get
                Dim lPosEnd As Integer = Array.IndexOf(bByteArray, CByte(0), 114, SIGMAPathLength)
                If lPosEnd < 0 Then
                    lPosEnd = SIGMAPathLength
                Else
                    lPosEnd -= 114
                End If
                DatabaseDirectoryRMX = ASCIIEncoding.ASCII.GetString(bByteArray, 114, lPosEnd)
            End Get
        End Property

        Public ReadOnly Property DatabaseDirectoryDOS(ByVal bByteArray() As Byte) As String
            Get
                Dim lPosEnd As Integer = Array.IndexOf(bByteArray, CByte(0), 194, SIGMAPathLength)
                If lPosEnd < 0 Then
                    lPosEnd = SIGMAPathLength
                Else
                    lPosEnd -= 194
                End If
                DatabaseDirectoryDOS = ASCIIEncoding.ASCII.GetString(bByteArray, 194, lPosEnd)
            End Get
        End Property

        Public ReadOnly Property RawTrendTicks(ByVal bByteArray() As Byte) As Integer
            Get
                RawTrendTicks = BitConverter.ToInt32(bByteArray, 614)
            End Get
        End Property

        Public ReadOnly Property TrendReductionRate(ByVal bByteArray() As Byte) As Integer
            Get
                TrendReductionRate = BitConverter.ToInt32(bByteArray, 290)
            End Get
        End Property

        Public ReadOnly Property TrendRawHours(ByVal bByteArray() As Byte) As Double
            Get
                TrendRawHours = BitConverter.ToDouble(bByteArray, 274)
            End Get
        End Property

        Public ReadOnly Property TrendReducedHours(ByVal bByteArray() As Byte) As Double
            Get
                TrendReducedHours = BitConverter.ToDouble(bByteArray, 282)
            End Get
        End Property

        Public ReadOnly Property ExceptionHistoryCount(ByVal bByteArray() As Byte) As Integer
            Get
                ExceptionHistoryCount = BitConverter.ToInt32(bByteArray, 622)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' 116-byte request: message id 34, start subscript 38, block size 40, start time 42, sample
    ''' count 46, tag count 50, resolution 52, then four tag ids 14 bytes apart from 60. The reply
    ''' reuses byte 46 for the count delivered and carries the status at 48. Sample data begins at
    ''' byte 116.
    ''' </summary>
    Private Class SIGMATrendData
        Public Header As New SIGMAHeader
        Public nMessageId As Short
        Public nStartSub As Short
        Public nSize As Short
        Public ulTrendTime As UInt32
        Public nSamples As Short
        Public nTagQty As Short
        Public fdResolution As Double
        Public lTagId(3) As Integer

        Public Function ToByteArray() As Byte()
            Dim i As Short
            Dim bMsg(SIGMATrendDataRqstLength - 1) As Byte

            Array.Copy(BitConverter.GetBytes(nMessageId), 0, bMsg, 34, 2)
            Array.Copy(BitConverter.GetBytes(nStartSub), 0, bMsg, 38, 2)
            Array.Copy(BitConverter.GetBytes(nSize), 0, bMsg, 40, 2)
            Array.Copy(BitConverter.GetBytes(ulTrendTime), 0, bMsg, 42, 4)
            Array.Copy(BitConverter.GetBytes(nSamples), 0, bMsg, 46, 2)
            Array.Copy(BitConverter.GetBytes(nTagQty), 0, bMsg, 50, 2)
            Array.Copy(BitConverter.GetBytes(fdResolution), 0, bMsg, 52, 8)
            For i = 0 To 3
                Array.Copy(BitConverter.GetBytes(lTagId(i)), 0, bMsg, 60 + (i * 14), 4)
            Next

            Return bMsg
        End Function

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 48)
            End Get
        End Property

        Public ReadOnly Property Samples(ByVal bByteArray() As Byte) As Short
            Get
                Samples = BitConverter.ToInt16(bByteArray, 46)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Request fields run from byte 34 to 89, with optional filter ids from byte 98. Reply records
    ''' of 170 bytes follow the filter list. Each record holds exception, clear and acknowledge
    ''' times (doubles at 0, 8, 16), type 24, class mask 28, tag id 32, exception id 36 and name 38.
    ''' The type text has its length at 70, and the message has its length at 104.
    ''' </summary>
    Private Class SIGMAExceptionList
        Private d18991231 As Date
        Public Header As SIGMAHeader
        Public nMessageId As Short
        Public lTypeFilter As Integer
        Public fdStartTime As Double
        Public fdStopTime As Double
        Private nExceptionIdQty As Short
        Public nReverseFlag As Short
        Public nStartSub As Short
        Public nExceptionQty As Short
        Public lExceptionId() As Integer

        Public Sub New(ByVal nQuantity As Short)
            d18991231 = New Date(1899, 12, 31)
            Header = New SIGMAHeader
            ReDim lExceptionId(nQuantity - 1)
            nExceptionIdQty = nQuantity
        End Sub

        ''' <summary>
        ''' Reply times are hundredths of a second after 1899-12-31, so 8,640,000 is 1900-01-01.
        ''' Zero means unset and becomes Date.MinValue.
        ''' </summary>
        Private Function ConvertExceptionTime(ByVal fdHSecondsSince18991231 As Double) As Date
            If fdHSecondsSince18991231 = 0 Then Return Date.MinValue
            Return d18991231.AddMilliseconds(fdHSecondsSince18991231 * 10)
        End Function

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) - 1) As Byte

            Array.Copy(BitConverter.GetBytes(nMessageId), 0, bMsg, 34, 2)
            Array.Copy(BitConverter.GetBytes(lTypeFilter), 0, bMsg, 56, 4)
            Array.Copy(BitConverter.GetBytes(fdStartTime), 0, bMsg, 60, 8)
            Array.Copy(BitConverter.GetBytes(fdStopTime), 0, bMsg, 68, 8)
            Array.Copy(BitConverter.GetBytes(nExceptionIdQty), 0, bMsg, 76, 2)
            Array.Copy(BitConverter.GetBytes(nReverseFlag), 0, bMsg, 82, 2)
            Array.Copy(BitConverter.GetBytes(nStartSub), 0, bMsg, 84, 2)
            Array.Copy(BitConverter.GetBytes(nExceptionQty), 0, bMsg, 88, 2)

            For i As Short = 0 To nExceptionIdQty - 1
                Array.Copy(BitConverter.GetBytes(lExceptionId(i)), 0, bMsg, SIGMAExceptionListRqstLength + (i * 4), 2)
            Next
            Return bMsg
        End Function

        Public ReadOnly Property LastChanged(ByVal bByteArray() As Byte) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 42)
            End Get
        End Property

        Public ReadOnly Property ExceptionQtyBefore(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 86)
            End Get
        End Property

        Public ReadOnly Property ExceptionQty(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 88)
            End Get
        End Property

        Public ReadOnly Property ExceptionQtyAfter(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 90)
            End Get
        End Property

        Public ReadOnly Property TotalExceptions(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 92)
            End Get
        End Property

        Public ReadOnly Property ExceptionTime(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Date
            Get
                Return ConvertExceptionTime(BitConverter.ToDouble(bByteArray, SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
            End Get
        End Property

        Public ReadOnly Property ClearTime(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Date
            Get
                Return ConvertExceptionTime(BitConverter.ToDouble(bByteArray, 8 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136)))))
            End Get
        End Property

        Public ReadOnly Property AcknowledgeTime(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Date
            Get
                Return ConvertExceptionTime(BitConverter.ToDouble(bByteArray, 16 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136)))))
            End Get
        End Property

        Public ReadOnly Property ExceptionType(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Exceptions.ExceptionType
            Get
                Dim nType As Integer = BitConverter.ToInt32(bByteArray, 24 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
                Select Case nType
                    Case Exceptions.ExceptionType.HighFault, Exceptions.ExceptionType.LowFault, Exceptions.ExceptionType.HighAlarm, Exceptions.ExceptionType.LowAlarm, Exceptions.ExceptionType.HighOperatorEvent, Exceptions.ExceptionType.LowOperatorEvent : Return CType(nType, Exceptions.ExceptionType)
                    Case Else : Return Exceptions.ExceptionType.Undefined
                End Select
            End Get
        End Property

        Public ReadOnly Property ClassMask(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 28 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
            End Get
        End Property

        Public ReadOnly Property TagId(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Integer
            Get
                Return BitConverter.ToInt32(bByteArray, 32 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
            End Get
        End Property

        Public ReadOnly Property ExceptionId(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 36 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
            End Get
        End Property

        Public ReadOnly Property TagName(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As String
            Get
                Dim lPosEnd As Integer = Array.IndexOf(bByteArray, CByte(0), 38 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))), SIGMATagNameLength)
                If lPosEnd < 0 Then
                    lPosEnd = SIGMATagNameLength
                Else
                    lPosEnd -= 38 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136)))
                End If
                Return ASCIIEncoding.ASCII.GetString(bByteArray, 38 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))), lPosEnd)
            End Get
        End Property

        Public ReadOnly Property TypeName(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As String
            Get
                Dim nLen As Short = BitConverter.ToInt16(bByteArray, 70 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
                ' A length outside 0 to 32 is replaced by the full field width, so the read stays
                ' within the 32-byte field.
                If nLen < 0 Or nLen > SIGMAExceptionTypeLength Then nLen = SIGMAExceptionTypeLength
                Return ASCIIEncoding.ASCII.GetString(bByteArray, 72 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))), nLen)
            End Get
        End Property

        Public ReadOnly Property Message(ByVal bByteArray() As Byte, ByVal nExceptionIndex As Integer) As String
            Get
                Dim nLen As Short = BitConverter.ToInt16(bByteArray, 104 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))))
                ' Same guard for the message text, bounded by its 64-byte field.
                If nLen < 0 Or nLen > SIGMAExceptionLength Then nLen = SIGMAExceptionLength
                Return ASCIIEncoding.ASCII.GetString(bByteArray, 106 + (SIGMAExceptionListRqstLength + (nExceptionIdQty * 4) + (nExceptionIndex * (SIGMAHeaderLength + 136))), nLen)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Request: message id at 34 and change time at 38. Reply: change flag 42, then counts at 44
    ''' (active), 46 (inactive), 48 (unacknowledged) and 50 (total).
    ''' </summary>
    Private Class SIGMAExceptionListStats
        Public Header As New SIGMAHeader
        Public nMessageId As Short
        Public lLastChanged As Integer

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAExceptionListStatsLength - 1) As Byte
            Array.Copy(BitConverter.GetBytes(nMessageId), 0, bMsg, 34, 2)
            Array.Copy(BitConverter.GetBytes(lLastChanged), 0, bMsg, 38, 4)
            Return bMsg
        End Function

        Public ReadOnly Property Changed(ByVal bByteArray() As Byte) As Boolean
            Get
                Return BitConverter.ToInt16(bByteArray, 42) <> 0
            End Get
        End Property

        Public ReadOnly Property ActiveCount(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 44)
            End Get
        End Property

        Public ReadOnly Property InactiveCount(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 46)
            End Get
        End Property

        Public ReadOnly Property UnacknowledgedCount(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 48)
            End Get
        End Property

        Public ReadOnly Property TotalCount(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 50)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only the message id at byte 34 is set.
    ''' </summary>
    Private Class SIGMAAcknowledgeExceptions
        Public Header As New SIGMAHeader
        Public nMessageId As Short

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAAcknowledgeExceptionsLength - 1) As Byte
            Array.Copy(BitConverter.GetBytes(nMessageId), 0, bMsg, 34, 2)
            Return bMsg
        End Function
    End Class

    ''' <summary>
    ''' Message id at 34, change time at 38. lLastChanged is a Long, but only its first 4 bytes are
    ''' copied, which on a little-endian host are its low half.
    ''' </summary>
    Private Class SIGMAExceptionListChanged
        Public Header As New SIGMAHeader
        Public nMessageId As Short
        Public lLastChanged As Long

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAExceptionsChangedLength - 1) As Byte
            Array.Copy(BitConverter.GetBytes(nMessageId), 0, bMsg, 34, 2)
            Array.Copy(BitConverter.GetBytes(lLastChanged), 0, bMsg, 38, 4)
            Return bMsg
        End Function

        Public ReadOnly Property Changed(ByVal bByteArray() As Byte) As Boolean
            Get
                Return BitConverter.ToInt16(bByteArray, 42) <> 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Code 34, request tag 40, response tag 44, handshake id 48; the reply has the id at 48 and
    ''' the status at 50. Start and inquire messages share this layout.
    ''' </summary>
    Private Class SIGMAHandshake
        Public Header As New SIGMAHeader
        Public nHandshakeCode As Short
        Public lRequestTagId As Integer
        Public lResponseTagId As Integer
        Public nHandshakeId As Short

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMAHandshakeLength - 1) As Byte
            Array.Copy(BitConverter.GetBytes(nHandshakeCode), 0, bMsg, 34, 2)
            Array.Copy(BitConverter.GetBytes(lRequestTagId), 0, bMsg, 40, 4)
            Array.Copy(BitConverter.GetBytes(lResponseTagId), 0, bMsg, 44, 4)
            Array.Copy(BitConverter.GetBytes(nHandshakeId), 0, bMsg, 48, 2)
            Return bMsg
        End Function

        Public ReadOnly Property HandshakeId(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 48)
            End Get
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Return BitConverter.ToInt16(bByteArray, 50)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The log id is written twice (36 and 74), the tag count at 70, fixed flags at 76–81 and a
    ''' 32-byte trigger name at 82. 40-byte entries follow from byte 324: the name, its 2-byte data
    ''' type after it, and the per-tag status returned at entry byte 34. The reply status is at 72.
    ''' </summary>
    Private Class SIGMALogSet
        Public Header As New SIGMAHeader
        Public nLogRequestId As Short
        Private nTagQty As Short
        ''' <summary>
        ''' Fixed flag, compare and limit codes sent with every subscription; no method changes
        ''' them.
        ''' </summary>
        Private nLogFlags As Short = 2
        Private nLogCompareType As Short = 6
        Private nLimitType As Short = 1
        Private nDataType As Short
        Public bTriggerTagName(SIGMATagNameLength - 1) As Byte
        Public bTagName(,) As Byte

        Public Sub New(ByVal oType As TemplateDataType)
            nTagQty = 0
            nDataType = oType
        End Sub

        Public Sub New(ByVal lQuantity As Integer, ByVal oType As TemplateDataType)
            ReDim bTagName(lQuantity - 1, SIGMATagNameLength - 1)
            nTagQty = CType(lQuantity, Short)
            nDataType = oType
        End Sub

        Public Function ToByteArray() As Byte()
            Dim i, j As Short
            Dim bMsg(SIGMALogSetLength + (nTagQty * (SIGMATagNameLength + 8)) - 1) As Byte

            Array.Copy(BitConverter.GetBytes(nLogRequestId), 0, bMsg, 36, 2)
            Array.Copy(BitConverter.GetBytes(nTagQty), 0, bMsg, 70, 2)
            Array.Copy(BitConverter.GetBytes(nLogRequestId), 0, bMsg, 74, 2)
            Array.Copy(BitConverter.GetBytes(nLogFlags), 0, bMsg, 76, 2)
            Array.Copy(BitConverter.GetBytes(nLogCompareType), 0, bMsg, 78, 2)
            Array.Copy(BitConverter.GetBytes(nLimitType), 0, bMsg, 80, 2)
            For j = 0 To SIGMATagNameLength - 1
                bMsg(82 + j) = bTriggerTagName(j)
            Next
            For i = 0 To nTagQty - 1
                For j = 0 To SIGMATagNameLength - 1
                    bMsg(324 + (i * (SIGMATagNameLength + 8)) + j) = bTagName(i, j)
                Next
                Array.Copy(BitConverter.GetBytes(nDataType), 0, bMsg, 324 + (i * (SIGMATagNameLength + 8)) + SIGMATagNameLength, 2)
            Next
            Return bMsg
        End Function

        Public Property Quantity() As Short
            Get
                Return nTagQty
            End Get
            Set(ByVal Value As Short)
                ReDim bTagName(Value - 1, SIGMATagNameLength - 1)
                nTagQty = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 72)
            End Get
        End Property

        Public ReadOnly Property TagStatus(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                TagStatus = BitConverter.ToInt16(bByteArray, SIGMALogSetLength + (nTagIndex * (SIGMATagNameLength + 8)) + SIGMATagNameLength + 2)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Log id at 36 and 74 in a 324-byte message; the status is at 72.
    ''' </summary>
    Private Class SIGMALogCancel
        Public Header As New SIGMAHeader
        Public nLogRequestId As Short
        Public bTagName(,) As Byte

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMALogCancelLength - 1) As Byte

            Array.Copy(BitConverter.GetBytes(nLogRequestId), 0, bMsg, 36, 2)
            Array.Copy(BitConverter.GetBytes(nLogRequestId), 0, bMsg, 74, 2)
            Return bMsg
        End Function

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 72)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The request body stays zero, and only its length matters: 324 bytes plus 40 per value slot.
    ''' Reply: status 72, log id 74, time texts at 254 and 262, returned count at 282, values from
    ''' 324.
    ''' </summary>
    Private Class SIGMALogGet
        Public Header As New SIGMAHeader
        Private nTagQty As Short

        Public Sub New()
            nTagQty = 0
        End Sub

        Public Sub New(ByVal lQuantity As Integer)
            nTagQty = CType(lQuantity, Short)
        End Sub

        Public Function ToByteArray() As Byte()
            Dim bMsg(SIGMALogGetLength + (nTagQty * (SIGMATagNameLength + 8)) - 1) As Byte
            Return bMsg
        End Function

        Public Property Quantity() As Short
            Get
                Return nTagQty
            End Get
            Set(ByVal Value As Short)
                nTagQty = Value
            End Set
        End Property

        Public ReadOnly Property Status(ByVal bByteArray() As Byte) As Short
            Get
                Status = BitConverter.ToInt16(bByteArray, 72)
            End Get
        End Property

        Public ReadOnly Property LogRequestId(ByVal bByteArray() As Byte) As Short
            Get
                LogRequestId = BitConverter.ToInt16(bByteArray, 74)
            End Get
        End Property

        Public ReadOnly Property LogTime(ByVal bByteArray() As Byte) As Date
            Get
                ' Joins the 8 characters at 262 and the 8 at 254 into "date time" and parses the
                ' result with the current culture. Text that does not parse gives Date.MinValue.
                Dim sDate As String = ASCIIEncoding.ASCII.GetString(bByteArray, 262, 8) & " " & ASCIIEncoding.ASCII.GetString(bByteArray, 254, 8)
                If IsDate(sDate) Then
                    Return CType(sDate, Date)
                Else
                    Return Date.MinValue
                End If
            End Get
        End Property

        Public ReadOnly Property ReturnQuantity(ByVal bByteArray() As Byte) As Integer
            Get
                ReturnQuantity = BitConverter.ToInt32(bByteArray, 282)
            End Get
        End Property

        Public ReadOnly Property SingleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Short
            Get
                SingleIntegerTagValue = BitConverter.ToInt16(bByteArray, SIGMALogGetLength + (nTagIndex * 2))
            End Get
        End Property

        Public ReadOnly Property DoubleIntegerTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Integer
            Get
                DoubleIntegerTagValue = BitConverter.ToInt32(bByteArray, SIGMALogGetLength + (nTagIndex * 4))
            End Get
        End Property

        Public ReadOnly Property SingleFloatTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Single
            Get
                SingleFloatTagValue = BitConverter.ToSingle(bByteArray, SIGMALogGetLength + (nTagIndex * 4))
            End Get
        End Property

        Public ReadOnly Property DoubleFloatTagValue(ByVal bByteArray() As Byte, ByVal nTagIndex As Integer) As Double
            Get
                DoubleFloatTagValue = BitConverter.ToDouble(bByteArray, SIGMALogGetLength + (nTagIndex * 8))
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Minimal FTP client: one control connection per Open, logged in with USER and PASS. Files are
    ''' retrieved over a passive or active data connection. ReceiveFile needs a successful Open
    ''' first, and Close releases the streams and clears the flags.
    ''' </summary>
    Private Class FTP
        Private bStreamReady As Boolean = False
        Private bConnected As Boolean = False
        Private sConnectMessage As String
        Private oTCPClient As TcpClient
        Private oCommandStream As NetworkStream
        Private oCommandRead As StreamReader

        ''' <summary>
        ''' Completion of the read that swallows text left over after login. The stream is marked
        ''' ready and the reader's buffered text dropped, so the next ReadLine sees a fresh reply.
        ''' </summary>
        Private Sub StreamReadComplete(ByVal oIAsyncResult As IAsyncResult)
            bStreamReady = True
            oCommandRead.DiscardBufferedData()
        End Sub

        Private Sub WriteToStream(ByVal sCommand As String)
            Try
                ' Commands end with a single line feed. The byte count is the text length plus
                ' one, which matches because ASCII encodes one byte per character.
                oCommandStream.Write(Encoding.ASCII.GetBytes(sCommand & Chr(10)), 0, sCommand.Length + 1)
            Catch
            End Try
        End Sub

        Public ReadOnly Property Connected() As Boolean
            Get
                Return bConnected
            End Get
        End Property

        ''' <summary>
        ''' Clearing bConnected ends OpenTagDb's wait loop.
        ''' </summary>
        Public Sub Close()
            If oCommandRead IsNot Nothing Then
                oCommandRead.Close()
                oCommandRead = Nothing
            End If

            If oCommandStream IsNot Nothing Then
                oCommandStream.Close()
                oCommandStream = Nothing
            End If

            bStreamReady = False
            bConnected = False
        End Sub

        ''' <summary>
        ''' Connects and expects the greeting 220, sends USER and expects 331, then sends PASS and
        ''' expects 230; only then does Connected become True. Any other reply, a line shorter than
        ''' three characters, or an exception leaves it False.
        ''' </summary>
        Public Function Open(ByVal sHost As String, ByVal lPort As Integer, ByVal sUser As String, ByVal sPassword As String) As Boolean
            Try
                oTCPClient = New TcpClient(sHost, lPort)
                oTCPClient.ReceiveBufferSize = 4096
                oCommandStream = oTCPClient.GetStream()
                oCommandRead = New StreamReader(oCommandStream)
                Dim sInput As String = oCommandRead.ReadLine

                If sInput.Substring(0, 3) = "220" Then
                    sConnectMessage = sInput.Substring(3)
                    WriteToStream("USER " & sUser)
                    sInput = oCommandRead.ReadLine

                    If sInput.Substring(0, 3) = "331" Then
                        WriteToStream("PASS " & sPassword)
                        sInput = oCommandRead.ReadLine

                        If sInput.Substring(0, 3) = "230" Then
                            ' Text that arrived after the login reply is read asynchronously.
                            ' ReceiveFile waits on bStreamReady until that read completes.
                            If oCommandStream.DataAvailable Then
                                Dim bTemp(4095) As Byte
                                oCommandStream.BeginRead(bTemp, 0, 4096, AddressOf StreamReadComplete, Nothing)
                            Else
                                bStreamReady = True
                            End If
                            bConnected = True
                        End If
                    End If
                End If

            Catch
            End Try
            Return bConnected
        End Function


        ''' <summary>
        ''' Downloads one file in binary mode. Passive mode is used unless the server greeting
        ''' contains a particular marker, in which case the client listens and sends PORT instead.
        ''' The local file is created, replacing any existing one, only after the server answers
        ''' 150, and data is read until the server closes the data connection. Returns True when
        ''' that loop finished; the data socket and listener are always closed.
        ''' </summary>
        Public Function ReceiveFile(ByVal sLocalFileName As String, ByVal sRemoteFileName As String) As Boolean
            Dim bGood As Boolean = False
            Dim sInput As String

            Try
                If bConnected Then
                    Do While Not bStreamReady
                        Thread.Sleep(200)
                    Loop

                    WriteToStream("TYPE I")
                    sInput = oCommandRead.ReadLine
                    Dim oDataSocket As Socket = Nothing
                    Dim oListener As TcpListener = Nothing

                    ' The greeting text saved at login decides between passive and active mode.
                    If sConnectMessage.IndexOf("Intersoft") < 0 Then
                        WriteToStream("PASV")
                        sInput = oCommandRead.ReadLine

                        If sInput.Substring(0, 3) = "227" Then
                            Dim lPosStart As Integer = sInput.IndexOf("(")
                            Dim lPosEnd As Integer = sInput.IndexOf(")")
                            ' The 227 reply carries six comma-separated numbers in parentheses:
                            ' four address parts, then the port as high × 256 + low. For example,
                            ' 19,137 gives port 5,001.
                            Dim sSubString As String = sInput.Substring(lPosStart + 1, lPosEnd - lPosStart - 1)
                            Dim sResult() As String = sSubString.Split(CType(",", Char))

                            If sResult.GetUpperBound(0) >= 5 Then
                                Dim oDataPoint As IPEndPoint
                                Dim oIPAddress As IPAddress
                                Dim lPort As Integer

                                oIPAddress = IPAddress.Parse(sResult(0) & "." & sResult(1) & "." & sResult(2) & "." & sResult(3))
                                lPort = (256 * CType(sResult(4), Integer)) + CType(sResult(5), Integer)
                                oDataPoint = New IPEndPoint(oIPAddress, lPort)
                                oDataSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                                Try
                                    oDataSocket.Connect(oDataPoint)
                                Catch
                                    oDataSocket = Nothing
                                End Try
                            End If
                        End If

                    Else
                        ' Active-mode port: high byte 5 to 99 and low byte 0 to 99, so 20 and 7
                        ' give port 5,127.
                        Dim oRandom As New Random
                        Dim lPortHigh As Integer = oRandom.Next(5, 100)
                        Dim lPortLow As Integer = oRandom.Next(100)
                        Dim lPort As Integer = 256 * lPortHigh + lPortLow
                        ' The local address of the control connection is preferred over the host's
                        ' first address, so the server is told an address on the interface it
                        ' already reaches.
                        Dim oIPAddress As IPAddress = Dns.GetHostEntry(Dns.GetHostName).AddressList(0)

                        If oTCPClient.Client IsNot Nothing Then
                            If oTCPClient.Client.Connected Then
                                Try
                                    Dim oLocalEndPoint As IPEndPoint = CType(oTCPClient.Client.LocalEndPoint, IPEndPoint)
                                    oIPAddress = oLocalEndPoint.Address
                                Catch
                                End Try
                            End If
                        End If
                        WriteToStream("PORT " & oIPAddress.ToString.Replace(".", ",") & "," & lPortHigh.ToString & "," & lPortLow.ToString)
                        sInput = oCommandRead.ReadLine

                        If sInput.Substring(0, 3) = "200" Then
                            oListener = New TcpListener(oIPAddress, lPort)
                            Try
                                oListener.Start()
                            Catch
                                oListener = Nothing
                            End Try
                        End If
                    End If

                    If oDataSocket Is Nothing = False Or oListener Is Nothing = False Then
                        Try
                            WriteToStream("RETR " & sRemoteFileName)
                            sInput = oCommandRead.ReadLine

                            If sInput.Substring(0, 3) = "150" Then
                                Dim oFileStream As FileStream = New FileStream(sLocalFileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read, SIGMAClearMsgLength)
                                Try
                                    Dim bResponse(SIGMAClearMsgLength - 1) As Byte
                                    Dim lBytes As Integer = 1

                                    ' In active mode the server connects back to the listener
                                    ' after RETR.
                                    If oListener IsNot Nothing Then oDataSocket = oListener.AcceptSocket
                                    ' Receive returns 0 when the server closes the data
                                    ' connection, which ends the transfer.
                                    Do While lBytes > 0
                                        lBytes = oDataSocket.Receive(bResponse, 0, SIGMAClearMsgLength, SocketFlags.None)
                                        oFileStream.Write(bResponse, 0, lBytes)
                                    Loop
                                    bGood = True
                                    ' Consumes the transfer-complete reply so that the next
                                    ' command reads its own answer.
                                    sInput = oCommandRead.ReadLine
                                Catch
                                Finally
                                    If oFileStream IsNot Nothing Then
                                        oFileStream.Close()
                                        oFileStream = Nothing
                                    End If
                                End Try
                            End If
                        Catch
                        Finally
                            If oDataSocket IsNot Nothing Then
                                oDataSocket.Shutdown(SocketShutdown.Both)
                                oDataSocket.Close()
                                oDataSocket = Nothing
                            End If
                            If oListener IsNot Nothing Then
                                oListener.Stop()
                                oListener = Nothing
                            End If
                        End Try
                    End If
                End If
            Catch
            End Try

            Return bGood
        End Function
    End Class


End Class
