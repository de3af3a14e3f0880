' Client-side wrappers for requests over the Prophecy connection. Each public method fills a
' message object and sends it through ProphecyRequest with a request code, lengths and a timeout.
' On a positive result it reads fields back out of the shared reply buffer bMsgBuffer. Every
' method calls ClearFunctionStatus before its request, and most then copy the reply status into
' lFunctionStatus, where callers read the outcome. The three sample readers split tags and samples
' into batches small enough for one reply and fill a caller-supplied, tag-major Single array,
' marking missing samples with negative infinity. Other methods read trend times, names, message
' and group details, run handshakes, and register client events whose delegates are handled
' through a timer that calls CheckClientEventsRaw.
Imports UHMIClient.UHMI
Imports System.Text.Encoding
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Friend Class Prophecy

#Region "Declarations"

#Region "Constants"

#End Region

#Region "Properties"

#End Region

#Region "Variables"

#End Region

#End Region

#Region "Last Data Functions"

    ''' <summary>
    ''' Reads raw stream samples for many tags into fsSamples, laid out tag-major with lSampleMax
    ''' values per tag, so tag k's sample j sits at k * lSampleMax + j. Tags go in batches of at
    ''' most lTagMax, and each batch is fetched in blocks of at most 8179 samples, stepping the
    ''' start time back after each block. A failed block is filled with negative infinity instead of
    ''' stopping the call. The result is lSampleMax, or 0 for an empty tag list.
    ''' </summary>
    Public Function GetRawStreamSamples(ByVal lTagId() As Integer, ByVal dStartTime As Date, _
            ByVal lReductionFactor As Integer, ByVal lSamplesRequested As Integer, _
            ByVal fsSamples() As Single) As Integer

        Dim lMsgLength As Short
        Dim lMsgRqstLength As Short
        Dim lTagCount As Short
        Dim lBufOffset As Integer
        Dim lTagIndex As Short
        Dim lTagNumber As Short
        Dim lStartIndex As Integer
        Dim lTotalSamples As Integer

        Dim dSampleRateMs As Double

        Dim lSampleMax As Integer
        Dim lTagMax As Short
        Dim lTrendSampleMax As Short = 8179

        lTagCount = 0
        lTotalSamples = 0

        ' Caps samples per tag so every tag's row fits in fsSamples. With 3 tags, 1000 requested
        ' and a 2400-element array, 3000 > 2400, so lSampleMax = 2400 \ 3 = 800.
        lSampleMax = If((lTagId.Length * lSamplesRequested) > fsSamples.Length, fsSamples.Length \ lTagId.Length, lSamplesRequested)
        ' Here lTotalSamples is the largest block size and is used only to size tag batches; below
        ' it is reused for the per-reply sample count.
        lTotalSamples = IIf(lSampleMax > lTrendSampleMax, lTrendSampleMax, lSampleMax)
        ' Keeps tags * samples * 4 within 32719, so the reply length (48-byte head plus data)
        ' stays at most 32767 and fits the Short lMsgLength. For example, 1000-sample blocks give
        ' 32719 \ 4000 = 8 tags per batch, while a full 8179-sample block allows only 1.
        lTagMax = 32719 \ (lTotalSamples * 4)

        ClearFunctionStatus()

        Dim oRequest As New ProphecyTrendSample

        ' One request object serves every batch and block; only tag ids, quantity, sample count
        ' and start time change between sends.
        oRequest.lReductionFactor = lReductionFactor

        For lTagIndex = 0 To lTagId.Length - 1

            ' Quantity is set once, when a batch starts, to the number of tags the batch will
            ' hold: the tags still left, capped at lTagMax. 20 tags with lTagMax 8 give batches of
            ' 8, 8 and 4.
            If lTagCount = 0 Then oRequest.Quantity = IIf((lTagId.Length - lTagIndex) > lTagMax, _
                    lTagMax, lTagId.Length - lTagIndex)

            lTagCount = lTagCount + 1
            ' Within each batch, tag ids are packed into oRequest.lTagId starting again at slot 0.
            oRequest.lTagId(lTagCount - 1) = lTagId(lTagIndex)

            ' A batch is sent when it is full or once the final tag is added, so only the last
            ' batch can be short.
            If lTagCount = lTagMax Or lTagIndex = (lTagId.Length - 1) Then

                'Last tag so check all

                oRequest.dlStartTime = ToFileTime(dStartTime)

                ' Each batch starts again at the caller's start time and at sample 0. The
                ' function's return value doubles as the position reached within every tag's row.
                GetRawStreamSamples = 0

                ' Blocks are requested until lSampleMax samples per tag have been placed, whether
                ' received or filled with negative infinity.
                Do While GetRawStreamSamples < lSampleMax

                    'Need to loop on Prophecy.GetRawStreamSamples

                    oRequest.lSamples = IIf((lSampleMax - GetRawStreamSamples) > lTrendSampleMax, _
                            lTrendSampleMax, lSampleMax - GetRawStreamSamples)

                    ' The request is a fixed part plus 4 bytes for each tag id in this batch.
                    lMsgRqstLength = ProphecyTrendSampleRqstLength + (lTagCount * 4)
                    ' Samples start after the 48-byte reply head (ProphecyTrendSampleRecvLength), so the
                    ' expected length is 48 plus 4 bytes per sample per tag.
                    lMsgLength = ProphecyTrendSampleRecvLength + ((oRequest.lSamples) * lTagCount * 4)

                    ' A positive result means a reply is in bMsgBuffer. This timeout is twice the
                    ' 5000 used by the single-message calls below.
                    If ProphecyRequest(oRequest.ToByteArray, oRequest.Header, lMsgRqstLength, lMsgLength, _
                            ProphecyGetRawStreamSampleRequest, 10000) > 0 Then

                        ' Once lFunctionStatus holds a non-zero status, later replies do not
                        ' overwrite it, so a later success cannot hide an earlier error.
                        If lFunctionStatus = 0 Then lFunctionStatus = oRequest(bMsgBuffer)

                        ' Samples is how many values per tag the reply holds, which can be fewer
                        ' than requested. SampleRateMs feeds the time step at the end of the
                        ' block.
                        lTotalSamples = oRequest.Samples(bMsgBuffer)
                        dSampleRateMs = oRequest.SampleRateMs(bMsgBuffer)
                        lBufOffset = 0

                        ' lTagNumber runs over the caller's indices for this batch: with lTagIndex
                        ' 15 and lTagCount 8, that is tags 8 to 15.
                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            For lStartIndex = GetRawStreamSamples To GetRawStreamSamples + lTotalSamples - 1

                                ' Reply data follows the head sequentially, one 4-byte Single per
                                ' sample and tag after tag, decoded in the machine's byte order.
                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = _
                                        BitConverter.ToSingle(bMsgBuffer, ProphecyTrendSampleRecvLength + lBufOffset)

                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                            'Check for sample breaks
                            For lStartIndex = GetRawStreamSamples + lTotalSamples To _
                                GetRawStreamSamples + oRequest.lSamples - 1

                                ' Each tag occupies oRequest.lSamples slots in the reply, so the
                                ' offset also moves past unfilled slots to keep the next tag
                                ' aligned. With 500 requested and 480 returned, 20 slots become
                                ' negative infinity and 80 bytes are skipped.
                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity
                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                        Next 'lTagNumber

                    Else

                        ' After a failed request, the whole block is marked negative infinity for
                        ' every tag in the batch. dSampleRateMs keeps its last value, which is 0
                        ' if no reply has yet arrived in this call.
                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            For lStartIndex = GetRawStreamSamples To GetRawStreamSamples + oRequest.lSamples - 1

                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity

                            Next 'lStartIndex

                        Next 'lTagNumber

                    End If 'ProphecyReadRequest

                    ' The requested block size is always added, even when fewer samples arrived,
                    ' so the loop ends exactly at lSampleMax. The start-time step that follows
                    ' turns milliseconds into 100-ns FILETIME ticks (x 10000) scaled by the
                    ' reduction factor. For example, 8179 samples at 100 ms with factor 1 moves
                    ' back 8,179,000,000 ticks, or 817.9 s.
                    GetRawStreamSamples = GetRawStreamSamples + oRequest.lSamples

                    'Adjust start time for next block of data
                    oRequest.dlStartTime = oRequest.dlStartTime - _
                            (oRequest.lSamples * (dSampleRateMs * 10000) * lReductionFactor)

                Loop

                'Reset tag counter for next block
                lTagCount = 0

            End If 'lTagCount = lTagMax

        Next 'lTagIndex

    End Function

    ''' <summary>
    ''' Uses the same batching, tag-major layout, negative-infinity filling and return value as
    ''' GetRawStreamSamples, but sends ProphecyGetReducedTrendSampleRequest.
    ''' </summary>
    Public Function GetReducedTrendSamples(ByVal lTagId() As Integer, ByVal dStartTime As Date, _
            ByVal lReductionFactor As Integer, ByVal lSamplesRequested As Integer, _
            ByVal fsSamples() As Single) As Integer

        Dim lMsgLength As Short
        Dim lMsgRqstLength As Short
        Dim lTagCount As Short
        Dim lBufOffset As Integer
        Dim lTagIndex As Short
        Dim lTagNumber As Short
        Dim lStartIndex As Integer
        Dim lTotalSamples As Integer

        Dim dSampleRateMs As Double

        Dim lSampleMax As Integer
        Dim lTagMax As Short
        Dim lTrendSampleMax As Short = 8179

        lTagCount = 0
        lTotalSamples = 0

        ' Same per-tag cap: the row length is limited by both lSamplesRequested and
        ' fsSamples.Length divided by the tag count.
        lSampleMax = If((lTagId.Length * lSamplesRequested) > fsSamples.Length, fsSamples.Length \ lTagId.Length, lSamplesRequested)
        lTotalSamples = IIf(lSampleMax > lTrendSampleMax, lTrendSampleMax, lSampleMax)
        ' With lSampleMax of 8179 or more, lTagMax becomes 1 and every tag gets its own batch.
        lTagMax = 32719 \ (lTotalSamples * 4)

        ClearFunctionStatus()

        Dim oRequest As New ProphecyTrendSample

        oRequest.lReductionFactor = lReductionFactor

        For lTagIndex = 0 To lTagId.Length - 1

            If lTagCount = 0 Then oRequest.Quantity = IIf((lTagId.Length - lTagIndex) > lTagMax, _
                    lTagMax, lTagId.Length - lTagIndex)

            lTagCount = lTagCount + 1
            oRequest.lTagId(lTagCount - 1) = lTagId(lTagIndex)

            ' The trigger fires on a full batch or on the last caller tag.
            If lTagCount = lTagMax Or lTagIndex = (lTagId.Length - 1) Then

                'Last tag so check all

                oRequest.dlStartTime = ToFileTime(dStartTime)

                GetReducedTrendSamples = 0

                ' The return value counts samples per tag placed so far in the current batch.
                Do While GetReducedTrendSamples < lSampleMax

                    'Need to loop on Prophecy.GetRawStreamSamples

                    oRequest.lSamples = IIf((lSampleMax - GetReducedTrendSamples) > lTrendSampleMax, _
                            lTrendSampleMax, lSampleMax - GetReducedTrendSamples)

                    lMsgRqstLength = ProphecyTrendSampleRqstLength + (lTagCount * 4)
                    ' Expected reply length assumes oRequest.lSamples values per tag after the
                    ' reply head.
                    lMsgLength = ProphecyTrendSampleRecvLength + ((oRequest.lSamples) * lTagCount * 4)

                    If ProphecyRequest(oRequest.ToByteArray, oRequest.Header, lMsgRqstLength, lMsgLength, _
                            ProphecyGetReducedTrendSampleRequest, 10000) > 0 Then

                        ' The first non-zero status seen across blocks is the one that remains.
                        If lFunctionStatus = 0 Then lFunctionStatus = oRequest(bMsgBuffer)

                        lTotalSamples = oRequest.Samples(bMsgBuffer)
                        dSampleRateMs = oRequest.SampleRateMs(bMsgBuffer)
                        lBufOffset = 0

                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            ' Only the count the server reports is copied from the reply for this
                            ' tag.
                            For lStartIndex = GetReducedTrendSamples To GetReducedTrendSamples + lTotalSamples - 1

                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = _
                                        BitConverter.ToSingle(bMsgBuffer, ProphecyTrendSampleRecvLength + lBufOffset)

                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                            'Check for sample breaks
                            For lStartIndex = GetReducedTrendSamples + lTotalSamples To _
                                GetReducedTrendSamples + oRequest.lSamples - 1

                                ' These slots are marked as breaks, and the offset still advances
                                ' so the next tag's values are read from the right place.
                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity
                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                        Next 'lTagNumber

                    Else

                        ' A failed block leaves every tag in the batch with negative infinity for
                        ' that range.
                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            For lStartIndex = GetReducedTrendSamples To GetReducedTrendSamples + oRequest.lSamples - 1

                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity

                            Next 'lStartIndex

                        Next 'lTagNumber

                    End If 'ProphecyReadRequest

                    ' Advancing by the requested count keeps rows aligned. The next block's start
                    ' time moves earlier by samples x rate x 10000 x reduction factor.
                    GetReducedTrendSamples = GetReducedTrendSamples + oRequest.lSamples

                    'Adjust start time for next block of data
                    oRequest.dlStartTime = oRequest.dlStartTime - _
                            (oRequest.lSamples * (dSampleRateMs * 10000) * lReductionFactor)

                Loop

                'Reset tag counter for next block
                lTagCount = 0

            End If 'lTagCount = lTagMax

        Next 'lTagIndex

    End Function

    ''' <summary>
    ''' Third variant of the sample reader; it differs from the other two only in sending
    ''' ProphecyGetReducedStreamSampleRequest.
    ''' </summary>
    Public Function GetReducedStreamSamples(ByVal lTagId() As Integer, ByVal dStartTime As Date, _
            ByVal lReductionFactor As Integer, ByVal lSamplesRequested As Integer, _
            ByVal fsSamples() As Single) As Integer

        Dim lMsgLength As Short
        Dim lMsgRqstLength As Short
        Dim lTagCount As Short
        Dim lBufOffset As Integer
        Dim lTagIndex As Short
        Dim lTagNumber As Short
        Dim lStartIndex As Integer
        Dim lTotalSamples As Integer

        Dim dSampleRateMs As Double

        Dim lSampleMax As Integer
        Dim lTagMax As Short
        Dim lTrendSampleMax As Short = 8179

        lTagCount = 0
        lTotalSamples = 0

        ' Rows never run past fsSamples: if tags x requested exceeds its length, each row gets
        ' fsSamples.Length \ tag count values.
        lSampleMax = If((lTagId.Length * lSamplesRequested) > fsSamples.Length, fsSamples.Length \ lTagId.Length, lSamplesRequested)
        lTotalSamples = IIf(lSampleMax > lTrendSampleMax, lTrendSampleMax, lSampleMax)
        ' Batch size is chosen so one reply of a full block still fits a Short length.
        lTagMax = 32719 \ (lTotalSamples * 4)

        ClearFunctionStatus()

        Dim oRequest As New ProphecyTrendSample

        oRequest.lReductionFactor = lReductionFactor

        For lTagIndex = 0 To lTagId.Length - 1

            If lTagCount = 0 Then oRequest.Quantity = IIf((lTagId.Length - lTagIndex) > lTagMax, _
                    lTagMax, lTagId.Length - lTagIndex)

            lTagCount = lTagCount + 1
            oRequest.lTagId(lTagCount - 1) = lTagId(lTagIndex)

            ' Sends once lTagMax tags have been gathered or the tag list is exhausted.
            If lTagCount = lTagMax Or lTagIndex = (lTagId.Length - 1) Then

                'Last tag so check all

                oRequest.dlStartTime = ToFileTime(dStartTime)

                GetReducedStreamSamples = 0

                ' Blocks repeat until the row for every tag in the batch is full.
                Do While GetReducedStreamSamples < lSampleMax

                    'Need to loop on Prophecy.GetRawStreamSamples

                    oRequest.lSamples = IIf((lSampleMax - GetReducedStreamSamples) > lTrendSampleMax, _
                            lTrendSampleMax, lSampleMax - GetReducedStreamSamples)

                    lMsgRqstLength = ProphecyTrendSampleRqstLength + (lTagCount * 4)
                    lMsgLength = ProphecyTrendSampleRecvLength + ((oRequest.lSamples) * lTagCount * 4)

                    If ProphecyRequest(oRequest.ToByteArray, oRequest.Header, lMsgRqstLength, lMsgLength, _
                            ProphecyGetReducedStreamSampleRequest, 10000) > 0 Then

                        ' An error status from an earlier block is kept over later ones.
                        If lFunctionStatus = 0 Then lFunctionStatus = oRequest(bMsgBuffer)

                        lTotalSamples = oRequest.Samples(bMsgBuffer)
                        dSampleRateMs = oRequest.SampleRateMs(bMsgBuffer)
                        lBufOffset = 0

                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            For lStartIndex = GetReducedStreamSamples To GetReducedStreamSamples + lTotalSamples - 1

                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = _
                                        BitConverter.ToSingle(bMsgBuffer, ProphecyTrendSampleRecvLength + lBufOffset)

                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                            'Check for sample breaks
                            For lStartIndex = GetReducedStreamSamples + lTotalSamples To _
                                GetReducedStreamSamples + oRequest.lSamples - 1

                                ' Missing samples at the end of a short reply become negative
                                ' infinity while the read offset keeps stepping by 4.
                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity
                                lBufOffset = lBufOffset + 4

                            Next 'lStartIndex

                        Next 'lTagNumber

                    Else

                        For lTagNumber = lTagIndex - lTagCount + 1 To lTagIndex

                            For lStartIndex = GetReducedStreamSamples To GetReducedStreamSamples + oRequest.lSamples - 1

                                ' No reply, so the requested range is marked as a break for each
                                ' batch tag.
                                fsSamples((lTagNumber * lSampleMax) + lStartIndex) = Single.NegativeInfinity

                            Next 'lStartIndex

                        Next 'lTagNumber

                    End If 'ProphecyReadRequest

                    ' The position moves by the full request, and the start time then moves back
                    ' by the block's duration in FILETIME ticks.
                    GetReducedStreamSamples = GetReducedStreamSamples + oRequest.lSamples

                    'Adjust start time for next block of data
                    oRequest.dlStartTime = oRequest.dlStartTime - _
                            (oRequest.lSamples * (dSampleRateMs * 10000) * lReductionFactor)

                Loop

                'Reset tag counter for next block
                lTagCount = 0

            End If 'lTagCount = lTagMax

        Next 'lTagIndex

    End Function

#End Region

#Region "Trends"

    ''' <summary>
    ''' Asks for one trend's times. On success it stores the first time in dFirstTime and returns
    ''' the trend time, both converted with Date.FromFileTime, which yields local time. After a
    ''' failed request dFirstTime is untouched and the result is the default Date.
    ''' </summary>
    Public Function GetRawTrendTime(ByVal lTrendId As Integer, ByRef dFirstTime As Date) As Date

        ClearFunctionStatus()

        Dim oMsg As New ProphecyTrendTime

        oMsg.lTrendId = lTrendId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyTrendTimeRqstLength, ProphecyTrendTimeRecvLength, ProphecyGetRawTrendTimeRequest, 5000) > 0 Then

            ' oMsg(bMsgBuffer) is the message's default member and yields the status from the
            ' reply.
            lFunctionStatus = oMsg(bMsgBuffer)
            dFirstTime = Date.FromFileTime(oMsg.FirstTime(bMsgBuffer))

            Return Date.FromFileTime(oMsg.TrendTime(bMsgBuffer))

        End If

    End Function

    ''' <summary>
    ''' This overload also returns the synch time; its failure behaviour is the same.
    ''' </summary>
    Public Function GetRawTrendTime(ByVal lTrendId As Integer, ByRef dSynchTime As Date, _
            ByRef dFirstTime As Date) As Date

        ClearFunctionStatus()

        Dim oMsg As New ProphecyTrendTime

        oMsg.lTrendId = lTrendId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyTrendTimeRqstLength, ProphecyTrendTimeRecvLength, ProphecyGetRawTrendTimeRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            dSynchTime = Date.FromFileTime(oMsg.SynchTime(bMsgBuffer))
            dFirstTime = Date.FromFileTime(oMsg.FirstTime(bMsgBuffer))

            Return Date.FromFileTime(oMsg.TrendTime(bMsgBuffer))

        End If

    End Function

    ''' <summary>
    ''' Same as GetRawTrendTime but sends the reduced-trend request code.
    ''' </summary>
    Public Function GetReducedTrendTime(ByVal lTrendId As Integer, ByRef dFirstTime As Date) As Date

        ClearFunctionStatus()

        Dim oMsg As New ProphecyTrendTime

        oMsg.lTrendId = lTrendId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyTrendTimeRqstLength, ProphecyTrendTimeRecvLength, ProphecyGetReducedTrendTimeRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            dFirstTime = Date.FromFileTime(oMsg.FirstTime(bMsgBuffer))

            Return Date.FromFileTime(oMsg.TrendTime(bMsgBuffer))

        End If

    End Function

    ''' <summary>
    ''' Reduced-trend overload that also fills dSynchTime; ByRef values change only when a reply
    ''' arrives.
    ''' </summary>
    Public Function GetReducedTrendTime(ByVal lTrendId As Integer, ByRef dSynchTime As Date, _
            ByRef dFirstTime As Date) As Date

        ClearFunctionStatus()

        Dim oMsg As New ProphecyTrendTime

        oMsg.lTrendId = lTrendId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyTrendTimeRqstLength, ProphecyTrendTimeRecvLength, ProphecyGetReducedTrendTimeRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            dSynchTime = Date.FromFileTime(oMsg.SynchTime(bMsgBuffer))
            dFirstTime = Date.FromFileTime(oMsg.FirstTime(bMsgBuffer))

            Return Date.FromFileTime(oMsg.TrendTime(bMsgBuffer))

        End If

    End Function

#End Region

#Region "System Info"

    ''' <summary>
    ''' Returns the class name for lBit, or Nothing when the request fails.
    ''' </summary>
    Public Function GetClassName(ByVal lBit As Integer) As String

        ClearFunctionStatus()

        Dim oMsg As New ProphecyClassName

        oMsg.lBit = lBit
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyClassNameRqstLength, ProphecyClassNameRecvLength, ProphecyGetClassNameRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            Return oMsg.ClassName(bMsgBuffer)

        End If

    End Function

#End Region

#Region "Messages"

    ''' <summary>
    ''' Copies each reply field into the function's return value. After a failed request the caller
    ''' receives the default Message value.
    ''' </summary>
    Public Function GetMessage(ByVal lMessageId As Integer) As Message

        ClearFunctionStatus()

        Dim oMsg As New ProphecyMessageInfo

        oMsg.lMessageId = lMessageId
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyMessageRqstLength, ProphecyMessageRecvLength, ProphecyGetMessageRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

            GetMessage.MessageId = oMsg.MessageId(bMsgBuffer)
            GetMessage.MessageName = oMsg.MessageName(bMsgBuffer)
            GetMessage.Type = oMsg.Type(bMsgBuffer)
            GetMessage.InputRateMs = oMsg.InputRateMs(bMsgBuffer)
            GetMessage.OutputRateMs = oMsg.OutputRateMs(bMsgBuffer)
            GetMessage.InputSize = oMsg.InputSize(bMsgBuffer)
            GetMessage.OutputSize = oMsg.OutputSize(bMsgBuffer)
            GetMessage.InputStatusSize = oMsg.InputStatusSize(bMsgBuffer)
            GetMessage.OutputStatusSize = oMsg.OutputStatusSize(bMsgBuffer)
            GetMessage.InfoSize = oMsg.InfoSize(bMsgBuffer)
            GetMessage.ConfigSize = oMsg.ConfigSize(bMsgBuffer)

        End If

    End Function

    ''' <summary>
    ''' Fills the eight ByRef status and SN values for lMessageId; when the request fails they keep
    ''' whatever the caller passed in.
    ''' </summary>
    Public Sub GetMessageStats(ByVal lMessageId As Integer, ByRef lInputStatus As Integer, _
            ByRef lInputSN As Integer, ByRef lOutputStatus As Integer, ByRef lOutputSN As Integer, _
            ByRef lInputStatusStatus As Integer, ByRef lInputStatusSN As Integer, _
            ByRef lOutputStatusStatus As Integer, ByRef lOutputStatusSN As Integer)

        ClearFunctionStatus()

        Dim oMsg As New ProphecyMessageStats

        oMsg.lMessageId = lMessageId
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyMessageStatsRqstLength, ProphecyMessageStatsRecvLength, ProphecyGetMessageStatsRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

            lInputStatus = oMsg.InputStatus(bMsgBuffer)
            lInputSN = oMsg.InputSN(bMsgBuffer)
            lOutputStatus = oMsg.OutputStatus(bMsgBuffer)
            lOutputSN = oMsg.OutputSN(bMsgBuffer)

            lInputStatusStatus = oMsg.InputStatusStatus(bMsgBuffer)
            lInputStatusSN = oMsg.InputStatusSN(bMsgBuffer)
            lOutputStatusStatus = oMsg.OutputStatusStatus(bMsgBuffer)
            lOutputStatusSN = oMsg.OutputStatusSN(bMsgBuffer)

        End If

    End Sub

#End Region

#Region "Group"

    ''' <summary>
    ''' Returns the group's ids, name and description, or the default Group value if the request
    ''' fails.
    ''' </summary>
    Public Function GetGroup(ByVal lGroupId As Integer) As Group

        ClearFunctionStatus()

        Dim oMsg As New ProphecyGroupInfo

        oMsg.lGroupId = lGroupId
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyGroupRqstLength, ProphecyGroupRecvLength, ProphecyGetGroupRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

            GetGroup.GroupId = oMsg.GroupId(bMsgBuffer)
            GetGroup.ParentGroupId = oMsg.ParentGroupId(bMsgBuffer)
            GetGroup.GroupName = oMsg.GroupName(bMsgBuffer)
            GetGroup.Description = oMsg.Description(bMsgBuffer)

        End If

    End Function

#End Region

#Region "Alias"

    ''' <summary>
    ''' Looks up one alias of a tag by index; returns Nothing when the request fails.
    ''' </summary>
    Public Function GetAliasName(ByVal lTagId As Integer, ByVal lAliasIndex As Integer) As String

        ClearFunctionStatus()

        Dim oMsg As New ProphecyAliasName

        oMsg.lTagId = lTagId
        oMsg.lAliasIndex = lAliasIndex

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyAliasNameRqstLength, ProphecyAliasNameRecvLength, ProphecyGetAliasNameRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            Return oMsg.AliasName(bMsgBuffer)

        End If

    End Function

#End Region

#Region "Handshake"

    ''' <summary>
    ''' Returns the handshake id from the reply, or -1 if the request fails; the reply status goes
    ''' to lFunctionStatus as elsewhere.
    ''' </summary>
    Public Function Handshake(ByVal lRequestTagId As Integer, ByVal lResponseTagId As Integer) As Integer

        ClearFunctionStatus()

        Dim oMsg As New ProphecyHandshake

        oMsg.lRequestTagId = lRequestTagId
        oMsg.lResponseTagId = lResponseTagId
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyHandshakeRqstLength, ProphecyHandshakeRecvLength, ProphecyHandshakeRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            Handshake = oMsg.HandshakeId(bMsgBuffer)

        Else

            Return -1

        End If

    End Function

    ''' <summary>
    ''' Named variant: tag names travel as null-terminated ASCII, and Nothing is sent as an empty
    ''' name.
    ''' </summary>
    Public Function Handshake(ByVal sRequestTagName As String, ByVal sResponseTagName As String) As Integer

        ClearFunctionStatus()

        Dim oMsg As New ProphecyHandshakeNamed

        If sRequestTagName Is Nothing Then

            oMsg.bRequestTagName(0) = 0

        Else

            'make sure length <= ProphecyTagNameLength
            If sRequestTagName.Length >= ProphecyTagNameLength Then sRequestTagName = Left(sRequestTagName, ProphecyTagNameLength - 1)

            ' Names were cut to ProphecyTagNameLength - 1 characters above, so the terminator
            ' written next always fits. ASCII encoding turns non-ASCII characters into '?'.
            ASCII.GetBytes(sRequestTagName, 0, sRequestTagName.Length, oMsg.bRequestTagName, 0)
            oMsg.bRequestTagName(sRequestTagName.Length) = 0

        End If

        If sResponseTagName Is Nothing Then

            oMsg.bResponseTagName(0) = 0

        Else

            'make sure length <= ProphecyTagNameLength
            If sResponseTagName.Length >= ProphecyTagNameLength Then sResponseTagName = Left(sResponseTagName, ProphecyTagNameLength - 1)

            ' Same encoding and truncation rule as the request name.
            ASCII.GetBytes(sResponseTagName, 0, sResponseTagName.Length, oMsg.bResponseTagName, 0)
            oMsg.bResponseTagName(sResponseTagName.Length) = 0

        End If

        ' Same -1 on failure as the id-based overload.
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyHandshakeNamedRqstLength, ProphecyHandshakeNamedRecvLength, ProphecyHandshakeNamedRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)
            Handshake = oMsg.HandshakeId(bMsgBuffer)

        Else

            Return -1

        End If

    End Function

    ''' <summary>
    ''' Returns the reply status directly rather than through lFunctionStatus, or -1 when the
    ''' request fails.
    ''' </summary>
    Public Function HandshakeStatus(ByVal lHandshakeId As Integer) As Integer

        ClearFunctionStatus()

        Dim oMsg As New ProphecyHandshakeStatus

        oMsg.lHandshakeId = lHandshakeId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyHandshakeStatusRqstLength, ProphecyHandshakeStatusRecvLength, ProphecyHandshakeStatusRequest, 5000) > 0 Then

            Return oMsg(bMsgBuffer)

        Else

            Return -1

        End If

    End Function

    ''' <summary>
    ''' Sends the same payload as Handshake(id, id) with the wait request code. There is no id to
    ''' return; only the status is stored.
    ''' </summary>
    Public Sub HandshakeWait(ByVal lRequestTagId As Integer, ByVal lResponseTagId As Integer)

        ClearFunctionStatus()

        Dim oMsg As New ProphecyHandshake

        oMsg.lRequestTagId = lRequestTagId
        oMsg.lResponseTagId = lResponseTagId

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyHandshakeRqstLength, ProphecyHandshakeRecvLength, ProphecyHandshakeWaitRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

        End If

    End Sub

    ''' <summary>
    ''' Named wait: names are encoded and truncated exactly as in the named Handshake overload.
    ''' </summary>
    Public Sub HandshakeWait(ByVal sRequestTagName As String, ByVal sResponseTagName As String)

        ClearFunctionStatus()

        Dim oMsg As New ProphecyHandshakeNamed

        If sRequestTagName Is Nothing Then

            oMsg.bRequestTagName(0) = 0

        Else

            'make sure length <= ProphecyTagNameLength
            If sRequestTagName.Length >= ProphecyTagNameLength Then sRequestTagName = Left(sRequestTagName, ProphecyTagNameLength - 1)

            ASCII.GetBytes(sRequestTagName, 0, sRequestTagName.Length, oMsg.bRequestTagName, 0)
            oMsg.bRequestTagName(sRequestTagName.Length) = 0

        End If

        If sResponseTagName Is Nothing Then

            oMsg.bResponseTagName(0) = 0

        Else

            'make sure length <= ProphecyTagNameLength
            If sResponseTagName.Length >= ProphecyTagNameLength Then sResponseTagName = Left(sResponseTagName, ProphecyTagNameLength - 1)

            ASCII.GetBytes(sResponseTagName, 0, sResponseTagName.Length, oMsg.bResponseTagName, 0)
            oMsg.bResponseTagName(sResponseTagName.Length) = 0

        End If

        ' Only the status is kept from the wait reply.
        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, ProphecyHandshakeNamedRqstLength, ProphecyHandshakeNamedRecvLength, ProphecyHandshakeNamedWaitRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

        End If

    End Sub

#End Region

#Region "Client Events"

    ''' <summary>
    ''' Registers a client event by sending the expression and up to 601 tag names, then records
    ''' each tag's status in lCompoundState. When the status is 0 and a delegate is given, the
    ''' delegate is stored under lEventId. Returns the number of tags sent, or 0 when the request
    ''' fails.
    ''' </summary>
    Public Function SetClientEventRaw(ByVal lEventId As Integer, ByVal sEventExpression As String, _
            ByVal sTagName() As String, Optional ByVal fEventDelegate As ClientEventRawDelegate = Nothing) As Short

        Dim bTagName(ProphecyTagNameLength - 1) As Byte
        Dim nTagIndex As Short, nTagIndex2 As Short, nTagIndex3 As Short
        Dim nMsgLength As Short, nMsgRecvLength As Short, nTagMax As Short = 601

        ' Tag names beyond the first 601 are ignored.
        nTagIndex = IIf(sTagName.Length > nTagMax, nTagMax, sTagName.Length)

        ' The tag count is passed to ClearFunctionStatus and also sizes ProphecySetClientEvent.
        ClearFunctionStatus(nTagIndex)

        Dim oMsg As New ProphecySetClientEvent(nTagIndex)

        oMsg.lEventId = lEventId

        Dim lIndex As Integer

        If sEventExpression Is Nothing Then

            oMsg.bEventExpression(0) = 0

        Else

            'make sure length < ProphecyExpressionLength
            If sEventExpression.Length >= ProphecyExpressionLength Then sEventExpression = Left(sEventExpression, ProphecyExpressionLength - 1)

            ' The expression was cut to ProphecyExpressionLength - 1 characters, leaving room for
            ' the terminator.
            ASCII.GetBytes(sEventExpression, 0, sEventExpression.Length, oMsg.bEventExpression, 0)
            oMsg.bEventExpression(sEventExpression.Length) = 0

        End If

        For nTagIndex3 = 0 To nTagIndex - 1

            If sTagName(nTagIndex3) Is Nothing Then

                oMsg.bTagName(nTagIndex3, 0) = 0

            Else

                'make sure length <= ProphecyTagNameLength
                If sTagName(nTagIndex3).Length >= ProphecyTagNameLength Then sTagName(nTagIndex3) = Left(sTagName(nTagIndex3), ProphecyTagNameLength - 1)

                ' Truncation above writes back into the caller's sTagName array, since the array
                ' object is shared. The name is encoded into bTagName, then copied byte by byte
                ' into this tag's row.
                ASCII.GetBytes(sTagName(nTagIndex3), 0, sTagName(nTagIndex3).Length, bTagName, 0)
                For nTagIndex2 = 0 To sTagName(nTagIndex3).Length - 1
                    oMsg.bTagName(nTagIndex3, nTagIndex2) = bTagName(nTagIndex2)
                Next
                ' After the For, nTagIndex2 equals the name length (0 for an empty name), so the
                ' terminator lands just after the last byte.
                oMsg.bTagName(nTagIndex3, nTagIndex2) = 0

            End If

            ' Every tag is registered as a 4-byte DoubleInteger at offset 0.
            oMsg.nDataType(nTagIndex3) = UHMI.Tag.DataType.DoubleInteger
            oMsg.nOffset(nTagIndex3) = 0
            oMsg.nSize(nTagIndex3) = 4

        Next

        ' The request grows by 54 bytes per tag and the reply by 8; 601 tags add 32454 and 4808
        ' bytes respectively.
        nMsgLength = ProphecySetClientEventRqstLength + (nTagIndex * 54)
        nMsgRecvLength = ProphecySetClientEventRecvLength + (nTagIndex * 8)

        If ProphecyRequest(oMsg.ToByteArray, oMsg.Header, nMsgLength, nMsgRecvLength, ProphecySetClientEventRequest, 5000) > 0 Then

            lFunctionStatus = oMsg(bMsgBuffer)

            For nTagIndex3 = 0 To nTagIndex - 1
                ' lCompoundState is indexed by position in sTagName, matching the order the names
                ' were sent.
                lCompoundState(nTagIndex3) = oMsg.TagStatus(bMsgBuffer, nTagIndex3)
            Next

            If lFunctionStatus = 0 And Not fEventDelegate Is Nothing Then

                ' An existing entry is removed first, so a second call with the same lEventId
                ' replaces its delegate instead of adding a duplicate key.
                lIndex = oClientEventRawList.IndexOfKey(lEventId)

                If lIndex >= 0 Then

                    oClientEventRawList.Remove(lEventId)

                End If

                oClientEventRawList.Add(lEventId, fEventDelegate)

                ' The timer is created only once. With period Infinite it fires a single time
                ' after ProphecyClientEventTimeout and calls CheckClientEventsRaw.
                If oClientEventRawTimer Is Nothing Then oClientEventRawTimer = New Timer(AddressOf CheckClientEventsRaw, Nothing, ProphecyClientEventTimeout, System.Threading.Timeout.Infinite)

            End If

            ' The count may be lower than sTagName.Length when the 601 cap applied.
            Return nTagIndex

        Else

            Return 0

        End If

    End Function

#End Region

End Class
