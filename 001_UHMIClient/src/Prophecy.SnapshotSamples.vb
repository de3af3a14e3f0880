' Reads tag samples out of a local snapshot file and averages them into the caller's array. It
' also sends folder-listing, file-open and file-close requests through ProphecyRequest.
' GetSnapshotSamples and GetSnapshotTime both open the first file matching a pattern, skip a
' header and a run of fixed-size group records, then walk a chain of rate records linked by file
' positions, each followed by a block header. GetSnapshotSamples also follows each block's own
' chain and loads interval buffers through ReadBlockBytes, which checks the range against the file
' length. Both walks keep a set of visited positions, so a chain that points back on itself ends
' in ArgumentOutOfRangeException. The instance methods clear the function status, build a request
' with a zero-terminated ASCII name where needed, and read results back from the shared
' bMsgBuffer.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections.Generic

Partial Friend Class Prophecy
#Region "Constants"
#End Region

#Region "Functions"


    ''' <summary>
    ''' Fills fsSamples with up to lSamplesRequested outputs per tag, reading backward in time from
    ''' dStartTime, and returns how many outputs per tag were written (0 when no file matches
    ''' sFileName). Output is tag-major: the tag at caller position k writes to k * lSamples + i.
    ''' Each output averages lReductionFactor consecutive raw sample slots. An output with no data
    ''' slots, or a tag whose info Size is 0, gets Single.NegativeInfinity. Every requested tag id
    ''' must fall within one rate record.
    ''' </summary>
    Public Shared Function GetSnapshotSamples( _
                 ByVal sDirectory As String, _
                 ByVal sFileName As String, _
                 ByVal lSnapshotTagId() As Integer, _
                 ByVal dStartTime As DateTime, _
                 ByVal lReductionFactor As Integer, _
                 ByVal lSamplesRequested As Integer, _
                 ByVal fsSamples() As Single) As Integer

        Dim lCount As Integer
        Dim lAvgCount As Integer
        Dim iInterval As Integer
        Dim iValueCount As Integer

        ' Raw sample slots still to be passed over as gaps before data is read; they count toward
        ' an output's group but add no value.
        Dim lTotalSamples As Integer
        ' Byte length of the current interval: lBlockSampleDiff samples times SnapshotByteCount.
        Dim lBlockIterationDiff As Long
        ' Number of raw samples in the current interval, either a full BlockSampleCount or the
        ' block's partial last interval.
        Dim lBlockSampleDiff As Integer
        ' Duration of the current interval in file-time ticks.
        Dim lBlockSampleCount As Long
        ' File time at the newer edge of the current interval.
        Dim lBlockStartTime As Long
        Dim lBlockIteration As Integer
        ' File position of the loaded interval buffer; 0 means no buffer was found for the current
        ' stretch.
        Dim lCurByte As Long
        ' Sample count of a block's last interval: TotalSampleCount Mod BlockSampleCount, or a
        ' full BlockSampleCount when that remainder is 0.
        Dim iTotalSamplesForInterval As Integer
        Dim lSaveOffset As Long
        ' Index of the next raw sample inside the current interval, counted from its newer edge,
        ' so 0 is the newest sample.
        Dim lCurSample As Integer


        ' A non-positive reduction factor or sample count is rejected before any file is touched.
        If lReductionFactor <= 0 Or lSamplesRequested <= 0 Then
            Throw New ArgumentOutOfRangeException()
        End If

        ' lSamples is the per-tag count actually produced: the request, reduced to an equal share
        ' of fsSamples when all tags would not fit. Example: 3 tags, 100 requested and a
        ' 240-element array give 300 > 240, so lSamples = 240 \ 3 = 80.
        Dim lSamples As Integer = CType(IIf(lSnapshotTagId.Length * _
                 lSamplesRequested > fsSamples.Length, fsSamples.Length \ _
                 lSnapshotTagId.Length, lSamplesRequested), Integer)
        Dim lSampleIndex As Integer = 0

        ' lTagId is sorted ascending, and lIndexArray is sorted along with it as Array.Sort's
        ' items array. lIndexArray therefore keeps each sorted tag's original position, so results
        ' land in the caller's order. Example: ids {7, 3, 5} sort to {3, 5, 7} with positions {1,
        ' 2, 0}.
        Dim lTagId() As Integer = CType(lSnapshotTagId.Clone(), Integer())
        Dim lIndexArray() As Integer = CType(lSnapshotTagId.Clone(), Integer())
        For lCount = 0 To lSnapshotTagId.Length - 1
            lIndexArray(lCount) = lCount
        Next lCount
        Array.Sort(lTagId, lIndexArray)

        Try

            Dim InfoFiles() As FileInfo = Nothing
            ' Any failure listing the directory, such as a bad path, surfaces as
            ' ArgumentOutOfRangeException.
            Try
                Dim DirInfo As New DirectoryInfo(sDirectory)
                InfoFiles = DirInfo.GetFiles(sFileName)
            Catch
                Throw New ArgumentOutOfRangeException()
            End Try

            ' With no matching file nothing is read, and the function returns 0.
            If InfoFiles.Length > 0 Then

                Dim pFile As FileStream = Nothing
                Dim pReader As BinaryReader = Nothing
                Try
                    ' Only the first file returned for the pattern is opened, read-only, with
                    ' others still allowed to read it.
                    pFile = New FileStream(InfoFiles(0).FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    pReader = New BinaryReader(pFile)

                    ' Read the header information

                    Dim sheader As New SnapshotHeader(pReader)
                    ' Skips GroupQuantity records of 180 bytes each; the first rate record follows
                    ' them.
                    pFile.Position += (sheader.GroupQuantity * 180)

                    ' Read the first SnapshotRate

                    Dim rate As New SnapshotRate()
                    ' rate and block are reused objects, refilled by Read at the current stream
                    ' position; a block header is read right after each rate record.
                    Dim block As New SnapshotBlock()

                    ' Times are compared as file-time ticks of 100 ns, which is why milliseconds
                    ' are multiplied by 10000 throughout.
                    Dim lDesiredStartTime As Long = dStartTime.ToFileTime()
                    ' Per sorted tag, offsetArr holds the bit position of its next value inside
                    ' abBuffer, and tagValue holds the running sum or ORed bit flags for the
                    ' output being built.
                    Dim offsetArr() As Integer = New Integer(lTagId.Length - 1) {}
                    Dim tagValue() As Object = New Object(lTagId.Length - 1) {}

                    Dim stinfo As SnapshotTagInfo
                    ' Maps tag id to its SnapshotTagInfo for the current block; SortedList.Add
                    ' throws on a duplicate key, so a tag id repeated in the request fails when
                    ' the infos are loaded.
                    Dim tagInfoList As SortedList = New SortedList()
                    Dim abBuffer() As Byte = Nothing
                    ' Every chain position followed is recorded here. A position seen twice throws
                    ' ArgumentOutOfRangeException, which bounds the walk on a file whose links
                    ' form a cycle.
                    Dim visitedFP As New HashSet(Of Long)()

                    ' Tag ids are numbered across rate records. tagOffset is the first id
                    ' belonging to the current rate and is advanced by each block's TagQuantity.
                    Dim tagOffset As Integer = 0

                    ' We'll loop until we get to a snapshot rate without
                    ' any tags associated with it (which means no more
                    ' snapshots are present in the file)
                    '----------------------------------------------------------------------------------------------------------------------
                    While True

                        ' Read in each snapshot rate
                        rate.Read(pReader)

                        ' Read in each Block
                        block.Read(pReader)

                        ' If the next snapshot block has some tags that pertain 
                        ' to the tag set we are acquiring samples from
                        ' then process it, otherwise, skip it
                        If lTagId(0) >= tagOffset AndAlso lTagId(0) < tagOffset + block.TagQuantity Then

                            ' Because lTagId is sorted, the test above on its smallest id places
                            ' the request in this rate. This test on its largest id requires every
                            ' requested tag to belong to the same rate. Example: tagOffset 10 and
                            ' TagQuantity 5 accept ids 10 to 14 only.
                            If lTagId(lTagId.Length - 1) >= tagOffset + _
                              block.TagQuantity Then Throw New ArgumentOutOfRangeException()

                            ' The span the whole request covers, in ticks: lSamples outputs times
                            ' lReductionFactor raw samples each. Example: 10 samples, a 1000 ms
                            ' rate and factor 2 give 10*1000*2*10000 = 200,000,000 ticks (20 s),
                            ' so lEndDataTime lies 20 s before the start.
                            Dim lBlockTimeDiff As Long = CType(CType(lSamples, Long) * _
                              rate.SampleRateMs * CType(lReductionFactor, Long) * 10000, Long)

                            ' Reading runs backward, from lDesiredStartTime down to lEndDataTime.
                            Dim lEndDataTime As Long = lDesiredStartTime - lBlockTimeDiff

                            ' Tracks the older edge of the stretch already accounted for. Before
                            ' any block is used it equals the desired start, and gap counts are
                            ' measured from it.
                            Dim lStartSampleTime As Long = lDesiredStartTime

                            ' The first block examined for the matching rate finds tag infos at
                            ' stride 240 plus 216. Blocks reached later use stride 24. This flag
                            ' selects the formula and is cleared after the first pass.
                            Dim bRetrieveOverbundarySamples As Boolean = True
                            '----------------------------------------------------------------------------------------------------------------------
                            While True

                                ' Example: TotalSampleCount 250 with BlockSampleCount 100 gives a
                                ' 50-sample last interval; 300 with 100 gives 0, which is replaced
                                ' by a full 100.
                                iTotalSamplesForInterval = _
                                  block.TotalSampleCount Mod block.BlockSampleCount
                                If iTotalSamplesForInterval = 0 Then
                                    iTotalSamplesForInterval = block.BlockSampleCount
                                End If

                                ' Duration of that partial interval in ticks; it widens the
                                ' block's FirstDataTime bound in the test below.
                                Dim lBlockSampleTimeDiff As Long = CType(CType(iTotalSamplesForInterval, Long) * _
                                  rate.SampleRateMs * 10000, Long)

                                ' If the sample requested is inside the snapshot block search for the first sample to be return
                                If block.FirstDataTime <> -1 And lDesiredStartTime > block.FirstDataTime - _
                                  lBlockSampleTimeDiff Then

                                    ' If the requested sample is greater than the last sample of the block, this block is ignored
                                    If lDesiredStartTime <= block.LastDataTime Then

                                        ' Samples are expressed as block relative values
                                        lBlockIteration = CType((block.LastDataTime - lDesiredStartTime) \ _
                                          CType(CType(block.BlockSampleCount, Long) * rate.SampleRateMs * _
                                          CType(10000, Long), Long), Integer)
                                        ' The desired time is inside the block. lBlockIteration
                                        ' counts the whole intervals between it and LastDataTime.
                                        ' The interval reached is the partial one when its samples
                                        ' would pass TotalSampleCount. Example: 100-sample
                                        ' intervals at 1000 ms (100 s each), desired
                                        ' LastDataTime-230 s and total 250 give iteration 2, and
                                        ' 100*3 = 300 > 250 gives 50 samples.
                                        lBlockSampleDiff = IIf((block.BlockSampleCount * (lBlockIteration + 1)) > _
                                          block.TotalSampleCount, iTotalSamplesForInterval, _
                                          block.BlockSampleCount)

                                        ' Byte size of the interval to load.
                                        lBlockIterationDiff = lBlockSampleDiff * _
                                        CType(block.SnapshotByteCount, Long)

                                        lBlockSampleCount = CType(lBlockSampleDiff * rate.SampleRateMs * 10000 _
                                          , Long)
                                        lTotalSamples = 0
                                        ' Continuing the example: lBlockStartTime = LastDataTime -
                                        ' 200 s, and lStartSampleTime is 50 samples older, at -250
                                        ' s.
                                        lBlockStartTime = CType(block.LastDataTime - CType(lBlockIteration, Long) * _
                                          (CType(block.BlockSampleCount, Long) * rate.SampleRateMs * 10000) _
                                          , Long)
                                        lStartSampleTime = lBlockStartTime - lBlockSampleCount
                                        ' Continuing: 30 s between the interval's newer edge and
                                        ' the desired time, over 1 s per sample, gives lCurSample
                                        ' 30.
                                        lCurSample = _
                                            CType((lBlockStartTime - lDesiredStartTime) \ CType(rate.SampleRateMs * 10000, Long), _
                                            Integer)
                                        ' Intervals follow one another from LastDataFP, newest
                                        ' first, each BlockSampleCount*SnapshotByteCount bytes
                                        ' long, so iteration 2 starts two full intervals past
                                        ' LastDataFP.
                                        lCurByte = block.LastDataFP + CType(lBlockIteration, Long) * _
                                          CType(block.BlockSampleCount, Long) * _
                                          block.SnapshotByteCount

                                        ' For first sample interval, get the last sample in the block
                                    Else

                                        ' If there a next block fp, view it
                                        If lEndDataTime <= block.LastDataTime Then
                                            ' The desired start is newer than the block's last
                                            ' data, but the window reaches into it. Reading begins
                                            ' at the newest interval, after counting the empty
                                            ' slots between the start and LastDataTime.
                                            lBlockIteration = 0
                                            lBlockSampleDiff = block.BlockSampleCount
                                            lBlockIterationDiff = lBlockSampleDiff * _
                                              CType(block.SnapshotByteCount, Long)
                                            lBlockSampleCount = CType(lBlockSampleDiff * rate.SampleRateMs * 10000, _
                                              Long)
                                            ' Gap slots: a start 5 s after LastDataTime at 1000 ms
                                            ' gives 50,000,000 / 10,000,000 = 5 slots that produce
                                            ' no value.
                                            lTotalSamples = _
                                              CType((lStartSampleTime - block.LastDataTime) / (rate.SampleRateMs * _
                                              10000), Integer)
                                            lBlockStartTime = block.LastDataTime
                                            lStartSampleTime = lBlockStartTime - lBlockSampleCount
                                            lCurSample = 0
                                            lCurByte = block.LastDataFP
                                        Else
                                            ' The whole window is newer than this block's data, so
                                            ' every slot in it is a gap and no buffer is loaded.
                                            lTotalSamples = _
                                              CType((lStartSampleTime - lEndDataTime) / (rate.SampleRateMs * 10000), _
                                              Integer)
                                            lCurByte = 0
                                        End If
                                    End If
                                    ' Tag infos and the buffer are loaded only when a data
                                    ' position was found.
                                    If lCurByte > 0 Then

                                        ' List for select tags and sort by tag info offset
                                        tagInfoList.Clear()
                                        ' Save the current file position
                                        lSaveOffset = pFile.Position

                                        ' Read each tag info
                                        For lCount = 0 To lTagId.Length - 1
                                            ' The tag-info table starts right after the block
                                            ' header. Each tag's record is found by its index
                                            ' within the rate, which the expression reduces to
                                            ' tagId - tagOffset. Example: tagOffset 10 and tag 12
                                            ' give index 2, read at 2*240+216 on the first pass or
                                            ' at 2*24 later.
                                            If bRetrieveOverbundarySamples Then
                                                pFile.Position = lSaveOffset + ((block.TagQuantity - _
                                                  ((tagOffset + block.TagQuantity) - lTagId(lCount))) * 240) + 216
                                            Else
                                                pFile.Position = lSaveOffset + ((block.TagQuantity - _
                                                  ((tagOffset + block.TagQuantity) - lTagId(lCount))) * 24)
                                            End If
                                            stinfo = New SnapshotTagInfo(pReader)
                                            tagInfoList.Add(lTagId(lCount), stinfo)
                                        Next lCount

                                        For lCount = 0 To lTagId.Length - 1
                                            ' Bit offset of the tag's first value. Each tag's
                                            ' values for the interval are stored together,
                                            ' starting at BlockOffset times the interval's sample
                                            ' count. Each sample takes Size bits for Bit tags and
                                            ' Size bytes otherwise. Example: BlockOffset 4, 100
                                            ' samples, a 2-byte tag and lCurSample 30 give 4*100 +
                                            ' 30*16 = 880 bits, which is byte 110.
                                            offsetArr(lCount) = CType(tagInfoList(lTagId(lCount)).BlockOffset * lBlockSampleDiff + _
                                              lCurSample * _
                                                  IIf( _
                                                    tagInfoList(lTagId(lCount)).DataType = UHMI.Tag.DataType.Bit, _
                                                      tagInfoList(lTagId(lCount)).Size, _
                                                      tagInfoList(lTagId(lCount)).Size * 8 _
                                                    ) _
                                            , Integer)
                                        Next lCount

                                        ' Loads the whole interval at once; ReadBlockBytes rejects
                                        ' a range that lies outside the file.
                                        abBuffer = ReadBlockBytes(pFile, pReader, lCurByte, lBlockIterationDiff)

                                    End If

                                    ' Get the required tag values for each sample
                                    lAvgCount = 0
                                    ' lAvgCount counts raw slots consumed in this pass. iInterval
                                    ' is the cumulative slot count at which the current output is
                                    ' complete, and it grows by lReductionFactor per output.
                                    iInterval = lReductionFactor
                                    ' Runs until all lSamples outputs exist. Gap slots count
                                    ' toward each group, so outputs covering only gaps still
                                    ' advance.
                                    While lSampleIndex < lSamples
                                        For lCount = 0 To lTagId.Length - 1
                                            tagValue(lCount) = 0
                                        Next lCount
                                        ' Counts slots that held data; it is the divisor of the
                                        ' average.
                                        iValueCount = 0
                                        While lAvgCount < iInterval
                                            lAvgCount = lAvgCount + 1
                                            ' A pending gap slot is consumed without adding to the
                                            ' sums.
                                            If lTotalSamples > 0 Then
                                                lTotalSamples = lTotalSamples - 1
                                            Else
                                                iValueCount = iValueCount + 1
                                                For lCount = 0 To lTagId.Length - 1
                                                    ' A tag whose info Size is 0 contributes nothing,
                                                    ' and its output becomes NegativeInfinity.
                                                    If tagInfoList(lTagId(lCount)).Size = 0 Then
                                                        Continue For
                                                    End If
                                                    Select Case CType(tagInfoList(lTagId(lCount)).DataType, UHMI.Tag.DataType)
                                                        Case UHMI.Tag.DataType.Bit

                                                            ' For a Bit tag, bit (offset Mod 8) of byte (offset
                                                            ' \ 8) is tested, and the matching BitMask flag is
                                                            ' ORed into the group's value instead of being
                                                            ' summed.
                                                            If (abBuffer(offsetArr(lCount) \ 8) And CType(Math.Pow(2, (offsetArr(lCount) Mod 8)), Byte)) Then
                                                                tagValue(lCount) = CType(tagValue(lCount), Byte) Or CType(UHMI.Tag.BitMask.True, Byte)
                                                            Else
                                                                tagValue(lCount) = CType(tagValue(lCount), Byte) Or CType(UHMI.Tag.BitMask.False, Byte)
                                                            End If
                                                            offsetArr(lCount) = offsetArr(lCount) + 1
                                                        Case UHMI.Tag.DataType.UInteger8
                                                            ' Numeric types add the value read at byte offset \
                                                            ' 8, then advance the bit offset by the type's
                                                            ' width.
                                                            tagValue(lCount) = tagValue(lCount) + abBuffer(offsetArr(lCount) \ 8)
                                                            offsetArr(lCount) = offsetArr(lCount) + 8
                                                        Case UHMI.Tag.DataType.Integer16
                                                            tagValue(lCount) = tagValue(lCount) + BitConverter.ToInt16(abBuffer, offsetArr(lCount) \ 8)
                                                            offsetArr(lCount) = offsetArr(lCount) + 16
                                                        Case UHMI.Tag.DataType.Float32
                                                            tagValue(lCount) = tagValue(lCount) + BitConverter.ToSingle(abBuffer, offsetArr(lCount) \ 8)
                                                            offsetArr(lCount) = offsetArr(lCount) + 32
                                                        Case UHMI.Tag.DataType.Integer32
                                                            tagValue(lCount) = tagValue(lCount) + BitConverter.ToInt32(abBuffer, offsetArr(lCount) \ 8)
                                                            offsetArr(lCount) = offsetArr(lCount) + 32
                                                        Case UHMI.Tag.DataType.Float64
                                                            tagValue(lCount) = tagValue(lCount) + BitConverter.ToDouble(abBuffer, offsetArr(lCount) \ 8)
                                                            offsetArr(lCount) = offsetArr(lCount) + 64
                                                    End Select
                                                Next lCount
                                                ' Moves to the next, older sample. The next interval
                                                ' is located when this one is used up and more slots
                                                ' are still needed, for this output or for later
                                                ' ones.
                                                lCurSample = lCurSample + 1
                                                If (lCurSample > (lBlockSampleDiff - 1)) And _
                                                  ((lAvgCount < iInterval) Or (lSampleIndex + 1 < lSamples)) Then
                                                    ' Another interval of this block remains if it would
                                                    ' not start before FirstDataTime. It lies
                                                    ' lBlockIterationDiff bytes further on, and its
                                                    ' length is recomputed because the block's last
                                                    ' interval may be partial.
                                                    If (lBlockStartTime - lBlockSampleCount) >= block.FirstDataTime Then
                                                        lCurByte = lCurByte + lBlockIterationDiff
                                                        lBlockIteration = lBlockIteration + 1
                                                        lBlockSampleDiff = _
                                                          CType( _
                                                            IIf( _
                                                              (block.BlockSampleCount * (lBlockIteration + 1)) > _
                                                                block.TotalSampleCount, _
                                                              iTotalSamplesForInterval, block.BlockSampleCount), Integer)
                                                        lBlockIterationDiff = _
                                                          lBlockSampleDiff * CType(block.SnapshotByteCount, Long)
                                                        lBlockSampleCount = CType(lBlockSampleDiff * _
                                                          rate.SampleRateMs * 10000, Long)
                                                        ' The finished interval's older edge becomes the
                                                        ' newer edge of the next one.
                                                        lBlockStartTime = lStartSampleTime
                                                        lStartSampleTime = lStartSampleTime - lBlockSampleCount
                                                    Else
                                                        ' No older interval remains here. The block chain is
                                                        ' followed, or, when there is none, the rest of the
                                                        ' window is treated as gap slots.
                                                        lCurByte = 0
                                                        If block.NextFP > 0 Then
                                                            ' Same cycle guard as the outer walk.
                                                            If Not visitedFP.Add(block.NextFP) Then Throw New ArgumentOutOfRangeException()
                                                            pFile.Position = block.NextFP
                                                            block.Read(pReader)
                                                            iTotalSamplesForInterval = _
                                                              block.TotalSampleCount Mod block.BlockSampleCount
                                                            If iTotalSamplesForInterval = 0 Then
                                                                iTotalSamplesForInterval = block.BlockSampleCount
                                                            End If
                                                            lBlockSampleTimeDiff = CType(CType(iTotalSamplesForInterval, Long) * _
                                                              rate.SampleRateMs * 10000, Long)
                                                            ' The window reaches the new block. Reading starts
                                                            ' from its newest interval, after the gap slots
                                                            ' between lStartSampleTime and its LastDataTime, and
                                                            ' tag infos are reloaded with the 24-byte stride.
                                                            If lEndDataTime <= block.LastDataTime Then
                                                                lBlockIteration = 0
                                                                lBlockSampleDiff = block.BlockSampleCount
                                                                lBlockIterationDiff = lBlockSampleDiff * _
                                                                  CType(block.SnapshotByteCount, Long)
                                                                lBlockSampleCount = CType(lBlockSampleDiff * _
                                                                  rate.SampleRateMs * 10000, Long)
                                                                lTotalSamples = _
                                                                  CType((lStartSampleTime - block.LastDataTime) / ( _
                                                                  rate.SampleRateMs * 10000), Integer)
                                                                lBlockStartTime = block.LastDataTime
                                                                lStartSampleTime = lBlockStartTime - lBlockSampleCount
                                                                lCurByte = block.LastDataFP


                                                                tagInfoList.Clear()
                                                                ' Save the current file position
                                                                lSaveOffset = pFile.Position

                                                                ' Read each tag info
                                                                For lCount = 0 To lTagId.Length - 1
                                                                    pFile.Position = lSaveOffset + ((block.TagQuantity - _
                                                                      ((tagOffset + block.TagQuantity) - lTagId(lCount))) * 24)
                                                                    stinfo = New SnapshotTagInfo(pReader)
                                                                    tagInfoList.Add(lTagId(lCount), stinfo)
                                                                Next lCount


                                                            Else
                                                                ' The window ends before the new block's data, so
                                                                ' the remaining slots are gaps.
                                                                lTotalSamples = _
                                                                  CType((lStartSampleTime - lEndDataTime) / ( _
                                                                  rate.SampleRateMs * 10000), Integer)
                                                            End If
                                                        Else
                                                            lTotalSamples = _
                                                              CType((lStartSampleTime - lEndDataTime) / (rate.SampleRateMs * _
                                                              10000), Integer)
                                                        End If
                                                    End If
                                                    ' A freshly loaded interval is read from its newest
                                                    ' sample, so offsets start at each tag's base with
                                                    ' no sample term.
                                                    lCurSample = 0
                                                    If lCurByte > 0 Then
                                                        For lCount = 0 To lTagId.Length - 1
                                                            offsetArr(lCount) = CType(tagInfoList(lTagId(lCount)).BlockOffset * _
                                                                lBlockSampleDiff, Integer)
                                                        Next lCount
                                                        abBuffer = ReadBlockBytes(pFile, pReader, lCurByte, lBlockIterationDiff)

                                                    End If
                                                End If
                                            End If
                                        End While


                                        ' Average the values for the sample and store them in the user array
                                        Do
                                            ' Writes one output per tag, in the caller's order,
                                            ' through lIndexArray.
                                            For lCount = 0 To lTagId.Length - 1
                                                ' A group with no data slots (all gaps), or a
                                                ' zero-size tag, yields NegativeInfinity.
                                                If (iValueCount = 0) OrElse tagInfoList(lTagId(lCount)).Size = 0 _
                                                    Then
                                                    fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = Single.NegativeInfinity
                                                Else
                                                    Select Case CType(tagInfoList(lTagId(lCount)).DataType, UHMI.Tag.DataType)
                                                        Case UHMI.Tag.DataType.Bit
                                                            ' A Bit output is Offset when no flag was ORed in,
                                                            ' and Scale + Offset otherwise.
                                                            If CType(tagValue(lCount), Byte) = 0 Then
                                                                fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                                CType(tagInfoList(lTagId(lCount)).Offset, Single)
                                                            Else
                                                                fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                                CType(tagInfoList(lTagId(lCount)).Scale + _
                                                                tagInfoList(lTagId(lCount)).Offset, Single)
                                                            End If
                                                        Case UHMI.Tag.DataType.UInteger8
                                                            ' Numeric outputs are the mean of the data slots,
                                                            ' scaled and offset: sum / iValueCount * Scale +
                                                            ' Offset. Example: sum 30 over 3 values with Scale
                                                            ' 0.5 and Offset 1 gives 6.
                                                            fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                            CType(CType(tagValue(lCount), Short) / iValueCount * _
                                                              tagInfoList(lTagId(lCount)).Scale + _
                                                              tagInfoList(lTagId(lCount)).Offset, Single)
                                                        Case UHMI.Tag.DataType.Integer16
                                                            fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                            CType(CType(tagValue(lCount), Integer) / iValueCount * _
                                                              tagInfoList(lTagId(lCount)).Scale + _
                                                              tagInfoList(lTagId(lCount)).Offset, Single)
                                                        Case UHMI.Tag.DataType.Float32
                                                            fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                            CType(CType(tagValue(lCount), Double) / iValueCount * _
                                                              tagInfoList(lTagId(lCount)).Scale + _
                                                              tagInfoList(lTagId(lCount)).Offset, Single)
                                                        Case UHMI.Tag.DataType.Integer32
                                                            fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                            CType(CType(tagValue(lCount), Long) / iValueCount * _
                                                              tagInfoList(lTagId(lCount)).Scale + _
                                                              tagInfoList(lTagId(lCount)).Offset, Single)
                                                        Case UHMI.Tag.DataType.Float64
                                                            fsSamples(lIndexArray(lCount) * lSamples + lSampleIndex) = _
                                                            CType(CType(tagValue(lCount), Double) / iValueCount * _
                                                              tagInfoList(lTagId(lCount)).Scale + _
                                                              tagInfoList(lTagId(lCount)).Offset, Single)
                                                    End Select
                                                End If
                                            Next lCount
                                            ' Advances to the next output, whose group ends
                                            ' lReductionFactor slots later.
                                            lSampleIndex = lSampleIndex + 1
                                            iInterval = iInterval + lReductionFactor
                                        Loop While iInterval <= lAvgCount And lSampleIndex < lSamples
                                    End While
                                End If

                                ' Blocks after the first use the 24-byte tag-info stride.
                                bRetrieveOverbundarySamples = False

                                ' Read the next snapshot block
                                ' ----------------------------------------
                                If (block.NextFP > 0) And (lSampleIndex < lSamples) Then
                                    ' The block chain is followed while outputs are still missing;
                                    ' a block that failed the time test is passed over this way.
                                    If Not visitedFP.Add(block.NextFP) Then Throw New ArgumentOutOfRangeException()
                                    pFile.Position = block.NextFP
                                    block.Read(pReader)
                                Else
                                    Exit While
                                End If
                            End While

                        End If


                        ' Read the next snapshot rate
                        ' ----------------------------------------
                        tagOffset += block.TagQuantity
                        ' Moves on to the next rate record once tagOffset has absorbed this rate's
                        ' tags. The walk stops at the end of the chain or once every output is
                        ' written.
                        If (rate.NextFP > 0) And (lSampleIndex < lSamples) Then
                            If Not visitedFP.Add(rate.NextFP) Then Throw New ArgumentOutOfRangeException()
                            pFile.Position = rate.NextFP
                            'Read the next SnapshotRate
                        Else
                            Exit While
                        End If
                    End While

                Catch ex As Exception
                    Throw ex
                Finally
                    ' The reader and stream are closed whether the walk finishes or throws.
                    If (pReader IsNot Nothing) Then pReader.Close()
                    If (pFile IsNot Nothing) Then pFile.Close()
                End Try

            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Number of outputs written per tag; it is below lSamples when no block on the chains
        ' passed the time test.
        Return lSampleIndex
    End Function

    ''' <summary>
    ''' Returns the LastDataTime, converted to local time by DateTime.FromFileTime, of the block
    ''' after the lTrendId-th rate record, counting from 0, in the first file matching sFileName.
    ''' With no matching file the default DateTime is returned. ArgumentOutOfRangeException is
    ''' thrown when the rate chain ends (NextFP = -1) before that index, or when it points back to a
    ''' visited position. A negative index never matches.
    ''' </summary>
    Public Shared Function GetSnapshotTime( _
             ByVal sDirectory As String, _
             ByVal sFileName As String, _
             ByVal lTrendId As Integer) As DateTime

        Dim res As New DateTime()

        Try

            Dim infoFiles() As FileInfo = Nothing
            Try
                Dim DirInfo As New DirectoryInfo(sDirectory)
                infoFiles = DirInfo.GetFiles(sFileName)
            Catch
                Throw New ArgumentOutOfRangeException()
            End Try

            If infoFiles.Length > 0 Then

                Dim pFile As FileStream = Nothing
                Dim pReader As BinaryReader = Nothing
                Try
                    pFile = New FileStream(infoFiles(0).FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    pReader = New BinaryReader(pFile)

                    ' Read the header information

                    Dim sheader As New SnapshotHeader(pReader)
                    ' Same layout as GetSnapshotSamples: a header, then 180-byte group records,
                    ' then the first rate record.
                    pFile.Position += (sheader.GroupQuantity * 180)

                    ' Read the first SnapshotRate

                    Dim srate As New SnapshotRate()

                    Dim sblock As New SnapshotBlock()

                    Dim iCount As Integer = 0
                    Dim visitedFP As New HashSet(Of Long)()

                    While True
                        ' Read in each snapshot rate
                        srate.Read(pReader)

                        ' Block headers of other rates are never read; the walk jumps straight to
                        ' NextFP.
                        If iCount = lTrendId Then

                            ' Read in each Block
                            sblock.Read(pReader)

                            res = DateTime.FromFileTime(sblock.LastDataTime)

                            Exit While
                        End If

                        iCount = iCount + 1

                        ' Read the next snapshot rate
                        If srate.NextFP <> -1 AndAlso Not visitedFP.Add(srate.NextFP) Then Throw New ArgumentOutOfRangeException()
                        ' -1 marks the end of the rate chain here, and a repeated position is
                        ' rejected before the jump.
                        If srate.NextFP <> -1 Then pFile.Position = srate.NextFP

                        ' Reaching the end without finding lTrendId counts as an out-of-range
                        ' request.
                        If srate.NextFP = -1 Then Throw New ArgumentOutOfRangeException()

                    End While

                Catch ex As Exception
                    Throw ex
                Finally
                    If (pReader IsNot Nothing) Then pReader.Close()
                    If (pFile IsNot Nothing) Then pFile.Close()
                End Try

            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Seeks to lPosition and returns lByteCount bytes after checking that the whole range lies
    ''' inside the file. A bad position or length stored in the file therefore gives
    ''' ArgumentOutOfRangeException rather than a short read. The length test subtracts from the
    ''' file length instead of adding position and count.
    ''' </summary>
    Private Shared Function ReadBlockBytes(ByVal pFile As FileStream, ByVal pReader As BinaryReader, _
                 ByVal lPosition As Long, ByVal lByteCount As Long) As Byte()
        If lPosition < 0 OrElse lByteCount < 0 OrElse lPosition > pFile.Length OrElse _
          lByteCount > pFile.Length - lPosition Then
            Throw New ArgumentOutOfRangeException()
        End If
        pFile.Position = lPosition
        Return pReader.ReadBytes(CType(lByteCount, Integer))
    End Function
  
    ' Returns a Sorted List with the file name as the key and a File
    ' object as the object
    Public Function GetFolderFiles(ByVal sFolder As String) As _
      SortedList
        Dim i, j As Short
        Dim bFolder(ProphecyMaxPathLength - 1) As Byte
        Dim nResults As Short
        Dim nStruct As Short
        Dim nRecvLength As Short
        Dim slstReturn As New SortedList()
        Dim file As UHMI.File
        nStruct = 110

        ClearFunctionStatus()
        Dim ffiles As New ProphecyFolderFiles(nStruct)

        ffiles.nStartIndex = 0

        ' A Nothing folder is sent as an empty zero-terminated name.
        If sFolder Is Nothing Then
            ffiles.bFolder(0) = 0
        Else
            ' Names of ProphecyMaxPathLength characters or more are cut to 259 before ASCII
            ' encoding.
            If (sFolder.Length >= ProphecyMaxPathLength) Then _
              sFolder = Left(sFolder, 259)
            System.Text.Encoding.ASCII.GetBytes(sFolder, 0, sFolder.Length, bFolder, 0)
            For i = 0 To sFolder.Length - 1
                ffiles.bFolder(i) = bFolder(i)
            Next
            ' After the For loop, i equals the name length, so the terminating zero goes right
            ' after the last character, at index 0 for an empty name.
            ffiles.bFolder(i) = 0
        End If

        ' The receive length grows by 296 bytes per file entry, for nFileQty entries, on top of
        ' the fixed reply length.
        nRecvLength = CType((ProphecyFolderFilesRecvLength + (ffiles.nFileQty * 296)), Short)

        Do
            ' Files are fetched in pages. Each request starts at nStartIndex, and the loop repeats
            ' while a reply comes back full (nResults of at least nFileQty), advancing the start
            ' by the count received.
            If ProphecyRequest(ffiles.ToByteArray, ffiles.Header, ProphecyFolderFilesRqstLength, _
              nRecvLength, ProphecyFolderFilesRequest, 5000) > 0 Then
                ' lFunctionStatus is taken from a reply only while it is still 0, so a later page
                ' does not overwrite an earlier nonzero status.
                If (lFunctionStatus = 0) Then lFunctionStatus = ffiles(Me.bMsgBuffer)
                nResults = ffiles.Quantity(Me.bMsgBuffer)
                For j = 0 To nResults - 1
                    file.FileName = ffiles.FileName(Me.bMsgBuffer, j)
                    file.Attributes = ffiles.Attributes(Me.bMsgBuffer, j)
                    ' Times in the reply are file-time values, converted to local DateTime.
                    file.CreationTime = DateTime.FromFileTime(ffiles.CreationTime(Me.bMsgBuffer, j))
                    file.LastAccessTime = DateTime.FromFileTime(ffiles.LastAccessTime(Me.bMsgBuffer, j))
                    file.WriteTime = DateTime.FromFileTime(ffiles.WriteTime(Me.bMsgBuffer, j))
                    file.Size = ffiles.Size(Me.bMsgBuffer, j)
                    ' Keyed by file name; SortedList.Add throws if the same name arrives twice
                    ' across pages.
                    slstReturn.Add(file.FileName, file)
                Next
            Else
                ' A failed request returns the files gathered so far instead of throwing.
                Return slstReturn
            End If
            ffiles.nStartIndex = ffiles.nStartIndex + nResults
        Loop While nResults >= ffiles.nFileQty
        Return slstReturn
    End Function

    ' Open the file from the DSC PC, and returns the file length
    Private Function OpenFile(ByVal sFileName As String, ByRef dlFileSize As Long) As Long
        Dim i As Short
        Dim bFileName(ProphecyMaxPathLength - 1) As Byte
        ClearFunctionStatus()
        Dim ofile As New ProphecyOpenFile()
        ' Name handling matches GetFolderFiles: Nothing becomes an empty zero-terminated name, and
        ' long names are cut to 259 characters.
        If sFileName Is Nothing Then
            ofile.bFileName(0) = 0
        Else
            If (sFileName.Length >= ProphecyMaxPathLength) Then _
              sFileName = Left(sFileName, 259)
            System.Text.Encoding.ASCII.GetBytes(sFileName, 0, sFileName.Length, bFileName, 0)
            For i = 0 To sFileName.Length - 1
                ofile.bFileName(i) = bFileName(i)
            Next
            ofile.bFileName(i) = 0
        End If

        ' On success the reply supplies the status, the size through dlFileSize, and the handle as
        ' the result. On failure -1 is returned and dlFileSize keeps its passed value.
        If ProphecyRequest(ofile.ToByteArray, ofile.Header, ProphecyOpenFileRqstLength, _
          ProphecyOpenFileRecvLength, ProphecyOpenFileRequest, 5000) > 0 Then
            lFunctionStatus = ofile(Me.bMsgBuffer)
            dlFileSize = ofile.FileSize(Me.bMsgBuffer)
            Return (ofile.FileHandle(Me.bMsgBuffer))
        Else
            Return -1
        End If
    End Function
    ' Closes the file on the DSC PC
    Private Sub CloseFile(ByVal dlFileHandle As Long)
        ClearFunctionStatus()
        Dim cfile As New ProphecyCloseFile()
        cfile.dlFileHandle = dlFileHandle
        ' lFunctionStatus is updated only when the request gets a reply.
        If ProphecyRequest(cfile.ToByteArray, cfile.Header, ProphecyCloseFileRqstLength, _
          ProphecyCloseFileRecvLength, ProphecyCloseFileRequest, 5000) > 0 Then
            lFunctionStatus = cfile(Me.bMsgBuffer)
        End If
    End Sub

#End Region


End Class
