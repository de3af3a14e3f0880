' Keeps a request/reply link to a Prophecy service, either over a TCP socket or, when bLocalHost
' is set, through the LocalClientSend/LocalClientReceive calls. Every connection step and every
' request takes oRequestMutex, so the socket, the serial counter and the shared reply buffer
' bMsgBuffer are used by one thread at a time. After the async connect completes, a one-shot timer
' runs ManageSocket. ManageSocket probes the link, rebuilds it if broken and re-arms the timer
' each time, which makes it a polling loop. Each request stamps a rising serial number and waits
' for the reply carrying that serial, then copies its status and times into class fields.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Sockets

Partial Friend Class Prophecy

    ''' <summary>
    ''' Callback for the asynchronous connect. The local state is set to Connected before the first
    ''' request is sent, because the request functions return 0 at once unless the state is already
    ''' Connected.
    ''' </summary>
    Private Sub SocketConnectComplete(ByVal oIAsyncResult As IAsyncResult)

        Const sROUTINE_NAME As String = "SocketConnectComplete"

        Try
            oRequestMutex.WaitOne()

            If oSocket.Connected Then


                ' EndConnect finishes the async call. oConnectionState is published only after the
                ' first request below, so outside readers see Connected once the link has been
                ' used.
                oSocket.EndConnect(oIAsyncResult)
                oLocalConnectionState = ConnectionState.Connected
                If oSocket.LocalEndPoint IsNot Nothing Then
                    ' Records the remote address plus the local port in hex, for the log lines.
                    ' For example, local port 50000 gives the suffix ";C350".
                    sServerIPAddress = oEndPoint.Address.ToString + ";" + Hex(CType(oSocket.LocalEndPoint, IPEndPoint).Port.ToString)
                End If

                Dim oMsgHeader As ProphecyHeader
                oMsgHeader = New ProphecyHeader

                ' Opening request with oLicType as the message id, 28 bytes each way and a 5000 ms
                ' receive timeout. A status of 4 in the reply turns the local state into
                ' LicenseFailed.
                If ProphecyRequest(oMsgHeader, 28, 28, oLicType, 5000) > 0 Then
                End If

                oConnectionState = oLocalConnectionState
                LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)
            End If

            LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Not Changed (" + oConnectionState.ToString + ")" + sRDPClientIPAddress)

        Catch oSocketException As SocketException
            LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Socket Exception, Error Code: " + oSocketException.ErrorCode.ToString + ", Native Error Code: " + oSocketException.NativeErrorCode.ToString + sRDPClientIPAddress)
            LocalLogStraightToRoot("    Message: " + oSocketException.Message)

        Catch oException As Exception
            LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Exception, Message: " + oException.Message + sRDPClientIPAddress)

        Finally
            ' Runs whether the connect succeeded or failed. A period of -1 makes the timer fire
            ' ManageSocket once after ProphecyConnectionTimeout, and ManageSocket re-arms this
            ' same timer on each pass.
            oConnectionTimer = New Timer(AddressOf ManageSocket, Nothing, ProphecyConnectionTimeout, -1)
            oRequestMutex.ReleaseMutex()

        End Try

    End Sub

    ''' <summary>
    ''' Timer callback that checks the link and repairs it. It holds the request mutex for the whole
    ''' pass, including a blocking reconnect, so requests from other threads wait until it finishes.
    ''' </summary>
    Private Sub ManageSocket(ByVal oState As Object)
        Const sROUTINE_NAME As String = "ManageSocket"

        Try
            oRequestMutex.WaitOne()

            ' Nothing is done while a connect is in progress, and the timer is still re-armed
            ' below.
            If oLocalConnectionState <> ConnectionState.Connecting Then


                Dim bConnect As Boolean
                bConnect = True

                Dim bBlocking As Boolean
                bBlocking = oSocket.Blocking

                Try
                    Dim bBuffer(0) As Byte
                    ' A zero-byte send tests the socket without putting data on the stream. Any
                    ' SocketException other than WouldBlock counts as a broken link.
                    oSocket.Send(bBuffer, 0, SocketFlags.None)
                Catch oSocketException As SocketException
                    ' The state drops to Disconnected only once, so repeated failures do not
                    ' repeat the log lines.
                    If oSocketException.NativeErrorCode <> SocketError.WouldBlock Then
                        bConnect = False
                        If oLocalConnectionState <> ConnectionState.Disconnected Then
                            oLocalConnectionState = ConnectionState.Disconnected
                            oConnectionState = oLocalConnectionState
                            LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)
                            LocalLogStraightToRoot("    Socket Exception, Error Code: " + oSocketException.ErrorCode.ToString + ", Native Error Code: " + oSocketException.NativeErrorCode.ToString)
                            LocalLogStraightToRoot("    Message: " + oSocketException.Message)
                        End If
                    End If
                Finally
                    ' The probe can change the blocking mode, so the earlier mode is put back
                    ' whether or not the send threw.
                    oSocket.Blocking = bBlocking
                End Try

                ' Reconnect path. The serial counter restarts at 0 for the new connection, and the
                ' old socket is shut down and closed before a new one is made.
                If Not bConnect Then
                    oLocalConnectionState = ConnectionState.Connecting
                    oConnectionState = oLocalConnectionState
                    LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)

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
                    ' Connect here is synchronous. If it throws, the SocketException handler below
                    ' sees an unconnected socket and sets Disconnected. The next tick then probes
                    ' that socket, fails and comes back to this path.
                    oSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.IP)

                    oSocket.Connect(oEndPoint)

                    ' Set before the request, as in SocketConnectComplete, so that the request is
                    ' not refused.
                    oLocalConnectionState = ConnectionState.Connected

                    If oSocket.LocalEndPoint IsNot Nothing Then
                        sServerIPAddress = oEndPoint.Address.ToString + ";" + Hex(CType(oSocket.LocalEndPoint, IPEndPoint).Port.ToString)
                    End If

                    Dim oMsgHeader As ProphecyHeader
                    oMsgHeader = New ProphecyHeader

                    If ProphecyRequest(oMsgHeader, 28, 28, oLicType, 5000) > 0 Then
                    End If

                    oConnectionState = oLocalConnectionState
                    LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)


                Else

                    Dim oMsgHeader As ProphecyHeader
                    oMsgHeader = New ProphecyHeader

                    ' The link is healthy, so a 28-byte request with id 0 is sent. Its reply
                    ' refreshes the status and the system time fields that the request functions
                    ' store.
                    If ProphecyRequest(oMsgHeader, 28, 28, 0, 5000) > 0 Then
                    End If

                End If

            End If

        Catch oSocketException As SocketException

            ' Keeps the socket error code for callers. The state changes only when the socket
            ' itself reports that it is no longer connected.
            lSocketStatus = oSocketException.ErrorCode

            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
                LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)
                LocalLogStraightToRoot("    Socket Exception, Error Code: " + oSocketException.ErrorCode.ToString + ", Native Error Code: " + oSocketException.NativeErrorCode.ToString)
                LocalLogStraightToRoot("    Message: " + oSocketException.Message)
            End If

        Catch oException As Exception

        Finally
            ' Re-arms the one-shot timer on every exit, including after a silently swallowed
            ' general exception.
            oConnectionTimer.Change(ProphecyConnectionTimeout, -1)
            oRequestMutex.ReleaseMutex()

        End Try
    End Sub

    ''' <summary>
    ''' Local transport. The header goes out through LocalClientSend, and replies are read into
    ''' bMsgBuffer until one is not marked waiting and carries the current serial. Returns the byte
    ''' count of the last receive, or 0 with lTransportStatus set on any failure.
    ''' </summary>
    Private Function ProphecyLocalRequest(ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Const sROUTINE_NAME As String = "ProphecyLocalRequest"

        Try

            oRequestMutex.WaitOne()

            ' Refused without sending when not Connected. Status 5 is the value this file sets on
            ' every refused or failed request.
            If oLocalConnectionState <> ConnectionState.Connected Then
                lTransportStatus = 5
                Return 0
            End If

            lTransportStatus = 0

            Dim lBytesRemaining As Integer

            lBytesRemaining = nMsgRqstLength

            ' Byte 8 of the shared reply buffer is set to 1 before each request. The wait loop
            ' below reads this buffer through the header helpers before any new reply has arrived.
            bMsgBuffer(8) = 1

            ' Each request gets the next serial, and a reply is accepted only when it carries the
            ' same one.
            lSerialNumber = lSerialNumber + 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.nMsgId = nMsgId
            oMsgHeader.lSerialNumber = lSerialNumber
            ' On the way out the status field carries lRDPClientIPAddress. On the reply, the same
            ' field is read back below as the transport status.
            oMsgHeader.lStatus = lRDPClientIPAddress


            Dim PMsgHandle As GCHandle, PBufferHandle As GCHandle

            Dim bMsg() As Byte
            bMsg = oMsgHeader.ToByteArray

            PMsgHandle = GCHandle.Alloc(lBytesRemaining, GCHandleType.Pinned)
            PBufferHandle = GCHandle.Alloc(bMsg, GCHandleType.Pinned)

            lTransportStatus = LocalClientSend(lLocalClientId, lBytesRemaining, bMsg)

            PMsgHandle.Free()
            PBufferHandle.Free()

            Dim lBytesReceived As Integer

            PMsgHandle = GCHandle.Alloc(lBytesReceived, GCHandleType.Pinned)
            PBufferHandle = GCHandle.Alloc(bMsgBuffer, GCHandleType.Pinned)

            ' The loop runs while the transport reports 0 and the buffer holds either a waiting
            ' message or a reply to some other serial. Each pass asks for up to nMsgRecvLength
            ' bytes and overwrites the buffer from offset 0.
            Do While (lTransportStatus = 0) And (oMsgHeader.Waiting(bMsgBuffer) Or (oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber))
                lBytesReceived = nMsgRecvLength
                lTransportStatus = LocalClientReceive(lLocalClientId, lBytesReceived, bMsgBuffer)
            Loop

            PMsgHandle.Free()
            PBufferHandle.Free()

            If lTransportStatus = 0 Then

                ' The reply's status becomes the transport status, and 4 also marks the license as
                ' failed.
                lTransportStatus = oMsgHeader.Status(bMsgBuffer)

                If lTransportStatus = 4 Then
                    oLocalConnectionState = ConnectionState.LicenseFailed
                End If

                ' The header holds Windows file times. FromFileTime turns them into local DateTime
                ' values, and the raw start time is kept as well.
                dlSystemStartTime = oMsgHeader.SystemStartTime(bMsgBuffer)
                dSystemStartTime = Date.FromFileTime(dlSystemStartTime)
                dSystemTime = Date.FromFileTime(oMsgHeader.SystemTime(bMsgBuffer))
                Return lBytesReceived
            Else
                Return 0
            End If

        Catch oException As Exception
            lTransportStatus = 5
            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Same as the other local overload, but the caller supplies the whole outgoing message in
    ''' bMsg. Only its first 28 bytes are replaced by the header, so the payload after them is sent
    ''' unchanged. The reply still lands in bMsgBuffer.
    ''' </summary>
    Private Function ProphecyLocalRequest(ByVal bMsg() As Byte, ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Const sROUTINE_NAME As String = "ProphecyLocalRequest"

        Try

            oRequestMutex.WaitOne()

            If oLocalConnectionState <> ConnectionState.Connected Then
                lTransportStatus = 5
                Return 0
            End If

            lTransportStatus = 0

            Dim lBytesRemaining As Integer

            lBytesRemaining = nMsgRqstLength

            bMsgBuffer(8) = 1

            lSerialNumber = lSerialNumber + 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.nMsgId = nMsgId
            oMsgHeader.lSerialNumber = lSerialNumber
            oMsgHeader.lStatus = lRDPClientIPAddress

            ' Overwrites the header area of the caller's array. nMsgRqstLength should therefore
            ' cover the header plus the payload.
            Array.Copy(oMsgHeader.ToByteArray, 0, bMsg, 0, 28)

            Dim PMsgHandle As GCHandle, PBufferHandle As GCHandle

            PMsgHandle = GCHandle.Alloc(lBytesRemaining, GCHandleType.Pinned)
            PBufferHandle = GCHandle.Alloc(bMsg, GCHandleType.Pinned)

            lTransportStatus = LocalClientSend(lLocalClientId, lBytesRemaining, bMsg)

            PMsgHandle.Free()
            PBufferHandle.Free()

            Dim lBytesReceived As Integer

            PMsgHandle = GCHandle.Alloc(lBytesReceived, GCHandleType.Pinned)
            PBufferHandle = GCHandle.Alloc(bMsgBuffer, GCHandleType.Pinned)

            Do While (lTransportStatus = 0) And (oMsgHeader.Waiting(bMsgBuffer) Or (oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber))
                lBytesReceived = nMsgRecvLength
                lTransportStatus = LocalClientReceive(lLocalClientId, lBytesReceived, bMsgBuffer)
            Loop

            PMsgHandle.Free()
            PBufferHandle.Free()

            If lTransportStatus = 0 Then

                lTransportStatus = oMsgHeader.Status(bMsgBuffer)

                If lTransportStatus = 4 Then
                    oLocalConnectionState = ConnectionState.LicenseFailed
                End If

                dlSystemStartTime = oMsgHeader.SystemStartTime(bMsgBuffer)
                dSystemStartTime = Date.FromFileTime(dlSystemStartTime)
                dSystemTime = Date.FromFileTime(oMsgHeader.SystemTime(bMsgBuffer))

                Return lBytesReceived

            Else
                Return 0
            End If

        Catch oException As Exception
            lTransportStatus = 5
            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' TCP transport. Sends the header, then reads until nMsgRecvLength bytes are held. Messages at
    ''' the front of the buffer that are waiting or carry another serial are skipped, and leftover
    ''' bytes are drained at the end. Returns the count held in bMsgBuffer, or 0 on failure.
    ''' </summary>
    Private Function ProphecyTCPRequest(ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Const sROUTINE_NAME As String = "ProphecyTCPRequest"

        Try

            oRequestMutex.WaitOne()

            ' If the socket has dropped, the timer is fired at once so ManageSocket runs soon.
            ' That callback blocks on the mutex until this request releases it, so this request is
            ' still refused below.
            If oSocket.Connected = False Then
                oConnectionTimer.Change(0, -1)
            End If

            If oLocalConnectionState <> ConnectionState.Connected Then
                lTransportStatus = 5
                Return 0
            End If

            lTransportStatus = 0
            lSocketStatus = 0

            lSerialNumber = lSerialNumber + 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.nMsgId = nMsgId
            oMsgHeader.lSerialNumber = lSerialNumber
            oMsgHeader.lStatus = lRDPClientIPAddress

            ' ReceiveTimeout is in milliseconds. A receive that times out throws a
            ' SocketException, which is handled below.
            oSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, lTimeout)
            oSocket.Send(oMsgHeader.ToByteArray, nMsgRqstLength, SocketFlags.None)

            Dim lBytesReceived As Integer, bMsgFound As Boolean
            lBytesReceived = 0
            bMsgFound = False

            ' Each receive appends after the bytes already held, so a reply split across several
            ' reads is rebuilt in order.
            While lBytesReceived < nMsgRecvLength

                Dim nReceived As Integer = oSocket.Receive(bMsgBuffer, lBytesReceived, nMsgRecvLength - lBytesReceived, SocketFlags.None)
                lBytesReceived += nReceived

                ' Receive returns 0 when the peer closes the connection, so a read of nothing
                ' is treated as a closed link.
                If nReceived = 0 Then
                    lTransportStatus = 5
                    Return 0
                End If

                ' A header is only parsed once at least 28 bytes are held. When bMsgFound becomes
                ' True, later reads are not parsed again and only fill out the reply.
                While (Not bMsgFound) And (lBytesReceived >= 28)
                    Dim nMsgLen As Short

                    bMsgFound = True
                    ' The header's default member gives the length of the message at the front of
                    ' the buffer, which is used to skip it.
                    nMsgLen = oMsgHeader(bMsgBuffer)

                    ' A length of 0 or less ends parsing but leaves bMsgFound True. The outer loop
                    ' then just reads up to nMsgRecvLength.
                    If nMsgLen <= 0 Then
                        Exit While
                    ElseIf oMsgHeader.Waiting(bMsgBuffer) Then
                        bMsgFound = False
                        If lBytesReceived > nMsgLen Then Array.Copy(bMsgBuffer, nMsgLen, bMsgBuffer, 0, lBytesReceived - nMsgLen)
                        lBytesReceived -= nMsgLen
                    ElseIf oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber Then
                        bMsgFound = False
                        If lBytesReceived > nMsgLen Then Array.Copy(bMsgBuffer, nMsgLen, bMsgBuffer, 0, lBytesReceived - nMsgLen)
                        lBytesReceived -= nMsgLen
                    Else
                        ' A matched reply shorter than expected lowers the target. Example:
                        ' expecting 100 with a length of 60 means the loop stops once 60 bytes are
                        ' held.
                        If nMsgRecvLength > nMsgLen Then nMsgRecvLength = nMsgLen
                    End If

                End While

            End While

            ' Available is converted to a Boolean, so the loop runs while any bytes are pending.
            ' They are read into bClearBuffer and thrown away, so the next request starts at a
            ' message boundary.
            While oSocket.Available
                oSocket.Receive(bClearBuffer, 0, ProphecyClearMsgLength, SocketFlags.None)
            End While

            lTransportStatus = oMsgHeader.Status(bMsgBuffer)

            If lTransportStatus = 4 Then
                oLocalConnectionState = ConnectionState.LicenseFailed
            End If

            dlSystemStartTime = oMsgHeader.SystemStartTime(bMsgBuffer)
            dSystemStartTime = Date.FromFileTime(dlSystemStartTime)
            dSystemTime = Date.FromFileTime(oMsgHeader.SystemTime(bMsgBuffer))

            Return lBytesReceived

        Catch oSocketException As SocketException

            ' A timeout or other socket error leaves the state alone unless the socket reports it
            ' is disconnected. The error code stays in lSocketStatus.
            lSocketStatus = oSocketException.ErrorCode

            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
                LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Socket Exception: " & oSocketException.NativeErrorCode & ", Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)
                LocalLogStraightToRoot("    Socket Exception, Error Code: " + oSocketException.ErrorCode.ToString + ", Native Error Code: " + oSocketException.NativeErrorCode.ToString)
                LocalLogStraightToRoot("    Message: " + oSocketException.Message)
            End If

            Return 0

        Catch oException As Exception

            lTransportStatus = 5

            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' TCP version of the caller-buffer request. The header is copied over the first 28 bytes of
    ''' bMsg, and nMsgRqstLength bytes of that array are sent. Reply handling is the same as in the
    ''' header-only overload.
    ''' </summary>
    Private Function ProphecyTCPRequest(ByVal bMsg() As Byte, ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        Const sROUTINE_NAME As String = "ProphecyTCPRequest"

        Try

            oRequestMutex.WaitOne()

            If oSocket.Connected = False Then
                oConnectionTimer.Change(0, -1)
            End If

            If oLocalConnectionState <> ConnectionState.Connected Then
                lTransportStatus = 5
                Return 0
            End If

            lTransportStatus = 0
            lSocketStatus = 0

            lSerialNumber = lSerialNumber + 1

            oMsgHeader.nMsgLength = nMsgRqstLength
            oMsgHeader.nMsgId = nMsgId
            oMsgHeader.lSerialNumber = lSerialNumber
            oMsgHeader.lStatus = lRDPClientIPAddress

            Array.Copy(oMsgHeader.ToByteArray, 0, bMsg, 0, 28)

            oSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, lTimeout)
            ' Sends from the caller's array, not from a fresh header array, so the payload after
            ' the header goes out too.
            oSocket.Send(bMsg, nMsgRqstLength, SocketFlags.None)

            Dim lBytesReceived As Integer, bMsgFound As Boolean
            lBytesReceived = 0
            bMsgFound = False

            While lBytesReceived < nMsgRecvLength

                Dim nReceived As Integer = oSocket.Receive(bMsgBuffer, lBytesReceived, nMsgRecvLength - lBytesReceived, SocketFlags.None)
                lBytesReceived += nReceived

                If nReceived = 0 Then
                    lTransportStatus = 5
                    Return 0
                End If

                While (Not bMsgFound) And (lBytesReceived >= 28)
                    Dim nMsgLen As Short

                    bMsgFound = True
                    nMsgLen = oMsgHeader(bMsgBuffer)

                    If nMsgLen <= 0 Then
                        Exit While
                    ElseIf oMsgHeader.Waiting(bMsgBuffer) Then
                        bMsgFound = False
                        If lBytesReceived > nMsgLen Then Array.Copy(bMsgBuffer, nMsgLen, bMsgBuffer, 0, lBytesReceived - nMsgLen)
                        lBytesReceived -= nMsgLen
                    ElseIf oMsgHeader.SerialNumber(bMsgBuffer) <> lSerialNumber Then
                        bMsgFound = False
                        If lBytesReceived > nMsgLen Then Array.Copy(bMsgBuffer, nMsgLen, bMsgBuffer, 0, lBytesReceived - nMsgLen)
                        lBytesReceived -= nMsgLen
                    Else
                        If nMsgRecvLength > nMsgLen Then nMsgRecvLength = nMsgLen
                    End If

                End While

            End While

            While oSocket.Available
                oSocket.Receive(bClearBuffer, 0, ProphecyClearMsgLength, SocketFlags.None)
            End While

            lTransportStatus = oMsgHeader.Status(bMsgBuffer)

            If lTransportStatus = 4 Then
                oLocalConnectionState = ConnectionState.LicenseFailed
            End If

            dlSystemStartTime = oMsgHeader.SystemStartTime(bMsgBuffer)
            dSystemStartTime = Date.FromFileTime(dlSystemStartTime)
            dSystemTime = Date.FromFileTime(oMsgHeader.SystemTime(bMsgBuffer))

            Return lBytesReceived

        Catch oSocketException As SocketException

            lSocketStatus = oSocketException.ErrorCode

            If Not oSocket.Connected Then
                oLocalConnectionState = ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
                LocalLogStraightToRoot(sROUTINE_NAME + " (" + sServerIPAddress + ", " + oLicType.ToString + ") - Connection State Set to " + oConnectionState.ToString + sRDPClientIPAddress)
                LocalLogStraightToRoot("    Socket Exception, Error Code: " + oSocketException.ErrorCode.ToString + ", Native Error Code: " + oSocketException.NativeErrorCode.ToString)
                LocalLogStraightToRoot("    Message: " + oSocketException.Message)
            End If

            Return 0

        Catch oException As Exception

            lTransportStatus = 5

            Return 0

        Finally
            oRequestMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Picks the transport. bLocalHost selects the local client calls, and otherwise the TCP socket
    ''' is used.
    ''' </summary>
    Private Function ProphecyRequest(ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        If bLocalHost Then
            Return ProphecyLocalRequest(oMsgHeader, nMsgRqstLength, nMsgRecvLength, nMsgId, lTimeout)
        Else
            Return ProphecyTCPRequest(oMsgHeader, nMsgRqstLength, nMsgRecvLength, nMsgId, lTimeout)
        End If
    End Function

    ''' <summary>
    ''' Dispatch for requests that carry a caller-built message body.
    ''' </summary>
    Private Function ProphecyRequest(ByVal bMsg() As Byte, ByVal oMsgHeader As ProphecyHeader, ByVal nMsgRqstLength As Short, ByVal nMsgRecvLength As Short, ByVal nMsgId As Short, ByVal lTimeout As Integer) As Integer
        If bLocalHost Then
            Return ProphecyLocalRequest(bMsg, oMsgHeader, nMsgRqstLength, nMsgRecvLength, nMsgId, lTimeout)
        Else
            Return ProphecyTCPRequest(bMsg, oMsgHeader, nMsgRqstLength, nMsgRecvLength, nMsgId, lTimeout)
        End If
    End Function


End Class
