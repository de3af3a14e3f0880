Imports System.Text
Imports System.IO

Partial Friend Class Prophecy

#Region " Client Events (Scaled) "

    ''' <summary>
    ''' Registers an event on the server for up to 601 tags. When the server reports status 0 and a
    ''' delegate is given, it stores the delegate and starts polling. Returns the number of tags
    ''' sent, even if the server status is non-zero, or 0 when the request fails.
    ''' </summary>
    Public Function SetClientEventScaled(ByVal lEventId As Integer, _
                                         ByVal sEventExpression As String, _
                                         ByVal sTagName() As String, _
                                         Optional ByVal fEventDelegate As UHMI.ClientEventScaledDelegate = Nothing) As Short

        'Builds command packet header.
        'Sends command packet.
        'Returns tag quantity if successful, else 0.

        Dim bString(ProphecyTagNameLength - 1) As Byte
        Dim nCharIndex As Short
        Dim nTagQuantity As Short
        Dim nTagIndex As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        Const nMaxTagQuantity As Short = 601 'MAX_TAG_IDS

        'Limits tag quantity to server 'MAX' else returns actual quantity;
        nTagQuantity = IIf(sTagName.Length > nMaxTagQuantity, nMaxTagQuantity, sTagName.Length)
        ClearFunctionStatus(nTagQuantity)
        Dim oSetClientEvent As New ProphecySetClientEvent(nTagQuantity)

        oSetClientEvent.lEventId = lEventId

        'Populates event condition, stores in sEventExpression.
        If sEventExpression Is Nothing Then
            oSetClientEvent.bEventExpression(0) = 0
        Else
            ' Cut to 255 characters so the zero terminator written after the text fits the
            ' 256-byte field. A 300-character expression is sent as 255 bytes plus the terminator.
            ' Characters outside ASCII are encoded as '?'.
            If sEventExpression.Length >= ProphecyExpressionLength Then
                sEventExpression = Microsoft.VisualBasic.Left(sEventExpression, ProphecyExpressionLength - 1)
            End If
            Encoding.ASCII.GetBytes(sEventExpression, 0, sEventExpression.Length, oSetClientEvent.bEventExpression, 0)
            oSetClientEvent.bEventExpression(sEventExpression.Length) = 0
        End If

        'Populates the packet structure with tagname, data type, offset, size.
        For nTagIndex = 0 To nTagQuantity - 1
            'Trims tag name if greater than 47 chars.
            If sTagName(nTagIndex) Is Nothing Then
                oSetClientEvent.bTagName(nTagIndex, 0) = 0
            Else
                If sTagName(nTagIndex).Length >= ProphecyTagNameLength Then
                    ' Trimming writes back into the caller's array, so the caller sees the
                    ' shortened names afterwards.
                    sTagName(nTagIndex) = Microsoft.VisualBasic.Left(sTagName(nTagIndex), ProphecyTagNameLength - 1)
                End If

                Encoding.ASCII.GetBytes(sTagName(nTagIndex), 0, sTagName(nTagIndex).Length, bString, 0)
                For nCharIndex = 0 To sTagName(nTagIndex).Length - 1
                    oSetClientEvent.bTagName(nTagIndex, nCharIndex) = bString(nCharIndex)
                Next
                ' After the loop nCharIndex equals the name length, so the terminator follows the
                ' last character. An empty name gets it at index 0.
                oSetClientEvent.bTagName(nTagIndex, nCharIndex) = 0
            End If
            ' Every tag is requested with the same type code and an 8-byte size at offset 0.
            oSetClientEvent.nDataType(nTagIndex) = UHMI.Tag.DataType.DoubleFloatingPoint
            oSetClientEvent.nOffset(nTagIndex) = 0
            oSetClientEvent.nSize(nTagIndex) = 8
        Next

        'Calculates packet size and type.
        nPacketSize = ProphecySetClientEventRqstLength + nTagQuantity * (ProphecyTagNameLength + 6)
        ' At the 601-tag cap this is 34 + 601 * 8 = 4842.
        nPacketLength = ProphecySetClientEventRecvLength + nTagQuantity * 8
        nPacketType = ProphecySetClientEventRequest
        'Sends packet and returns the tag quantity if all goes well.
        If ProphecyRequest(oSetClientEvent.ToByteArray, oSetClientEvent.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oSetClientEvent.FunctionStatus(bMsgBuffer)
            ' Per-tag status is stored by tag position, for the clamped count only.
            For nTagIndex = 0 To nTagQuantity - 1
                lCompoundState(nTagIndex) = oSetClientEvent.TagStatus(bMsgBuffer, nTagIndex)
            Next
            If lFunctionStatus = 0 And Not fEventDelegate Is Nothing Then
                'Store the Client Event in the dictionary
                Dim oIndex As Integer = oClientEventScaledList.IndexOfKey(lEventId)
                ' SortedList.Add throws on a duplicate key, so an existing registration for this
                ' id is removed first and the new delegate replaces it.
                If oIndex >= 0 Then
                    oClientEventScaledList.Remove(lEventId)
                End If

                oClientEventScaledList.Add(lEventId, fEventDelegate)

                'queue up the timer
                If oClientEventScaledTimer Is Nothing Then
                    oClientEventScaledTimer = New System.Threading.Timer(AddressOf CheckClientEventsScaled, Nothing, ProphecyClientEventTimeout, System.Threading.Timeout.Infinite)
                End If
            End If
            Return nTagQuantity
        End If

    End Function

    ''' <summary>
    ''' Removes the local delegate, then asks the server to cancel. The raw list is searched first,
    ''' and an id found there is not looked up in the scaled list. The cancel packet is sent even
    ''' when the id was not registered locally. The local removal stands even if the request fails.
    ''' </summary>
    Public Sub CancelClientEvent(ByVal lEventId As Integer)
        'Builds command packet header.
        'Sends command packet.

        Dim nIndex As Integer

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()

        nIndex = oClientEventRawList.IndexOfKey(lEventId)
        If nIndex >= 0 Then
            SyncLock oClientEventRawList
                oClientEventRawList.Remove(lEventId)
                ' Dropping the timer when no events remain stops polling. Setting it to Nothing lets
                ' the next registration create a new one.
                If oClientEventRawList.Count = 0 Then
                    oClientEventRawTimer.Dispose()
                    oClientEventRawTimer = Nothing
                End If
            End SyncLock
        Else
            nIndex = oClientEventScaledList.IndexOfKey(lEventId)
            If nIndex >= 0 Then
                SyncLock oClientEventScaledList
                    oClientEventScaledList.Remove(lEventId)
                    If oClientEventScaledList.Count = 0 Then
                        oClientEventScaledTimer.Dispose()
                        oClientEventScaledTimer = Nothing
                    End If
                End SyncLock
            End If
        End If

        Dim oCancelClientEvent As New ProphecyCancelClientEvent
        oCancelClientEvent.lEventId = lEventId

        nPacketSize = ProphecyCancelClientEventRqstLength
        nPacketLength = ProphecyCancelClientEventRecvLength
        nPacketType = ProphecyCancelClientEventRequest
        If ProphecyRequest(oCancelClientEvent.ToByteArray, oCancelClientEvent.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oCancelClientEvent.FunctionStatus(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Reads one queued event as integer values into the caller's array. Returns False when the
    ''' server status is non-zero or the request itself failed, and True when values were read.
    ''' </summary>
    Public Function GetClientEventRaw(ByRef lEventId As Integer, ByRef dEventTime As DateTime, ByRef nTagQuantity As Short, ByVal lTagValue() As Integer) As Boolean
        'Builds command packet header
        'Sends command packet
        'Returns True if successful.

        Dim nTagIndex As Short
        Dim nClientTagQuantity As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()
        Dim oClientEvent As New ProphecyGetClientEvent
        ' The expected response grows 16 bytes per value slot; 10 slots give 46 + 10 * 16 = 206.
        nPacketSize = ProphecyGetClientEventRecvLength + lTagValue.Length * 16
        nPacketLength = ProphecyGetClientEventRqstLength
        nPacketType = ProphecyGetClientEventRequest
        ' The fixed 28 is passed before the computed size here, the reverse of the order used by
        ' SetClientEventScaled.
        If ProphecyRequest(oClientEvent.ToByteArray, oClientEvent.Header, nPacketLength, nPacketSize, nPacketType, 5000) > 0 Then
            'for now, it is important to return the status even if it is an error
            lFunctionStatus = oClientEvent.FunctionStatus(bMsgBuffer)
            ' Status -2 is cleared to 0, so the caller sees no error, but the False return still
            ' ends the polling loop.
            If lFunctionStatus = ProphecyNoData Then
                lFunctionStatus = 0
                Return False
            ElseIf lFunctionStatus <> 0 Then
                Return False
            End If
            lEventId = oClientEvent.EventId(bMsgBuffer)
            dEventTime = FromFileTime(oClientEvent.EventTime(bMsgBuffer))
            nTagQuantity = oClientEvent.Quantity(bMsgBuffer)
            ' Values beyond the caller's array are not read. nTagQuantity still returns the
            ' server's full count.
            nClientTagQuantity = IIf(nTagQuantity > lTagValue.Length, lTagValue.Length, nTagQuantity)
            ClearFunctionStatus(nClientTagQuantity)

            For nTagIndex = 0 To nClientTagQuantity - 1
                lTagValue(nTagIndex) = oClientEvent.DoubleIntegerTagValue(bMsgBuffer, nTagIndex)
                lCompoundState(nTagIndex) = oClientEvent.TagStatus(bMsgBuffer, nTagIndex)
                ' For a tag with a non-zero status and a non-zero size, the server's code is kept
                ' in lCompoundNativeState and lCompoundState is set to 9.
                If lCompoundState(nTagIndex) <> 0 And oClientEvent.TagSize(bMsgBuffer, nTagIndex) > 0 Then
                    lCompoundNativeState(nTagIndex) = lCompoundState(nTagIndex)
                    lCompoundState(nTagIndex) = 9
                End If
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same as GetClientEventRaw but reads floating-point values.
    ''' </summary>
    Public Function GetClientEventScaled(ByRef lEventId As Integer, ByRef dEventTime As DateTime, ByRef nTagQuantity As Short, ByVal fdTagValue() As Double) As Boolean
        'Builds command packet header
        'Sends command packet
        'Returns True if successful.

        Dim nTagIndex As Short
        Dim nClientTagQuantity As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()
        Dim oClientEvent As New ProphecyGetClientEvent
        ' Here each value slot takes 20 bytes; 10 slots give 46 + 10 * 20 = 246.
        nPacketSize = ProphecyGetClientEventRecvLength + fdTagValue.Length * 20
        nPacketLength = ProphecyGetClientEventRqstLength
        nPacketType = ProphecyGetClientEventRequest
        If ProphecyRequest(oClientEvent.ToByteArray, oClientEvent.Header, nPacketLength, nPacketSize, nPacketType, 5000) > 0 Then
            'for now, it is important to return the status even if it is an error
            lFunctionStatus = oClientEvent.FunctionStatus(bMsgBuffer)
            If lFunctionStatus = ProphecyNoData Then
                lFunctionStatus = 0
                Return False
            ElseIf lFunctionStatus <> 0 Then
                Return False
            End If
            lEventId = oClientEvent.EventId(bMsgBuffer)
            dEventTime = FromFileTime(oClientEvent.EventTime(bMsgBuffer))
            nTagQuantity = oClientEvent.Quantity(bMsgBuffer)
            nClientTagQuantity = IIf(nTagQuantity > fdTagValue.Length, fdTagValue.Length, nTagQuantity)
            ClearFunctionStatus(nClientTagQuantity)

            For nTagIndex = 0 To nClientTagQuantity - 1
                fdTagValue(nTagIndex) = oClientEvent.DoubleFloatingPointTagValue(bMsgBuffer, nTagIndex)
                lCompoundState(nTagIndex) = oClientEvent.TagStatus(bMsgBuffer, nTagIndex)
                If lCompoundState(nTagIndex) <> 0 And oClientEvent.TagSize(bMsgBuffer, nTagIndex) > 0 Then
                    lCompoundNativeState(nTagIndex) = lCompoundState(nTagIndex)
                    lCompoundState(nTagIndex) = 9
                End If
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the id, time and value count of the next event without its values, using packet type
    ''' &amp;H44 and a fixed 46-byte size. Any non-zero status, and a failed request, return
    ''' False.
    ''' </summary>
    Public Function PeekClientEvent(ByRef lEventId As Integer, ByRef dEventTime As DateTime, ByRef nTagQuantity As Short) As Boolean
        'Builds command packet header
        'Sends command packet
        'Returns True if successful.

        Dim nClientTagQuantity As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()
        Dim oClientEvent As New ProphecyGetClientEvent

        nPacketSize = ProphecyGetClientEventRecvLength
        nPacketLength = ProphecyGetClientEventRqstLength
        nPacketType = ProphecyPeekClientEventRequest
        If ProphecyRequest(oClientEvent.ToByteArray, oClientEvent.Header, nPacketLength, nPacketSize, nPacketType, 5000) > 0 Then
            'for now, it is important to return the status even if it is an error
            lFunctionStatus = oClientEvent.FunctionStatus(bMsgBuffer)
            If lFunctionStatus = ProphecyNoData Then
                lFunctionStatus = 0
                Return False
            ElseIf lFunctionStatus <> 0 Then
                Return False
            End If
            lEventId = oClientEvent.EventId(bMsgBuffer)
            dEventTime = FromFileTime(oClientEvent.EventTime(bMsgBuffer))
            nTagQuantity = oClientEvent.Quantity(bMsgBuffer)
            ClearFunctionStatus(nClientTagQuantity)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Timer callback on a thread-pool thread. Drains the queued events up to one that is
    ''' registered as scaled, which the scaled poll reads, and hands each to the delegate
    ''' registered for its id. It then re-arms the one-shot timer, so polls never overlap.
    ''' </summary>
    Private Sub CheckClientEventsRaw(ByVal oState As Object)
        Dim dEventTime As DateTime
        Dim lEventId As Integer
        Dim nTagQuantity As Short

        While PeekClientEvent(lEventId, dEventTime, nTagQuantity) AndAlso oClientEventScaledList.IndexOfKey(lEventId) < 0
            ' The array is sized from the peeked count; a count of 0 gives an empty array.
            Dim lTagValue(nTagQuantity - 1) As Integer
            If GetClientEventRaw(lEventId, dEventTime, nTagQuantity, lTagValue) Then
                ' The handler is looked up by the id GetClientEventRaw returned. Events with no
                ' registered handler are read and dropped.
                Dim oEvent As UHMI.ClientEventRawDelegate = Nothing
                SyncLock oClientEventRawList
                    Dim oIndex As Integer = oClientEventRawList.IndexOfKey(lEventId)
                    If oIndex >= 0 Then
                        oEvent = oClientEventRawList.GetByIndex(oIndex)
                    End If
                End SyncLock
                If Not oEvent Is Nothing Then
                    ' The handler runs on this thread, so a slow handler delays the next poll.
                    oEvent.Invoke(lEventId, dEventTime, lTagValue)
                End If
            End If
        End While

        SyncLock oClientEventRawList
            If Not oClientEventRawTimer Is Nothing Then
                oClientEventRawTimer.Change(ProphecyClientEventTimeout, Threading.Timeout.Infinite)
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Scaled counterpart of CheckClientEventsRaw.
    ''' </summary>
    Private Sub CheckClientEventsScaled(ByVal oState As Object)
        Dim dEventTime As DateTime
        Dim lEventId As Integer
        Dim nTagQuantity As Short

        While PeekClientEvent(lEventId, dEventTime, nTagQuantity) AndAlso oClientEventRawList.IndexOfKey(lEventId) < 0
            Dim fdTagValue(nTagQuantity - 1) As Double
            If GetClientEventScaled(lEventId, dEventTime, nTagQuantity, fdTagValue) Then
                Dim oEvent As UHMI.ClientEventScaledDelegate = Nothing
                SyncLock oClientEventScaledList
                    Dim oIndex As Integer = oClientEventScaledList.IndexOfKey(lEventId)
                    If oIndex >= 0 Then
                        oEvent = oClientEventScaledList.GetByIndex(oIndex)
                    End If
                End SyncLock
                If Not oEvent Is Nothing Then
                    oEvent.Invoke(lEventId, dEventTime, fdTagValue)
                End If
            End If
        End While

        SyncLock oClientEventScaledList
            If Not oClientEventScaledTimer Is Nothing Then
                oClientEventScaledTimer.Change(ProphecyClientEventTimeout, Threading.Timeout.Infinite)
            End If
        End SyncLock

    End Sub

#End Region

#Region " Snapshots Polling "

    ''' <summary>
    ''' Asks the server to build a snapshot of all tags over lSeconds from dStartTime. The outcome
    ''' is only reported in lFunctionStatus.
    ''' </summary>
    Public Sub GenerateSnapshot(ByVal sSnapshotName As String, _
                                ByVal sDescription As String, _
                                ByVal dStartTime As DateTime, _
                                ByVal lSeconds As Integer, _
                                ByVal lReductionFactor As Integer)
        'generates a snapshot from the historian, all tags

        Dim bString(ProphecySnapshotNameLength - 1) As Byte
        Dim bString2(ProphecySnapshotDescriptionLength - 1) As Byte
        Dim nCharIndex As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()

        ' Zero tag ids keep the request at its 238-byte base size.
        Dim oGenerateSnapshot As New ProphecyGenerateSnapshot(0)

        'Populates snapshot name, stores in sSnapshotName.
        If sSnapshotName Is Nothing Then
            oGenerateSnapshot.bSnapshotName(0) = 0
        Else
            ' Names are cut to 63 characters so the terminator fits the 64-byte field.
            If sSnapshotName.Length >= ProphecySnapshotNameLength Then
                sSnapshotName = Microsoft.VisualBasic.Left(sSnapshotName, ProphecySnapshotNameLength - 1)
            End If

            Encoding.ASCII.GetBytes(sSnapshotName, 0, sSnapshotName.Length, bString, 0)
            For nCharIndex = 0 To sSnapshotName.Length - 1
                oGenerateSnapshot.bSnapshotName(nCharIndex) = bString(nCharIndex)
            Next
            oGenerateSnapshot.bSnapshotName(nCharIndex) = 0
        End If

        'Populates description.
        If sDescription Is Nothing Then
            oGenerateSnapshot.bDescription(0) = 0
        Else
            ' Descriptions are cut to 127 characters so the terminator fits the 128-byte field.
            If sDescription.Length >= ProphecySnapshotDescriptionLength Then
                sDescription = Microsoft.VisualBasic.Left(sDescription, ProphecySnapshotDescriptionLength - 1)
            End If

            Encoding.ASCII.GetBytes(sDescription, 0, sDescription.Length, bString2, 0)
            For nCharIndex = 0 To sDescription.Length - 1
                oGenerateSnapshot.bDescription(nCharIndex) = bString2(nCharIndex)
            Next
            oGenerateSnapshot.bDescription(nCharIndex) = 0
        End If

        'Populates the packet structure with start time, number of seconds
        'and reduction factor.
        oGenerateSnapshot.dlStartTime = ToFileTime(dStartTime)
        oGenerateSnapshot.lSeconds = lSeconds
        oGenerateSnapshot.lReductionFactor = lReductionFactor

        'Calculates packet size and type.
        nPacketSize = ProphecyGenerateSnapshotRqstLength
        nPacketLength = ProphecyGenerateSnapshotRecvLength
        ' ProphecyGenerateSnapshotRequest builds a full snapshot. GenerateReducedSnapshot sends the
        ' same packet as ProphecyGenerateReducedSnapshotRequest.
        nPacketType = ProphecyGenerateSnapshotRequest
        'Sends packet and stores the function status.
        If ProphecyRequest(oGenerateSnapshot.ToByteArray, oGenerateSnapshot.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oGenerateSnapshot.FunctionStatus(bMsgBuffer)
        End If


    End Sub

    ''' <summary>
    ''' Snapshot restricted to the given tag ids. A Nothing or empty array sends no ids, and the
    ''' request keeps its base size.
    ''' </summary>
    Public Sub GenerateSnapshot(ByVal sSnapshotName As String, _
                                ByVal sDescription As String, _
                                ByVal dStartTime As DateTime, _
                                ByVal lSeconds As Integer, _
                                ByVal lReductionFactor As Integer, _
                                ByVal lTagId() As Integer)
        'generates a snapshot from the historian

        Dim bString(ProphecySnapshotNameLength - 1) As Byte
        Dim bString2(ProphecySnapshotDescriptionLength - 1) As Byte
        Dim nCharIndex As Short
        Dim nTagIndex As Short
        Dim nTagQuantity As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        If lTagId Is Nothing Then
            nTagQuantity = 0
        Else
            ' 8132 ids keep 238 + 8132 * 4 = 32766 inside the Short range. With 8133 ids it would
            ' be 32770 and overflow.
            Const nMaxTagQuantity As Short = 8132 'MAX_TAG_IDS
            nTagQuantity = IIf(lTagId.Length > nMaxTagQuantity, nMaxTagQuantity, lTagId.Length)
        End If
        ClearFunctionStatus()

        Dim oGenerateSnapshot As New ProphecyGenerateSnapshot(nTagQuantity)

        'Populates snapshot name, stores in sSnapshotName.
        If sSnapshotName Is Nothing Then
            oGenerateSnapshot.bSnapshotName(0) = 0
        Else
            If sSnapshotName.Length >= ProphecySnapshotNameLength Then
                sSnapshotName = Microsoft.VisualBasic.Left(sSnapshotName, ProphecySnapshotNameLength - 1)
            End If

            Encoding.ASCII.GetBytes(sSnapshotName, 0, sSnapshotName.Length, bString, 0)
            For nCharIndex = 0 To sSnapshotName.Length - 1
                oGenerateSnapshot.bSnapshotName(nCharIndex) = bString(nCharIndex)
            Next
            oGenerateSnapshot.bSnapshotName(nCharIndex) = 0
        End If

        'Populates description.
        If sDescription Is Nothing Then
            oGenerateSnapshot.bDescription(0) = 0
        Else
            ' Descriptions up to 127 characters pass unchanged; longer ones are cut to 127.
            If sDescription.Length >= ProphecySnapshotDescriptionLength Then
                sDescription = Microsoft.VisualBasic.Left(sDescription, ProphecySnapshotDescriptionLength - 1)
            End If

            Encoding.ASCII.GetBytes(sDescription, 0, sDescription.Length, bString2, 0)
            For nCharIndex = 0 To sDescription.Length - 1
                oGenerateSnapshot.bDescription(nCharIndex) = bString2(nCharIndex)
            Next
            oGenerateSnapshot.bDescription(nCharIndex) = 0
        End If

        'Populates the packet structure with start time, number of seconds and reduction factor.
        oGenerateSnapshot.dlStartTime = ToFileTime(dStartTime)
        oGenerateSnapshot.lSeconds = lSeconds
        oGenerateSnapshot.lReductionFactor = lReductionFactor

        ' Ids past the 8132 cap are not sent.
        For nTagIndex = 0 To nTagQuantity - 1
            oGenerateSnapshot.lTagId(nTagIndex) = lTagId(nTagIndex)
        Next

        'Calculates packet size and type.
        nPacketSize = ProphecyGenerateSnapshotRqstLength + nTagQuantity * 4
        nPacketLength = ProphecyGenerateSnapshotRecvLength
        nPacketType = ProphecyGenerateSnapshotRequest
        'Sends packet and stores the function status.
        If ProphecyRequest(oGenerateSnapshot.ToByteArray, oGenerateSnapshot.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oGenerateSnapshot.FunctionStatus(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Same request as GenerateSnapshot, with packet type &amp;H47 for a reduced snapshot.
    ''' </summary>
    Public Sub GenerateReducedSnapshot(ByVal sSnapshotName As String, _
                                ByVal sDescription As String, _
                                ByVal dStartTime As DateTime, _
                                ByVal lSeconds As Integer, _
                                ByVal lReductionFactor As Integer)
        'generates a snapshot from the historian, all tags

        Dim bString(ProphecySnapshotNameLength - 1) As Byte
        Dim bString2(ProphecySnapshotDescriptionLength - 1) As Byte
        Dim nCharIndex As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()

        Dim oGenerateSnapshot As New ProphecyGenerateSnapshot(0)

        'Populates snapshot name, stores in sSnapshotName.
        If sSnapshotName Is Nothing Then
            oGenerateSnapshot.bSnapshotName(0) = 0
        Else
            If sSnapshotName.Length >= ProphecySnapshotNameLength Then
                sSnapshotName = Microsoft.VisualBasic.Left(sSnapshotName, ProphecySnapshotNameLength - 1)
            End If

            Encoding.ASCII.GetBytes(sSnapshotName, 0, sSnapshotName.Length, bString, 0)
            For nCharIndex = 0 To sSnapshotName.Length - 1
                oGenerateSnapshot.bSnapshotName(nCharIndex) = bString(nCharIndex)
            Next
            oGenerateSnapshot.bSnapshotName(nCharIndex) = 0
        End If

        'Populates description.
        If sDescription Is Nothing Then
            oGenerateSnapshot.bDescription(0) = 0
        Else
            If sDescription.Length >= ProphecySnapshotDescriptionLength Then
                sDescription = Microsoft.VisualBasic.Left(sDescription, ProphecySnapshotDescriptionLength - 1)
            End If

            Encoding.ASCII.GetBytes(sDescription, 0, sDescription.Length, bString2, 0)
            For nCharIndex = 0 To sDescription.Length - 1
                oGenerateSnapshot.bDescription(nCharIndex) = bString2(nCharIndex)
            Next
            oGenerateSnapshot.bDescription(nCharIndex) = 0
        End If

        'Populates the packet structure with start time, number of seconds
        'and reduction factor.
        oGenerateSnapshot.dlStartTime = ToFileTime(dStartTime)
        oGenerateSnapshot.lSeconds = lSeconds
        oGenerateSnapshot.lReductionFactor = lReductionFactor

        'Calculates packet size and type.
        nPacketSize = ProphecyGenerateSnapshotRqstLength
        nPacketLength = ProphecyGenerateSnapshotRecvLength
        nPacketType = ProphecyGenerateReducedSnapshotRequest
        'Sends packet and stores the function status.
        If ProphecyRequest(oGenerateSnapshot.ToByteArray, oGenerateSnapshot.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oGenerateSnapshot.FunctionStatus(bMsgBuffer)
        End If


    End Sub

    ''' <summary>
    ''' Tag-list form of GenerateReducedSnapshot, with the same limits as the tag-list
    ''' GenerateSnapshot.
    ''' </summary>
    Public Sub GenerateReducedSnapshot(ByVal sSnapshotName As String, _
                                ByVal sDescription As String, _
                                ByVal dStartTime As DateTime, _
                                ByVal lSeconds As Integer, _
                                ByVal lReductionFactor As Integer, _
                                ByVal lTagId() As Integer)
        'generates a snapshot from the historian

        Dim bString(ProphecySnapshotNameLength - 1) As Byte
        Dim bString2(ProphecySnapshotDescriptionLength - 1) As Byte
        Dim nCharIndex As Short
        Dim nTagIndex As Short
        Dim nTagQuantity As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        If lTagId Is Nothing Then
            nTagQuantity = 0
        Else
            ' 8132 ids keep 238 + 8132 * 4 = 32766 inside the Short range. With 8133 ids it would
            ' be 32770 and overflow.
            Const nMaxTagQuantity As Short = 8132 'MAX_TAG_IDS
            nTagQuantity = IIf(lTagId.Length > nMaxTagQuantity, nMaxTagQuantity, lTagId.Length)
        End If
        ClearFunctionStatus()

        Dim oGenerateSnapshot As New ProphecyGenerateSnapshot(nTagQuantity)

        'Populates snapshot name, stores in sSnapshotName.
        If sSnapshotName Is Nothing Then
            oGenerateSnapshot.bSnapshotName(0) = 0
        Else
            If sSnapshotName.Length >= ProphecySnapshotNameLength Then
                sSnapshotName = Microsoft.VisualBasic.Left(sSnapshotName, ProphecySnapshotNameLength - 1)
            End If

            Encoding.ASCII.GetBytes(sSnapshotName, 0, sSnapshotName.Length, bString, 0)
            For nCharIndex = 0 To sSnapshotName.Length - 1
                oGenerateSnapshot.bSnapshotName(nCharIndex) = bString(nCharIndex)
            Next
            oGenerateSnapshot.bSnapshotName(nCharIndex) = 0
        End If

        'Populates description.
        If sDescription Is Nothing Then
            oGenerateSnapshot.bDescription(0) = 0
        Else
            If sDescription.Length >= ProphecySnapshotDescriptionLength Then
                sDescription = Microsoft.VisualBasic.Left(sDescription, ProphecySnapshotDescriptionLength - 1)
            End If

            Encoding.ASCII.GetBytes(sDescription, 0, sDescription.Length, bString2, 0)
            For nCharIndex = 0 To sDescription.Length - 1
                oGenerateSnapshot.bDescription(nCharIndex) = bString2(nCharIndex)
            Next
            oGenerateSnapshot.bDescription(nCharIndex) = 0
        End If

        'Populates the packet structure with start time, number of seconds and reduction factor.
        oGenerateSnapshot.dlStartTime = ToFileTime(dStartTime)
        oGenerateSnapshot.lSeconds = lSeconds
        oGenerateSnapshot.lReductionFactor = lReductionFactor

        For nTagIndex = 0 To nTagQuantity - 1
            oGenerateSnapshot.lTagId(nTagIndex) = lTagId(nTagIndex)
        Next

        'Calculates packet size and type.
        nPacketSize = ProphecyGenerateSnapshotRqstLength + nTagQuantity * 4
        nPacketLength = ProphecyGenerateSnapshotRecvLength
        nPacketType = ProphecyGenerateReducedSnapshotRequest
        'Sends packet and stores the function status.
        If ProphecyRequest(oGenerateSnapshot.ToByteArray, oGenerateSnapshot.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oGenerateSnapshot.FunctionStatus(bMsgBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the details of one snapshot by file name. Fields are read even when the status is
    ''' non-zero. If the request fails, an unfilled Snapshot is returned.
    ''' </summary>
    Public Function GetSnapshotRemote(ByVal sFileName As String) As UHMI.Snapshot
        'gets the information about this snapshot from the server

        Dim bString(35) As Byte
        Dim nCharIndex As Short
        Dim oSnapshot As New UHMI.Snapshot
        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()


        Dim oGetSnapshot As New ProphecyNamedSnapshotInfo

        'Populates file name, stores in sFileName.
        If sFileName Is Nothing Then
            oGetSnapshot.bFileName(0) = 0
        Else
            ' File names are cut to 35 characters so the terminator fits the 36-byte field.
            If sFileName.Length >= 36 Then
                sFileName = Microsoft.VisualBasic.Left(sFileName, 35)
            End If

            Encoding.ASCII.GetBytes(sFileName, 0, sFileName.Length, bString, 0)
            For nCharIndex = 0 To sFileName.Length - 1
                oGetSnapshot.bFileName(nCharIndex) = bString(nCharIndex)
            Next
            oGetSnapshot.bFileName(nCharIndex) = 0
        End If

        nPacketSize = ProphecyNamedSnapshotRecvLength
        nPacketLength = ProphecyNamedSnapshotRqstLength
        nPacketType = ProphecyGetNamedSnapshotRequest
        If ProphecyRequest(oGetSnapshot.ToByteArray, oGetSnapshot.Header, nPacketLength, nPacketSize, nPacketType, 5000) > 0 Then
            lFunctionStatus = oGetSnapshot.FunctionStatus(bMsgBuffer)
            oSnapshot.SnapshotName = oGetSnapshot.SnapshotName(bMsgBuffer)
            oSnapshot.Description = oGetSnapshot.Description(bMsgBuffer)
            oSnapshot.SystemName = oGetSnapshot.SystemName(bMsgBuffer)
            oSnapshot.StartTime = FromFileTime(oGetSnapshot.StartTime(bMsgBuffer))
            oSnapshot.Seconds = oGetSnapshot.Seconds(bMsgBuffer)
            oSnapshot.FileName = oGetSnapshot.FileName(bMsgBuffer)
            oSnapshot.FileCreationTime = FromFileTime(oGetSnapshot.FileCreationTime(bMsgBuffer))

        End If
        Return oSnapshot
    End Function

    ''' <summary>
    ''' Lists all snapshots on the server, 83 records per request, keyed by file name.
    ''' </summary>
    Public Function GetSnapshotRemote() As SortedList
        'Gets and returns information about the snapshots in server.

        ' Array to store the read information.
        Dim oSnapshotInfoList As New SortedList

        ' Packet size of input buffer.
        Dim nInPacketSize As Short

        ' Packet type.
        Dim nPacketType As Short

        ' Packet length to be transmitted.
        Dim nOutPacketLength As Short

        ' Snapshot quantity requested per packet.
        Dim nSnapshotQuantity As Short

        ' Snapshot information.
        Dim oSnapshot As UHMI.Snapshot

        ' Number of snapshots read on each iteration and snapshot index.
        Dim nIteration As Short
        Dim nSnapIndex As Short

        ' Nested structure defined in the packet structure, determines the packet size
        ' to be read.
        Dim oSnapshotInfo As ProphecySnapshotInfo

        ' Sets the snapshot quantity per packet.
        nSnapshotQuantity = 83

        ' Clears function status.
        ClearFunctionStatus()

        ' Creates the request packet structure.
        oSnapshotInfo = New ProphecySnapshotInfo(nSnapshotQuantity)

        ' Identifies start database record.
        oSnapshotInfo.nStartIndex = 0

        ' Determines the total inbound packet size by calculating or estimating
        ' the response number of records.
        nInPacketSize = ProphecySnapshotRecvLength + oSnapshotInfo.nSnapshotQty * 392
        ' 83 records of 392 bytes give 34 + 83 * 392 = 32570 inbound bytes, which fits a Short.
        ' With 84 records it would be 32962 and overflow.
        nOutPacketLength = ProphecySnapshotRqstLength
        nPacketType = ProphecyGetSnapshotRequest

        ' Transmits and receives data from the PAI.
        Do

            ' If a request fails, the records gathered from earlier pages are returned as they
            ' are.
            If ProphecyRequest(oSnapshotInfo.ToByteArray, oSnapshotInfo.Header, nOutPacketLength, nInPacketSize, nPacketType, 5000) > 0 Then

                ' Only the first non-zero status is kept, so a later page cannot hide an earlier
                ' error.
                If lFunctionStatus = 0 Then
                    ' Returns last error status.
                    lFunctionStatus = oSnapshotInfo.FunctionStatus(bMsgBuffer)
                End If

                ' X = # of snapshots in the packet
                nIteration = oSnapshotInfo.Quantity(bMsgBuffer)

                ' Each record is keyed by its file name in the SortedList. The result is therefore
                ' ordered by file name, and a repeated file name throws ArgumentException.
                For nSnapIndex = 0 To nIteration - 1

                    ' The below is the oSnapshotInfo record that we just got back
                    ' for the QUANTITY of snapshot desired at this iteration of the
                    ' loop.

                    oSnapshot.SnapshotName = oSnapshotInfo.SnapshotName(bMsgBuffer, nSnapIndex)
                    oSnapshot.Description = oSnapshotInfo.Description(bMsgBuffer, nSnapIndex)
                    oSnapshot.SystemName = oSnapshotInfo.SystemName(bMsgBuffer, nSnapIndex)
                    oSnapshot.StartTime = FromFileTime(oSnapshotInfo.StartTime(bMsgBuffer, nSnapIndex))
                    oSnapshot.Seconds = oSnapshotInfo.Seconds(bMsgBuffer, nSnapIndex)
                    oSnapshot.FileName = oSnapshotInfo.FileName(bMsgBuffer, nSnapIndex)
                    oSnapshot.FileCreationTime = FromFileTime(oSnapshotInfo.FileCreationTime(bMsgBuffer, nSnapIndex))

                    'add this item to the list of snapshots (at this iteration of the loop)
                    oSnapshotInfoList.Add(oSnapshot.FileName, oSnapshot)
                Next

            Else

                ' Returns the list read so far on reading error.
                Return oSnapshotInfoList

            End If
            ' Each page advances by the count actually returned. A full page of 83 means more may
            ' follow. A shorter page ends the loop, including a page of 0 when the total is an
            ' exact multiple of 83.
            oSnapshotInfo.nStartIndex += nIteration
        Loop While nIteration >= oSnapshotInfo.nSnapshotQty

        'Returns list containing the information read from the PAI.
        Return oSnapshotInfoList

    End Function

    ''' <summary>
    ''' Opens a server snapshot file and returns its handle and size, or -1 if the request fails.
    ''' The handle is returned even when the status is non-zero.
    ''' </summary>
    Private Function OpenSnapshot(ByVal sFileName As String, ByRef dlFileSize As Long) As Long
        'Builds command packet header.
        'Sends command packet.
        'Returns file handle if OK, else -1.

        Dim bString(35) As Byte
        Dim nCharIndex As Short

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()

        Dim oOpenSnapshot As New ProphecyOpenSnapshot

        'Populates file name, stores in sFileName.
        If sFileName Is Nothing Then
            oOpenSnapshot.bFileName(0) = 0
        Else
            ' File names are cut to 35 characters so the terminator fits the 36-byte field.
            If sFileName.Length >= 36 Then
                sFileName = Microsoft.VisualBasic.Left(sFileName, 35)
            End If

            Encoding.ASCII.GetBytes(sFileName, 0, sFileName.Length, bString, 0)
            For nCharIndex = 0 To sFileName.Length - 1
                oOpenSnapshot.bFileName(nCharIndex) = bString(nCharIndex)
            Next
            oOpenSnapshot.bFileName(nCharIndex) = 0
        End If

        nPacketSize = ProphecyOpenSnapshotRecvLength
        nPacketLength = ProphecyOpenSnapshotRqstLength
        nPacketType = ProphecyOpenSnapshotRequest
        If ProphecyRequest(oOpenSnapshot.ToByteArray, oOpenSnapshot.Header, nPacketLength, nPacketSize, nPacketType, 5000) > 0 Then
            lFunctionStatus = oOpenSnapshot.FunctionStatus(bMsgBuffer)
            dlFileSize = oOpenSnapshot.FileSize(bMsgBuffer)
            Return oOpenSnapshot.FileHandle(bMsgBuffer)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Releases a handle from OpenSnapshot; the reply status replaces lFunctionStatus.
    ''' </summary>
    Private Sub CloseSnapshot(ByVal dlFileHandle As Long)
        'Builds command packet header.
        'Sends command packet.

        Dim nPacketSize As Short
        Dim nPacketType As Short
        Dim nPacketLength As Short

        ClearFunctionStatus()

        Dim oCloseSnapshot As New ProphecyCloseSnapshot
        oCloseSnapshot.dlFileHandle = dlFileHandle
        nPacketSize = ProphecyCloseSnapshotRqstLength
        nPacketLength = ProphecyCloseSnapshotRecvLength
        nPacketType = ProphecyCloseSnapshotRequest
        If ProphecyRequest(oCloseSnapshot.ToByteArray, oCloseSnapshot.Header, nPacketSize, nPacketLength, nPacketType, 5000) > 0 Then
            lFunctionStatus = oCloseSnapshot.FunctionStatus(bMsgBuffer)
        End If

    End Sub

    ''' <summary>
    ''' Downloads a server snapshot into sLocalDirectory through a temporary .SIP file. Progress is
    ''' reported through the delegate, which can cancel by setting bCanceled.
    ''' </summary>
    Public Sub RetrieveSnapshot(ByVal sLocalDirectory As String, _
                             ByVal sRemoteFileName As String, _
                             Optional ByVal fRetrieveSnapshotDelegate As UHMI.RetrieveSnapshotDelegate = Nothing)
        'Retrieves snapshot file from server using OpenSnapshot
        'Transfers the file to the local storage
        'Uses CloseSnapshot to release handle.

        Dim lFileHandle As Long = 0
        Dim dlServerFileSize As Long = 0
        Dim nIterationBytes As Integer
        Dim dlServerFilePointer As Long = 0
        Dim nStatus As Integer = 0
        Dim nRecvPacketSize As Short
        Dim nPacketLength As Short
        Dim nPacketType As Short
        ' Temporary local name: every ".SNP" in the remote name becomes ".SIP", ignoring case. The
        ' file gets the remote name only after a full transfer.
        Dim sLocalSIPFileName As String = Replace(sRemoteFileName, ".SNP", ".SIP", 1, , CompareMethod.Text)
        Dim bCanceled As Boolean = False

        ClearFunctionStatus()
        'Opens snapshot file in server and stores returned handle.
        lFileHandle = OpenSnapshot(sRemoteFileName, dlServerFileSize)

        ' if lFileHanlder return zero, there is an error.
        If lFileHandle <> 0 And lFileHandle <> -1 Then

            ' The progress delegate is first called with position 0, so a cancel here returns
            ' before any local file is created.
            If Not fRetrieveSnapshotDelegate Is Nothing Then
                fRetrieveSnapshotDelegate.Invoke(dlServerFileSize, dlServerFilePointer, bCanceled)

                If bCanceled Then
                    CloseSnapshot(lFileHandle)
                    Return
                End If
            End If

            Dim oSnapFile As FileStream = Nothing
            Try
                'Creates temporary snapshot file.
                Try
                    ' FileMode.Create replaces any earlier .SIP file. If the file cannot be
                    ' opened, status 7 skips the transfer loop and is reported through
                    ' lFunctionStatus in the Finally block.
                    oSnapFile = New FileStream(sLocalDirectory & "\" & sLocalSIPFileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
                Catch
                    'File In Use
                    nStatus = UHMI.FileAttribute.FileLockedCannotOpen
                End Try
                Dim oRetrieveSnapshot As New ProphecyRetrieveSnapshot
                oRetrieveSnapshot.dlFileHandle = lFileHandle

                nPacketLength = ProphecyRetrieveSnapshotRqstLength
                nPacketType = ProphecyRetrieveSnapshotRequest

                'Starts retrieve loop.
                'Repeats while no error is reported and file pointer is lower than file size.
                Do While nStatus = 0 And dlServerFilePointer < dlServerFileSize
                    oRetrieveSnapshot.dlFilePointer = dlServerFilePointer
                    'Calculates number of bytes to request.
                    oRetrieveSnapshot.lBytes = IIf(dlServerFilePointer + 32731 < dlServerFileSize, 32731S, dlServerFileSize - dlServerFilePointer)
                    nRecvPacketSize = ProphecyRetrieveSnapshotRecvLength + oRetrieveSnapshot.lBytes

                    If ProphecyRequest(oRetrieveSnapshot.ToByteArray, oRetrieveSnapshot.Header, nPacketLength, nRecvPacketSize, nPacketType, 5000) > 0 Then

                        ' Stores function status and bytes transfered.
                        nStatus = oRetrieveSnapshot.FunctionStatus(bMsgBuffer)
                        nIterationBytes = oRetrieveSnapshot.Bytes(bMsgBuffer)

                        'Writes Information to temporary snapshot file.
                        oSnapFile.Write(bMsgBuffer, 36, nIterationBytes)

                        'Updates File pointer to server file.
                        dlServerFilePointer = dlServerFilePointer + nIterationBytes

                        If Not fRetrieveSnapshotDelegate Is Nothing Then
                            fRetrieveSnapshotDelegate.Invoke(dlServerFileSize, dlServerFilePointer, bCanceled)

                            ' Returning here still runs the Finally block. The local file is
                            ' closed, the incomplete .SIP file is deleted and the server handle is
                            ' closed.
                            If bCanceled Then
                                Return
                            End If
                        End If

                    Else
                        'Exits on request reading error.
                        Exit Do
                    End If

                Loop

            Catch ex As Exception
                Throw ex
            Finally
                ' Closed before the rename or delete below, which cannot act on a file this stream
                ' still holds open.
                If Not oSnapFile Is Nothing Then
                    oSnapFile.Close()
                End If
                ' Local file errors are swallowed here so that CloseSnapshot below always runs.
                Try
                    'closes snapshot files in server even if export file is already in use.
                    ' if export file is not in use, rename it correctly.
                    Dim di As New DirectoryInfo(sLocalDirectory)
                    Dim aryFi() As FileInfo = di.GetFiles(sLocalSIPFileName)

                    ' A short transfer deletes the partial file. A complete one is renamed from
                    ' the .SIP name to the remote file name in the same folder, replacing any
                    ' existing file of that name.
                    If aryFi.Length > 0 Then
                        If dlServerFilePointer < dlServerFileSize Then
                            aryFi(0).Delete()
                        Else
                            File.Delete(String.Concat(sLocalDirectory, "\", sRemoteFileName))
                            aryFi(0).MoveTo(String.Concat(sLocalDirectory, "\", sRemoteFileName))
                        End If
                    End If
                Catch
                End Try
                ' CloseSnapshot sets lFunctionStatus from its own reply when that request
                ' succeeds.
                CloseSnapshot(lFileHandle)
                ' A local or transfer error replaces whatever status CloseSnapshot left.
                If nStatus <> 0 Then
                    lFunctionStatus = nStatus
                End If
            End Try

        End If

    End Sub

#End Region

End Class
