' Reads tag ids and tag values from a server, writes one raw value, and closes the connection.
' Each request method builds one message object and fills it with tag ids or zero-terminated ASCII
' names. It sends the message through ProphecyRequest with explicit request and reply byte
' lengths, then decodes the reply from the shared bMsgBuffer. Results go into shared fields:
' lFunctionStatus and lFunctionNativeStatus for the whole call, and lCompoundState and
' lCompoundNativeState for each tag in the array overloads. Array overloads split their input into
' batches small enough that every byte length fits an Int16. Each request method calls
' ClearFunctionStatus before it sets any status.
#Region " Imports "

Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

#End Region

Partial Friend Class Prophecy

#Region " Private Declarations "

    ' Comms Constants

    ' Comms variables

    ' Message Buffer

#End Region

    ''' <summary>
    ''' Closes the connection in one of two ways. A local host connection is closed through
    ''' LocalClientDisconnect and needs no socket work. Any other connection tears down the socket
    ''' while holding oRequestMutex.
    ''' </summary>
    Public Sub Shutdown()
        If bLocalHost Then
            oLocalConnectionState = Prophecy.ConnectionState.Disconnected
            ' oConnectionState is copied from the local state before logging because the log line
            ' reads oConnectionState, not oLocalConnectionState.
            oConnectionState = oLocalConnectionState
            LocalLogStraightToRoot("Shutdown (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)
            LocalClientDisconnect(lLocalClientId)
            ' Passing -1 for both due time and period is Timeout.Infinite, which stops the local
            ' timer from firing again.
            oLocalConnectionTimer.Change(-1, -1)
        Else
            Try
                ' The mutex is held while status, socket and timer are reset, and it is released
                ' in Finally so an exception cannot leave it held.
                oRequestMutex.WaitOne()
                ClearFunctionStatus()
                lSocketStatus = 0
                oLocalConnectionState = Prophecy.ConnectionState.Disconnected
                oConnectionState = oLocalConnectionState
                LocalLogStraightToRoot("Shutdown (" & sServerIPAddress & ", " & oLicType.ToString & ") - Connection State Set to " & oConnectionState.ToString & sRDPClientIPAddress)
                ' The Nothing check lets a second Shutdown, after the socket is already cleared,
                ' skip the socket teardown.
                If Not oSocket Is Nothing Then
                    Try
                        ' Socket.Shutdown throws when the socket is not connected; the empty Catch
                        ' lets Close still run in that case.
                        oSocket.Shutdown(SocketShutdown.Both)
                    Catch
                    End Try
                    oSocket.Close()
                    ' Clearing the reference is what the Nothing check above relies on.
                    oSocket = Nothing
                End If
                ' Stops the remote connection timer in the same way as the local one, with
                ' Timeout.Infinite for both arguments.
                oConnectionTimer.Change(-1, -1)
            Catch
            Finally
                oRequestMutex.ReleaseMutex()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends a header-only message and returns the shared dSystemTime field once the request
    ''' reports success.
    ''' </summary>
    Public Function GetServerTime() As Date
        ' Declarations
        Dim oMsg As ProphecyHeader
        ClearFunctionStatus()
        ' Create the message
        oMsg = New ProphecyHeader
        If ProphecyRequest(oMsg, 28, 28, 0, 5000) > 0 Then
            Return dSystemTime
        End If
        ' Nothing for a Date is its default value, midnight of 1 January year 1, so a failed
        ' request returns that value rather than a null.
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the server id for one tag name. The tag's own status replaces a compound error in
    ''' lFunctionStatus.
    ''' </summary>
    Public Function GetTagId(ByVal sTagName As String) As Int32
        ' Declarations
        Dim lTagId As Int32
        Dim lByte As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim bNameBuffer() As Byte
        ' The buffer holds ProphecyTagNameLength bytes. The name is cut to one byte less than
        ' that, so the encoded bytes always fit.
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        ClearFunctionStatus()
        Dim oMsg As New ProphecyTagId(1)
        ' Create the message
        nRqstLength = 82
        nRecvLength = 42
        ' A Nothing name is sent as an empty name, with only the terminating zero in the first
        ' byte.
        If sTagName Is Nothing Then
            ' Set the message length 
            oMsg.bTagName(0, 0) = 0
        Else
            ' Trunc the string
            If sTagName.Length >= ProphecyTagNameLength Then
                ' The name is cut to ProphecyTagNameLength - 1 characters so the terminating zero,
                ' written at index Length, still lies inside the name field.
                sTagName = Left(sTagName, ProphecyTagNameLength - 1)
            End If
            ' Convert the name to byte format
            Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, bNameBuffer, 0)
            ' Set the tag name
            For lByte = 0 To sTagName.Length - 1
                ' ASCII encoding gives one byte per character, with non-ASCII characters replaced
                ' by '?'. That keeps the byte count equal to the string length used by this loop.
                oMsg.bTagName(0, lByte) = bNameBuffer(lByte)
            Next
            ' After the loop lByte equals the name length, so the zero lands right after the last
            ' character. For an empty string the loop body never runs and the zero goes to index
            ' 0.
            oMsg.bTagName(0, lByte) = 0
        End If
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyTagIdRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
            ' The id is read from the reply even when the tag status is nonzero. -1 is returned
            ' only when the request itself fails.
            Return oMsg.TagId(bMsgBuffer, 0)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Looks up ids for many names. Each name maps to the same index in lTagId and lCompoundState.
    ''' The return value is the number of names in batches whose request succeeded.
    ''' </summary>
    Public Function GetTagId(ByVal sTagName() As String, ByVal lTagId() As Int32) As Int32
        ' Declarations
        Dim I, J As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim nQuantity As Int16
        Dim nSuccesses As Int16
        Dim nByte As Int16
        Dim bNameBuffer() As Byte
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        Dim oMsg As New ProphecyTagId
        ' 681 is the largest batch whose request size fits an Int16: 34 + 681 * 48 =
        ' 32722, while 682 names would give 32770 and overflow.
        Const nMaximumTagIdPerRequest As Int16 = 681
        ' Only the shorter of the two arrays decides the count; extra entries in the longer array
        ' are neither sent nor written.
        nQuantity = IIf(lTagId.Length > sTagName.Length, sTagName.Length, lTagId.Length)
        ' The count is passed on because lCompoundState is written at every index from 0 to
        ' nQuantity - 1 below.
        ClearFunctionStatus(nQuantity)
        ' Create the message
        For I = 0 To nQuantity - 1
            ' Quantity is set only when a batch starts, to the smaller of the remaining count and
            ' the cap. For 700 names the first batch declares 681 and the second, starting at I =
            ' 681, declares 19.
            If nByte = 0 Then oMsg.Quantity = IIf(nQuantity - I > nMaximumTagIdPerRequest, nMaximumTagIdPerRequest, nQuantity - I)
            ' nByte is the number of names in the current batch, so nByte - 1 is the slot being
            ' filled.
            nByte += 1
            If sTagName(I) Is Nothing Then
                ' Set the message length 
                oMsg.bTagName(nByte - 1, 0) = 0
            Else
                ' Trunc the string
                If sTagName(I).Length >= ProphecyTagNameLength Then
                    ' Assigning to sTagName(I) changes the caller's array element, because a ByVal
                    ' array parameter still refers to the caller's array.
                    sTagName(I) = Left(sTagName(I), ProphecyTagNameLength - 1)
                End If
                ' Convert the name to byte format
                Encoding.ASCII.GetBytes(sTagName(I), 0, sTagName(I).Length, bNameBuffer, 0)
                ' Set the tag name
                For J = 0 To sTagName(I).Length - 1
                    oMsg.bTagName(nByte - 1, J) = bNameBuffer(J)
                Next
                oMsg.bTagName(nByte - 1, J) = 0
            End If
            ' Check if reached maximum or end
            If nByte = nMaximumTagIdPerRequest Or I = nQuantity - 1 Then
                ' Calculate the message size
                nRqstLength = 34 + (nByte * ProphecyTagNameLength)
                ' The reply holds 34 bytes plus 8 per name, so a full batch of 681 expects 34 +
                ' 681 * 8 = 5482 bytes.
                nRecvLength = 34 + (nByte * 8)
                ' Send the request to the server
                If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyTagIdRequest, 5000) > 0 Then
                    ' Retrieve function status
                    If lFunctionStatus = 0 Then lFunctionStatus = oMsg.Status(bMsgBuffer)
                    ' Retrieve data
                    For J = 0 To nByte - 1
                        ' Retrieve data
                        lTagId(I - nByte + 1 + J) = oMsg.TagId(bMsgBuffer, J)
                        ' I - nByte + 1 + J maps batch slot J back to the caller's index. With 700
                        ' names, the second batch flushes at I = 699 with nByte = 19, so slot 0
                        ' goes to index 681.
                        lCompoundState(I - nByte + 1 + J) = oMsg.TagStatus(bMsgBuffer, J)
                    Next
                    ' Increment successes
                    nSuccesses += nByte
                End If
                ' nByte is reset whether or not the request succeeded. A failed batch leaves its
                ' output slots unchanged and is not counted in nSuccesses.
                nByte = 0
            End If
        Next
        ' lFunctionStatus is written only while it is still 0, so it keeps the first nonzero
        ' status returned by any batch.
        Return nSuccesses
    End Function

    ''' <summary>
    ''' Reads one tag's 4-byte DoubleInteger raw value by id.
    ''' </summary>
    Public Function GetRawTagValue(ByVal lTagId As Int32) As Int32
        ' Declarations
        Dim lDoubleIntegerTagValue As Int32
        Dim nRecvLength, nRqstLength As Int16
        ClearFunctionStatus()
        Dim oMsg As New ProphecyGetTagValue(1)
        ' Create the message
        nRqstLength = 44
        ' Both sizes are 34 + 10, the array overload's formula for a single tag.
        nRecvLength = 44
        oMsg.lTagId(0) = lTagId
        oMsg.nDataType(0) = UHMI.Tag.DataType.DoubleInteger
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = 4
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetRawTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            ' On a compound error, a tag that still reports a nonzero size turns the call status
            ' into 9 and keeps its own status in lFunctionNativeStatus. Otherwise the tag status
            ' becomes the call status.
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            ' The value is decoded whatever the status, so callers must check lFunctionStatus to
            ' know whether it is meaningful.
            lDoubleIntegerTagValue = oMsg.DoubleIntegerTagValue(bMsgBuffer, 0)
        End If
        ' The local is never set when the request fails, so the method then returns 0, which looks
        ' the same as a real zero value.
        Return lDoubleIntegerTagValue
    End Function

    ''' <summary>
    ''' Same read as the id overload, but the server resolves the tag from its name.
    ''' </summary>
    Public Function GetRawTagValue(ByVal sTagName As String) As Int32
        ' Declarations
        Dim lDoubleIntegerTagValue As Int32
        Dim lByte As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim bNameBuffer() As Byte
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        ClearFunctionStatus()
        Dim oMsg As New ProphecyGetNamedTagValue(1)
        ' Create the message
        nRqstLength = 88
        ' The request is 34 + 54, the named batch formula for one tag. The reply is 34 + 10, the
        ' same as the id form.
        nRecvLength = 44
        If sTagName Is Nothing Then
            ' Set the message length 
            oMsg.bTagName(0, 0) = 0
        Else
            ' Trunc the string
            If sTagName.Length >= ProphecyTagNameLength Then
                sTagName = Left(sTagName, ProphecyTagNameLength - 1)
            End If
            ' Convert the name to byte format
            Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, bNameBuffer, 0)
            ' Set the tag name
            For lByte = 0 To sTagName.Length - 1
                oMsg.bTagName(0, lByte) = bNameBuffer(lByte)
            Next
            oMsg.bTagName(0, lByte) = 0
        End If
        ' Type, offset and size match the id overload, so both forms decode the reply the same
        ' way.
        oMsg.nDataType(0) = UHMI.Tag.DataType.DoubleInteger
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = 4
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetNamedRawTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            lDoubleIntegerTagValue = oMsg.DoubleIntegerTagValue(bMsgBuffer, 0)
        End If
        ' Returns 0 when the request fails, as the id overload does.
        Return lDoubleIntegerTagValue
    End Function

    ''' <summary>
    ''' Reads raw 4-byte values for many ids in batches. Each id's value and status land at its own
    ''' index in lTagValue and lCompoundState. The return value counts tags in successful batches.
    ''' </summary>
    Public Function GetRawTagValue(ByVal lTagId() As Int32, ByVal lTagValue() As Int32) As Int32
        ' Declarations
        Dim I, J As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim nQuantity As Int16
        Dim nSuccesses As Int16
        Dim nByte As Int16
        Dim oMsg As New ProphecyGetTagValue
        ' 3273 is the largest batch whose sizes fit an Int16: 34 + 3273 * 10 = 32764, while 3274
        ' would give 32774.
        Dim nMaximumGetTagValuePerRequest As Int16 = 3273
        ' The shorter of the id and value arrays sets how many tags are read.
        nQuantity = IIf(lTagId.Length > lTagValue.Length, lTagValue.Length, lTagId.Length)
        ClearFunctionStatus(nQuantity)
        ' Create the message
        For I = 0 To nQuantity - 1
            If nByte = 0 Then oMsg.Quantity = IIf(nQuantity - I > nMaximumGetTagValuePerRequest, nMaximumGetTagValuePerRequest, nQuantity - I)
            nByte += 1
            oMsg.lTagId(nByte - 1) = lTagId(I)
            oMsg.nDataType(nByte - 1) = UHMI.Tag.DataType.DoubleInteger
            oMsg.nOffset(nByte - 1) = 0
            oMsg.nSize(nByte - 1) = 4
            ' Check if reached maximum or end
            If nByte = nMaximumGetTagValuePerRequest Or I = nQuantity - 1 Then
                ' Calculate the message size
                nRqstLength = 34 + (nByte * 10)
                ' Request and reply use the same per-tag size here, 10 bytes after a 34-byte
                ' header.
                nRecvLength = 34 + (nByte * 10)
                ' Send the request to the server
                If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetRawTagValueRequest, 5000) > 0 Then
                    ' Retrieve function status
                    If lFunctionStatus = 0 Then lFunctionStatus = oMsg.Status(bMsgBuffer)
                    ' Retrieve data
                    For J = 0 To nByte - 1
                        ' Values are copied back to the caller's positions using the same index
                        ' mapping as in GetTagId.
                        lTagValue(I - nByte + 1 + J) = oMsg.DoubleIntegerTagValue(bMsgBuffer, J)
                        lCompoundState(I - nByte + 1 + J) = oMsg.TagStatus(bMsgBuffer, J)
                        ' A tag with a nonzero status and a nonzero size keeps its status in
                        ' lCompoundNativeState and is marked 9. For example, status 5 with size 4
                        ' becomes native 5 and state 9. A nonzero status with size 0 stays as it
                        ' is.
                        If lCompoundState(I - nByte + 1 + J) <> 0 And oMsg.TagSize(bMsgBuffer, J) > 0 Then
                            lCompoundNativeState(I - nByte + 1 + J) = lCompoundState(I - nByte + 1 + J)
                            lCompoundState(I - nByte + 1 + J) = 9
                        End If
                    Next
                    ' Increment successes
                    nSuccesses += nByte
                End If
                ' Starting a new batch here also makes the next iteration set Quantity again.
                nByte = 0
            End If
        Next
        ' lFunctionStatus holds only the first nonzero batch status, while each tag's detail stays
        ' in lCompoundState.
        Return nSuccesses
    End Function

    ''' <summary>
    ''' Reads raw values for many tag names in batches, using the same index mapping and status
    ''' rules as the id array overload.
    ''' </summary>
    Public Function GetRawTagValue(ByVal sTagName() As String, ByVal lTagValue() As Int32) As Int32
        ' Declarations
        Dim I, J As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim nQuantity As Int16
        Dim nSuccesses As Int16
        Dim nByte As Int16
        Dim bNameBuffer() As Byte
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        Dim oMsg As New ProphecyGetNamedTagValue
        ' 606 is the largest batch whose request size fits an Int16: 34 + 606 * 54 = 32758, while
        ' 607 names would give 32812 and overflow.
        Dim nMaximumGetTagValuePerRequest As Int16 = 606
        ' The shorter of the name and value arrays sets how many tags are read.
        nQuantity = IIf(lTagValue.Length > sTagName.Length, sTagName.Length, lTagValue.Length)
        ClearFunctionStatus(nQuantity)
        ' Create the message
        For I = 0 To nQuantity - 1
            If nByte = 0 Then oMsg.Quantity = IIf(nQuantity - I > nMaximumGetTagValuePerRequest, nMaximumGetTagValuePerRequest, nQuantity - I)
            nByte += 1
            If sTagName(I) Is Nothing Then
                ' Set the message length 
                oMsg.bTagName(nByte - 1, 0) = 0
            Else
                ' Trunc the string
                If sTagName(I).Length >= ProphecyTagNameLength Then
                    ' The truncated name is written back into the caller's sTagName array.
                    sTagName(I) = Left(sTagName(I), ProphecyTagNameLength - 1)
                End If
                ' Convert the name to byte format
                Encoding.ASCII.GetBytes(sTagName(I), 0, sTagName(I).Length, bNameBuffer, 0)
                ' Set the tag name
                For J = 0 To sTagName(I).Length - 1
                    oMsg.bTagName(nByte - 1, J) = bNameBuffer(J)
                Next
                oMsg.bTagName(nByte - 1, J) = 0
            End If
            ' Each slot asks for a 4-byte DoubleInteger at offset 0, as in the single-name form.
            oMsg.nDataType(nByte - 1) = UHMI.Tag.DataType.DoubleInteger
            oMsg.nOffset(nByte - 1) = 0
            oMsg.nSize(nByte - 1) = 4
            ' Check if reached maximum or end
            If nByte = nMaximumGetTagValuePerRequest Or I = nQuantity - 1 Then
                ' Calculate the message size
                nRqstLength = 34 + (nByte * 54)
                ' The reply per tag is 10 bytes, as in the id form, so a full batch of 606 expects
                ' 34 + 606 * 10 = 6094 bytes.
                nRecvLength = 34 + (nByte * 10)
                ' Send the request to the server
                If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetNamedRawTagValueRequest, 5000) > 0 Then
                    ' Retrieve function status
                    If lFunctionStatus = 0 Then lFunctionStatus = oMsg.Status(bMsgBuffer)
                    ' Retrieve data
                    For J = 0 To nByte - 1
                        lTagValue(I - nByte + 1 + J) = oMsg.DoubleIntegerTagValue(bMsgBuffer, J)
                        lCompoundState(I - nByte + 1 + J) = oMsg.TagStatus(bMsgBuffer, J)
                        If lCompoundState(I - nByte + 1 + J) <> 0 And oMsg.TagSize(bMsgBuffer, J) > 0 Then
                            lCompoundNativeState(I - nByte + 1 + J) = lCompoundState(I - nByte + 1 + J)
                            ' Same remapping as the id overload: the status is moved to
                            ' lCompoundNativeState and replaced by 9 when the tag reports a size.
                            lCompoundState(I - nByte + 1 + J) = 9
                        End If
                    Next
                    ' Increment successes
                    nSuccesses += nByte
                End If
                nByte = 0
            End If
        Next
        ' Returns the count of names in batches whose request succeeded.
        Return nSuccesses
    End Function

    ''' <summary>
    ''' Reads one tag's value as an 8-byte DoubleFloatingPoint through the scaled-value request.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal lTagId As Int32) As Double
        ' Declarations
        Dim fdFloatingPointTagValue As Double
        Dim nRecvLength, nRqstLength As Int16
        ClearFunctionStatus()
        Dim oMsg As New ProphecyGetTagValue(1)
        ' Create the message
        nRqstLength = 44
        ' The request is 34 + 10. The reply is 34 + 14, four bytes longer than the raw read
        ' because the value is 8 bytes instead of 4.
        nRecvLength = 48
        oMsg.lTagId(0) = lTagId
        oMsg.nDataType(0) = UHMI.Tag.DataType.DoubleFloatingPoint
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = 8
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetScaledTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            ' The double is decoded even when the status is nonzero.
            fdFloatingPointTagValue = oMsg.DoubleFloatingPointTagValue(bMsgBuffer, 0)
        End If
        ' Returns 0.0 when the request fails, because the local is never assigned.
        Return fdFloatingPointTagValue
    End Function

    ''' <summary>
    ''' Scaled read by name. Status handling and the 0.0 return on failure match the id overload.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal sTagName As String) As Double
        ' Declarations
        Dim fdFloatingPointTagValue As Double
        Dim lByte As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim bNameBuffer() As Byte
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        ClearFunctionStatus()
        Dim oMsg As New ProphecyGetNamedTagValue(1)
        ' Create the message
        nRqstLength = 88
        ' The request is 34 + 54 for one name. The reply is 34 + 14 for one 8-byte value.
        nRecvLength = 48
        If sTagName Is Nothing Then
            ' Set the message length 
            oMsg.bTagName(0, 0) = 0
        Else
            ' Trunc the string
            If sTagName.Length >= ProphecyTagNameLength Then
                sTagName = Left(sTagName, ProphecyTagNameLength - 1)
            End If
            ' Convert the name to byte format
            Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, bNameBuffer, 0)
            ' Set the tag name
            For lByte = 0 To sTagName.Length - 1
                oMsg.bTagName(0, lByte) = bNameBuffer(lByte)
            Next
            oMsg.bTagName(0, lByte) = 0
        End If
        oMsg.nDataType(0) = UHMI.Tag.DataType.DoubleFloatingPoint
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = 8
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetNamedScaledTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            fdFloatingPointTagValue = oMsg.DoubleFloatingPointTagValue(bMsgBuffer, 0)
        End If
        Return fdFloatingPointTagValue
    End Function

    ''' <summary>
    ''' Reads scaled 8-byte values for many ids in batches, with the same index mapping and status
    ''' remapping as the raw overloads.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal lTagId() As Int32, ByVal fdTagValue() As Double) As Int32
        ' Declarations
        Dim I, J As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim nQuantity As Int16
        Dim nSuccesses As Int16
        Dim nByte As Int16
        Dim oMsg As New ProphecyGetTagValue
        ' The reply, not the request, limits this cap: 34 + 2338 * 14 = 32766 fits an Int16, while
        ' 2339 would give 32780.
        Dim nMaximumGetTagValuePerRequest As Int16 = 2338
        nQuantity = IIf(lTagId.Length > fdTagValue.Length, fdTagValue.Length, lTagId.Length)
        ClearFunctionStatus(nQuantity)
        ' Create the message
        For I = 0 To nQuantity - 1
            If nByte = 0 Then oMsg.Quantity = IIf(nQuantity - I > nMaximumGetTagValuePerRequest, nMaximumGetTagValuePerRequest, nQuantity - I)
            nByte += 1
            oMsg.lTagId(nByte - 1) = lTagId(I)
            oMsg.nDataType(nByte - 1) = UHMI.Tag.DataType.DoubleFloatingPoint
            oMsg.nOffset(nByte - 1) = 0
            oMsg.nSize(nByte - 1) = 8
            ' Check if reached maximum or end
            If nByte = nMaximumGetTagValuePerRequest Or I = nQuantity - 1 Then
                ' Calculate the message size
                nRqstLength = 34 + (nByte * 10)
                ' The reply per tag is 14 bytes because each value is 8 bytes instead of the raw
                ' read's 4.
                nRecvLength = 34 + (nByte * 14)
                ' Send the request to the server
                If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetScaledTagValueRequest, 5000) > 0 Then
                    ' Retrieve function status
                    If lFunctionStatus = 0 Then lFunctionStatus = oMsg.Status(bMsgBuffer)
                    ' Retrieve data
                    For J = 0 To nByte - 1
                        ' Each decoded double is stored at the caller's index computed from the
                        ' batch position.
                        fdTagValue(I - nByte + 1 + J) = oMsg.DoubleFloatingPointTagValue(bMsgBuffer, J)
                        lCompoundState(I - nByte + 1 + J) = oMsg.TagStatus(bMsgBuffer, J)
                        ' Tags with a nonzero status and a nonzero size are remapped to state 9,
                        ' and their own status is kept in lCompoundNativeState.
                        If lCompoundState(I - nByte + 1 + J) <> 0 And oMsg.TagSize(bMsgBuffer, J) > 0 Then
                            lCompoundNativeState(I - nByte + 1 + J) = lCompoundState(I - nByte + 1 + J)
                            lCompoundState(I - nByte + 1 + J) = 9
                        End If
                    Next
                    ' Increment successes
                    nSuccesses += nByte
                End If
                nByte = 0
            End If
        Next
        ' Returns the count of tags in batches whose request succeeded.
        Return nSuccesses
    End Function

    ''' <summary>
    ''' Reads scaled values by name in batches. The name handling matches the raw named array
    ''' overload.
    ''' </summary>
    Public Function GetScaledTagValue(ByVal sTagName() As String, ByVal fdTagValue() As Double) As Int32
        ' Declarations
        Dim I, J As Int16
        Dim nRecvLength, nRqstLength As Int16
        Dim nQuantity As Int16
        Dim nSuccesses As Int16
        Dim nByte As Int16
        Dim bNameBuffer() As Byte
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        Dim oMsg As New ProphecyGetNamedTagValue
        ' The cap equals the raw named one because the 54-byte request entries limit both. The
        ' reply for 606 tags is only 34 + 606 * 14 = 8518 bytes.
        Dim nMaximumGetTagValuePerRequest As Int16 = 606
        nQuantity = IIf(fdTagValue.Length > sTagName.Length, sTagName.Length, fdTagValue.Length)
        ClearFunctionStatus(nQuantity)
        ' Create the message
        For I = 0 To nQuantity - 1
            If nByte = 0 Then oMsg.Quantity = IIf(nQuantity - I > nMaximumGetTagValuePerRequest, nMaximumGetTagValuePerRequest, nQuantity - I)
            nByte += 1
            If sTagName(I) Is Nothing Then
                ' Set the message length 
                oMsg.bTagName(nByte - 1, 0) = 0
            Else
                ' Trunc the string
                If sTagName(I).Length >= ProphecyTagNameLength Then
                    ' The truncated name is written back into the caller's array.
                    sTagName(I) = Left(sTagName(I), ProphecyTagNameLength - 1)
                End If
                ' Convert the name to byte format
                Encoding.ASCII.GetBytes(sTagName(I), 0, sTagName(I).Length, bNameBuffer, 0)
                ' Set the tag name
                For J = 0 To sTagName(I).Length - 1
                    oMsg.bTagName(nByte - 1, J) = bNameBuffer(J)
                Next
                oMsg.bTagName(nByte - 1, J) = 0
            End If
            oMsg.nDataType(nByte - 1) = UHMI.Tag.DataType.DoubleFloatingPoint
            oMsg.nOffset(nByte - 1) = 0
            oMsg.nSize(nByte - 1) = 8
            ' Check if reached maximum or end
            If nByte = nMaximumGetTagValuePerRequest Or I = nQuantity - 1 Then
                ' Calculate the message size
                nRqstLength = 34 + (nByte * 54)
                ' The request uses 54 bytes per name, and the reply uses 14 bytes per 8-byte
                ' value.
                nRecvLength = 34 + (nByte * 14)
                ' Send the request to the server
                If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetNamedScaledTagValueRequest, 5000) > 0 Then
                    ' Retrieve function status
                    If lFunctionStatus = 0 Then lFunctionStatus = oMsg.Status(bMsgBuffer)
                    ' Retrieve data
                    For J = 0 To nByte - 1
                        ' Values land at the same caller index as their names.
                        fdTagValue(I - nByte + 1 + J) = oMsg.DoubleFloatingPointTagValue(bMsgBuffer, J)
                        lCompoundState(I - nByte + 1 + J) = oMsg.TagStatus(bMsgBuffer, J)
                        If lCompoundState(I - nByte + 1 + J) <> 0 And oMsg.TagSize(bMsgBuffer, J) > 0 Then
                            lCompoundNativeState(I - nByte + 1 + J) = lCompoundState(I - nByte + 1 + J)
                            lCompoundState(I - nByte + 1 + J) = 9
                        End If
                    Next
                    ' Increment successes
                    nSuccesses += nByte
                End If
                ' Resets for the next batch whether or not this one succeeded.
                nByte = 0
            End If
        Next
        ' lFunctionStatus keeps the first nonzero batch status.
        Return nSuccesses
    End Function

    ''' <summary>
    ''' Reads up to lLength bytes of a tag's character value, starting at offset 0.
    ''' </summary>
    Public Function GetCharTagValue(ByVal lTagId As Int32, ByVal lLength As Int32) As Byte()
        Dim nRecvLength, nRqstLength As Int16
        ' The cap keeps nRecvLength within an Int16: 40 + 32727 = 32767, so any larger length would
        ' overflow it.
        Dim nMaximum As Int16 = 32727
        ' Lengths above the cap are cut to 32727, so one call never returns more than that.
        lLength = IIf(lLength > nMaximum, nMaximum, lLength)
        ClearFunctionStatus()
        Dim oMsg As New ProphecyGetCharTagValue(1)
        ' Create the message
        nRqstLength = 42
        ' The reply size grows with the requested length, on top of a fixed 40 bytes.
        nRecvLength = 40 + lLength
        oMsg.lTagId(0) = lTagId
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = lLength
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetCharTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            ' The bytes are returned even when the status is nonzero. Nothing is returned only
            ' when the request fails.
            Return oMsg.CharValue(bMsgBuffer, 0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same character read as the id overload, but the tag is named; length capping and status
    ''' handling match.
    ''' </summary>
    Public Function GetCharTagValue(ByVal sTagName As String, ByVal lLength As Int32) As Byte()
        Dim nRecvLength, nRqstLength As Int16
        Dim bNameBuffer() As Byte
        ' Same cap as the id overload, for the same Int16 reply length.
        Dim nMaximum As Int16 = 32727
        lLength = IIf(lLength > nMaximum, nMaximum, lLength)
        ClearFunctionStatus()
        ReDim bNameBuffer(ProphecyTagNameLength - 1)
        Dim oMsg As New ProphecyGetNamedCharTagValue(1)
        ' Create the message
        nRqstLength = 86
        ' The request size is fixed at 86, and the reply is 40 plus the capped length.
        nRecvLength = 40 + lLength
        If sTagName Is Nothing Then
            ' Set the message length 
            oMsg.bTagName(0, 0) = 0
        Else
            ' Trunc the string
            If sTagName.Length >= ProphecyTagNameLength Then
                sTagName = Left(sTagName, ProphecyTagNameLength - 1)
            End If
            ' Convert the name to byte format
            Dim lByte As Int16
            Encoding.ASCII.GetBytes(sTagName, 0, sTagName.Length, bNameBuffer, 0)
            ' Set the tag name
            For lByte = 0 To sTagName.Length - 1
                oMsg.bTagName(0, lByte) = bNameBuffer(lByte)
            Next
            ' After the loop lByte equals the name length, so the zero terminator follows the last
            ' character.
            oMsg.bTagName(0, lByte) = 0
        End If
        oMsg.nOffset(0) = 0
        ' The requested size is the capped length, matching the reply size computed above.
        oMsg.nSize(0) = lLength
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecyGetNamedCharTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
            ' Returns the decoded bytes regardless of status, or Nothing below when the request
            ' fails.
            Return oMsg.CharValue(bMsgBuffer, 0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one 4-byte DoubleInteger raw value to a tag by id. The outcome shows only through
    ''' lFunctionStatus and lFunctionNativeStatus.
    ''' </summary>
    Public Sub SetRawTagValue(ByVal lTagId As Int32, ByVal lTagValue As Int32)
        ' Declarations
        Dim nRecvLength, nRqstLength As Int16
        ClearFunctionStatus()
        ' The data type goes to the constructor here, not to a per-slot field as in the read
        ' messages.
        Dim oMsg As New ProphecySetTagValue(1, UHMI.Tag.DataType.DoubleInteger)
        ' Create the message
        nRqstLength = 48
        ' The request carries the 4-byte value on top of the id, offset and size. The reply
        ' returns no value.
        nRecvLength = 40
        oMsg.lTagId(0) = lTagId
        oMsg.nOffset(0) = 0
        oMsg.nSize(0) = 4
        ' The value written goes in slot 0, the only slot this message has.
        oMsg.lTagValue(0) = lTagValue
        ' Send the request to the server
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nRqstLength, nRecvLength, ProphecySetRawTagValueRequest, 5000) > 0 Then
            lFunctionStatus = oMsg.Status(bMsgBuffer)
            ' On a compound error the same mapping as the reads applies: status 9 with the native
            ' status saved when the tag reports a size, otherwise the tag status itself.
            If lFunctionStatus = ProphecyCompoundError Then
                If oMsg.TagSize(bMsgBuffer, 0) > 0 Then
                    lFunctionStatus = 9
                    lFunctionNativeStatus = oMsg.TagStatus(bMsgBuffer, 0)
                Else
                    lFunctionStatus = oMsg.TagStatus(bMsgBuffer, 0)
                End If
            End If
        End If
    End Sub

End Class
