Imports System.IO
Imports System.Text
Imports System.Threading

''' <summary>
''' SIGMA's jobs through its public methods against the SigmaServer stand-in, one server a test.
''' </summary>
Public Class SigmaJobTests
    Implements IDisposable

    Private Const SIGMABadTagId As Short = 22534
    Private Const SIGMAHandshakeInProgress As Short = 16899
    Private Const SIGMAHandshakeTimeout As Short = 18946

    ''' <summary>
    ''' Each line describes one tag: name, id, type, scale, offset, starting value, and a last flag
    ''' set only for TEMP, the tag later found with bException. Scaled = raw × scale + offset, so
    ''' LEVEL starts at 4250 × 0.01 − 5 = 37.5.
    ''' </summary>
    Private Shared ReadOnly sTags As String = String.Join(vbLf,
        "LEVEL, 2, DoubleInteger, 0.01, -5, 4250, 0",
        "SPEED, 3, SingleInteger, 0.1, 0, 1200, 0",
        "TEMP, 5, DoubleInteger, 1, 0, 0, 1",
        "BATCH, 6, Character, 1, 0, LOT-0001, 0",
        "HS_REQ, 7, SingleInteger, 1, 0, 0, 0",
        "HS_RSP, 8, SingleInteger, 1, 0, 0, 0")

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own file, which Dispose deletes.
    ''' </summary>
    Private ReadOnly sFile As String = Path.Combine(Path.GetTempPath(), "sigma-tags-" & Guid.NewGuid().ToString("N") & ".txt")

    Private Function Start(Optional ByVal nPort As Integer = 0) As StandIn
        ' The table is rewritten on every start, so a server restarted on the same port holds the
        ' starting values again.
        File.WriteAllText(sFile, sTags)
        ' The path is quoted so that a temp path containing spaces stays one argument. nPort lets
        ' the last test bring a server back on the port the client still uses.
        Return New StandIn("SigmaServer", """" & sFile & """", nPort)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(sFile)
    End Sub

    Private Shared Function Connect(ByVal oServer As StandIn) As SIGMA
        Dim oSigma As New SIGMA("127.0.0.1", oServer.Port)
        ' The constructor returns before the connect exchange finishes, so each test waits for
        ' Connected before its first request.
        Assert.True(WaitFor(Function() oSigma.oConnectionState = SIGMA.ConnectionState.Connected))
        Return oSigma
    End Function

    <Fact>
    Public Sub RawAndScaledValuesByIdAndNameFollowScaleAndOffset()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            Assert.Equal(1000.0, oSigma.fdTrendSampleRate)
            ' Nothing stands in for both ByRef first-time outputs; the server time must be within
            ' five seconds of the test's clock.
            Assert.InRange(oSigma.GetServerTime(Nothing, Nothing), Date.Now.AddSeconds(-5), Date.Now.AddSeconds(5))
            Dim lId As Integer = oSigma.GetTagId("LEVEL")
            Assert.Equal(2, lId)
            Assert.Equal(4250, oSigma.GetRawTagValue(lId))
            Assert.Equal(37.5, oSigma.GetScaledTagValue("LEVEL"), 6)
            oSigma.SetRawTagValue(lId, 5000)
            Assert.Equal(5000, oSigma.GetRawTagValue("LEVEL"))
            ' 5000 × 0.01 − 5 = 45.
            Assert.Equal(45.0, oSigma.GetScaledTagValue(lId), 6)
            oSigma.SetScaledTagValue("LEVEL", 100.0)
            ' A scaled write is turned back into raw: (100 + 5) / 0.01 = 10500.
            Assert.Equal(10500, oSigma.GetRawTagValue(lId))
            ' (−4 + 5) / 0.01 = 100, which is checked below.
            oSigma.SetScaledTagValue(lId, -4.0)
            oSigma.SetRawTagValue("SPEED", 1500)
            Assert.Equal(100, oSigma.GetRawTagValue(lId))
            ' SPEED has offset 0, so 1500 × 0.1 = 150.
            Assert.Equal(150.0, oSigma.GetScaledTagValue("SPEED"), 6)
            ' All of the calls above leave the function status at 0.
            Assert.Equal(0, oSigma.nFunctionStatus)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub CharValuesByIdAndName()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            ' BATCH (id 6) starts as the eight bytes LOT-0001.
            Assert.Equal("LOT-0001", Encoding.ASCII.GetString(oSigma.GetCharTagValue(6, 8)))
            oSigma.SetCharTagValue("BATCH", Encoding.ASCII.GetBytes("LOT-0002"))
            ' Asking for 10 bytes of an 8-byte value gives two trailing zero bytes.
            Assert.Equal("LOT-0002" & vbNullChar & vbNullChar, Encoding.ASCII.GetString(oSigma.GetCharTagValue("BATCH", 10)))
            oSigma.SetCharTagValue(6, Encoding.ASCII.GetBytes("B7"))
            Assert.Equal("B7", Encoding.ASCII.GetString(oSigma.GetCharTagValue(6, 2)))
            Assert.Equal(0, oSigma.nFunctionStatus)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub DelayedSetRestoreAndRetrigger()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            ' This overload leaves the value at 1200 and sets 7 once the delay of 30 runs out,
            ' well within the 500 ms sleep.
            oSigma.SetRawTagValueDelayed(3, 30S, 7)
            Assert.Equal(1200, oSigma.GetRawTagValue(3))
            Thread.Sleep(500)
            Assert.Equal(7, oSigma.GetRawTagValue(3))
            ' With the value given first, 3 is set at once and the earlier 7 comes back after the
            ' delay.
            oSigma.SetRawTagValueDelayed("SPEED", 3, 30S)
            Assert.Equal(3, oSigma.GetRawTagValue(3))
            Thread.Sleep(500)
            Assert.Equal(7, oSigma.GetRawTagValue(3))
            ' The four-argument form sets 1 now and 9 after the delay.
            oSigma.SetRawTagValueDelayed(3, 1, 30S, 9)
            Assert.Equal(1, oSigma.GetRawTagValue(3))
            Thread.Sleep(500)
            Assert.Equal(9, oSigma.GetRawTagValue(3))
            ' The second reset, 250 ms later, replaces this one. The check at 500 ms still finds
            ' 9, so the first reset's 11 has not fired, and 400 ms later the second reset's 12
            ' holds.
            oSigma.ResetRawTagValueDelayed(3, 40S, 11)
            Thread.Sleep(250)
            oSigma.ResetRawTagValueDelayed("SPEED", 40S, 12)
            Thread.Sleep(250)
            Assert.Equal(9, oSigma.GetRawTagValue(3))
            Thread.Sleep(400)
            Assert.Equal(12, oSigma.GetRawTagValue(3))
            Assert.Equal(0, oSigma.nFunctionStatus)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub TagInfoByIdAndName()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            ' LEVEL's details come from the table: scale 0.01, offset −5, trended, no exception.
            Dim oTag As SIGMA.Tag = oSigma.GetTag(2)
            Assert.Equal("LEVEL", oTag.sTagName)
            Assert.Equal(SIGMA.Tag.DataType.DoubleInteger, oTag.oDataType)
            Assert.Equal(0.01, oTag.fdScale)
            Assert.Equal(-5.0, oTag.fdOffset)
            Assert.False(oTag.bException)
            Assert.True(oTag.bTrended)
            oTag = oSigma.GetTag("TEMP")
            Assert.Equal(5, oTag.lTagId)
            Assert.True(oTag.bException)
            ' TEMP's exception id is its tag id times 98: 5 × 98 = 490, the id the exception test
            ' filters on.
            Assert.Equal(5 * 98, oTag.lExceptionId)
            Assert.Equal(SIGMA.Tag.DataType.Character, oSigma.GetTag("BATCH").oDataType)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub TemplatesInitializeWriteAndRead()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            Dim lTagId(2) As Integer
            ' The call returns 3 for three names. The unknown NONE gets id −1 and the bad-tag code
            ' as its own compound state, and the overall compound status is −1.
            Assert.Equal(3S, oSigma.InitializeTemplate(New String() {"SPEED", "LEVEL", "NONE"}, lTagId))
            Assert.Equal(New Integer() {3, 2, -1}, lTagId)
            Assert.Equal(SIGMABadTagId, oSigma.nCompoundState(2))
            Assert.Equal(-1S, oSigma.nCompoundStatus)
            Dim lIds() As Integer = {3, 2}
            ' Integer arrays write raw values: SPEED 1500, LEVEL 6000.
            oSigma.WriteTemplate(lIds, New Integer() {1500, 6000})
            Dim fdScaled(1) As Double
            ' Double arrays read scaled values: 1500 × 0.1 = 150 and 6000 × 0.01 − 5 = 55.
            Assert.Equal(2S, oSigma.ReadTemplate(lIds, fdScaled))
            Assert.Equal(150.0, fdScaled(0), 6)
            Assert.Equal(55.0, fdScaled(1), 6)
            ' Double arrays write scaled values and Short arrays read raw ones: 20 / 0.1 = 200 and
            ' (15 + 5) / 0.01 = 2000.
            oSigma.WriteTemplate(lIds, New Double() {20.0, 15.0})
            Dim nRaw(1) As Short
            oSigma.ReadTemplate(lIds, nRaw)
            Assert.Equal(New Short() {200, 2000}, nRaw)
            Dim fsScaled(1) As Single
            ' The Single overloads return the values they were given.
            oSigma.WriteTemplate(lIds, New Single() {1.5F, 0.0F})
            oSigma.ReadTemplate(lIds, fsScaled)
            Assert.Equal(New Single() {1.5F, 0.0F}, fsScaled)
            ' The compound status is back to 0 once every id is known.
            Assert.Equal(0S, oSigma.nCompoundStatus)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub TrendDataFollowsTheValuesHeld()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            Dim dStart As Date = oSigma.GetServerTime(Nothing, Nothing)
            oSigma.SetRawTagValue(2, 5000)
            ' Each value is held for over a second before the next change.
            Thread.Sleep(1100)
            oSigma.SetRawTagValue(2, 7000)
            oSigma.SetRawTagValue(3, 10)
            Thread.Sleep(600)
            Dim fsData(5) As Single
            ' The call takes three one-second samples per tag from dStart + 0.5 s, one tag after
            ' the other. LEVEL gives 5000 → 45, then 7000 → 65; SPEED gives 1200 → 120, then 10 →
            ' 1. Each tag's third sample lies past the data held and reads NegativeInfinity.
            Assert.Equal(3S, oSigma.GetTrendData(New Integer() {2, 3}, dStart.AddSeconds(0.5), 1S, 3S, fsData))
            Assert.Equal(New Single() {45.0F, 65.0F, Single.NegativeInfinity, 120.0F, 1.0F, Single.NegativeInfinity}, fsData)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub ExceptionsRaiseClearAcknowledgeAndHistory()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            Dim dCollection As Date
            Dim oList(4) As SIGMA.Exceptions
            Dim nTotal, nActive, nInactive, nUnacknowledged As Short
            ' With no alarm raised yet, the list is empty and nothing has changed since
            ' Date.MinValue.
            Assert.Equal(0S, oSigma.GetExceptionList(Date.MinValue, Date.MinValue, 0, Nothing, 0S, False, dCollection, oList))
            Assert.False(oSigma.GetExceptionListChanged(Date.MinValue))
            ' TEMP at 95 raises a high alarm; LEVEL has no exception, so its change adds nothing.
            oSigma.SetRawTagValue("TEMP", 95)
            oSigma.SetRawTagValue("LEVEL", 1)
            Assert.Equal(1S, oSigma.GetExceptionList(Date.MinValue, Date.MinValue, 0, Nothing, 0S, False, dCollection, oList))
            Assert.Equal("TEMP", oList(0).sTagName)
            ' The id filter 98, 196, … 9800 includes TEMP's 490, so the one exception passes. This
            ' call fills a new array, so oList still holds the previous call's result, which is
            ' read below.
            Assert.Equal(1S, oSigma.GetExceptionList(Date.MinValue, Date.MinValue, 0, Enumerable.Range(1, 100).Select(Function(n) n * 98).ToArray(), 0S, False, dCollection, New SIGMA.Exceptions(199) {}))
            Assert.Equal(5, oList(0).lTagId)
            Assert.Equal(SIGMA.Exceptions.ExceptionType.HighAlarm, oList(0).oExceptionType)
            Assert.Equal("TEMP = 95", oList(0).sExceptionMessage)
            Assert.InRange(oList(0).dExceptionTime, Date.Now.AddSeconds(-5), Date.Now.AddSeconds(1))
            Assert.Equal(Date.MinValue, oList(0).dClearTime)
            Assert.True(oSigma.GetExceptionListChanged(Date.MinValue))
            ' The change check is true against Date.MinValue but false against the collection time
            ' this list returned.
            Assert.False(oSigma.GetExceptionListChanged(dCollection))
            ' A LowAlarm type filter leaves out the high alarm.
            Assert.Equal(0S, oSigma.GetExceptionList(Date.MinValue, Date.MinValue, SIGMA.Exceptions.ExceptionType.LowAlarm, Nothing, 0S, False, dCollection, oList))
            oSigma.SetRawTagValue("TEMP", 0)
            ' Setting TEMP to 0 clears the alarm: one exception, inactive and unacknowledged.
            oSigma.GetExceptionListStats(Date.MinValue, nTotal, nActive, nInactive, nUnacknowledged)
            Assert.Equal({1S, 0S, 1S, 1S}, {nTotal, nActive, nInactive, nUnacknowledged})
            oSigma.AcknowledgeExceptions()
            ' Once cleared and acknowledged, the exception drops out of the current list and is
            ' found in history instead.
            Assert.Equal(0S, oSigma.GetExceptionList(Date.MinValue, Date.MinValue, 0, Nothing, 0S, False, dCollection, oList))
            Assert.True(oSigma.GetExceptionHistoryStats(Date.MinValue, nTotal))
            Assert.Equal(1S, nTotal)
            ' History filtered on 490 returns the exception with its raise, clear and acknowledge
            ' times in that order.
            Assert.Equal(1S, oSigma.GetExceptionHistory(Date.MinValue, Date.MinValue, 0, New Integer() {5 * 98}, 0S, True, dCollection, oList))
            Assert.True(oList(0).dAcknowledgeTime >= oList(0).dClearTime AndAlso oList(0).dClearTime >= oList(0).dExceptionTime)
            ' No history change is reported since the collection time just returned.
            Assert.Equal(0, oSigma.GetExceptionHistoryChanged(dCollection))
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub HandshakeStartInquireAndWait()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            ' Handshake sets HS_REQ to 1 and returns an id; the status stays in progress until
            ' HS_RSP is also 1.
            Dim nId As Short = oSigma.Handshake("HS_REQ", "HS_RSP")
            Assert.Equal(1, oSigma.GetRawTagValue("HS_REQ"))
            Assert.Equal(SIGMAHandshakeInProgress, oSigma.HandshakeStatus(nId))
            oSigma.SetRawTagValue("HS_RSP", 1)
            Assert.Equal(0S, oSigma.HandshakeStatus(nId))
            ' HS_REQ moves from 1 to 2 while HS_RSP still holds 1, and the wait ends with the
            ' timeout status.
            oSigma.HandshakeWait(7, 8)
            Assert.Equal(SIGMAHandshakeTimeout, oSigma.nFunctionStatus)
            Assert.Equal(2, oSigma.GetRawTagValue(7))
            ' A response id of 99 is not in the table.
            oSigma.Handshake(7, 99)
            Assert.Equal(SIGMABadTagId, oSigma.nFunctionStatus)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub LogsReportChangesOfTheLoggedTags()
        Using oServer As StandIn = Start()
            Dim oSigma As SIGMA = Connect(oServer)
            Dim lLogId As Integer, dTime As Date, nQuantity As Short
            Dim lValues(1) As Integer
            ' Log 1 is triggered by SPEED and records LEVEL and TEMP; the call returns 2 for the
            ' two recorded tags.
            Assert.Equal(2S, oSigma.LogSetRaw(1, "SPEED", New String() {"LEVEL", "TEMP"}))
            oSigma.SetRawTagValue("LEVEL", 10)
            ' A change to a recorded tag alone makes no entry; only SPEED's change does.
            Assert.False(oSigma.LogPeek(lLogId, dTime, nQuantity))
            oSigma.SetRawTagValue("SPEED", 1300)
            Assert.True(oSigma.LogPeek(lLogId, dTime, nQuantity))
            Assert.Equal({1, 2}, {lLogId, CInt(nQuantity)})
            ' The entry holds the recorded tags' raw values, LEVEL 10 and TEMP 0, in list order.
            ' Reading it consumes it, so the second read is false.
            Assert.True(oSigma.LogGetRaw(lLogId, dTime, nQuantity, lValues))
            Assert.Equal(New Integer() {10, 0}, lValues)
            Assert.InRange(dTime, Date.Now.AddSeconds(-5), Date.Now.AddSeconds(1))
            Assert.False(oSigma.LogGetRaw(lLogId, dTime, nQuantity, lValues))
            ' After the log is cancelled, a SPEED change makes no entry.
            oSigma.LogCancel(1)
            oSigma.SetRawTagValue("SPEED", 1400)
            Assert.False(oSigma.LogPeek(lLogId, dTime, nQuantity))

            ' A raw log's poll, started first, leaves the scaled log's entries to the scaled poll.
            oSigma.LogSetRaw(3, "HS_REQ", New String() {"TEMP"}, Sub(lId, dAt, lRaw)
                                                                 End Sub)
            ' This is set by the scaled log's callback and polled by WaitFor.
            Dim fdReported() As Double = Nothing
            ' With Nothing as its trigger, the scaled log reports when LEVEL changes and passes
            ' the scaled value, 50.
            oSigma.LogSetScaled(2, Nothing, New String() {"LEVEL"}, Sub(lId, dAt, fdValues) fdReported = fdValues)
            oSigma.SetScaledTagValue("LEVEL", 50.0)
            Assert.True(WaitFor(Function() fdReported IsNot Nothing))
            Assert.Equal(50.0, fdReported(0), 6)
            Thread.Sleep(300) ' lets the event timer's callback re-arm the timer before LogCancel drops it
            oSigma.LogCancel(2)
            oSigma.LogCancel(3)
            oSigma.Shutdown()
        End Using
    End Sub

    <Fact>
    Public Sub AServerNeverReachedOpensNoTagDbAndPeeksNoLog()
        ' The peer is opened only to get a free port and then closed, so nothing listens there.
        Dim oPeer As New Peer
        Dim nPort As Integer = oPeer.Port
        oPeer.Dispose()
        Dim oSigma As New SIGMA("127.0.0.1", nPort)
        ' OpenTagDb runs on a task with a 10-second limit, so a call that blocks fails the test
        ' instead of hanging it; it must return False.
        Dim oOpen = Tasks.Task.Run(Function() oSigma.OpenTagDb())
        Assert.True(oOpen.Wait(10000))
        Assert.False(oOpen.Result)
        ' With no connection, the log peek returns False.
        Assert.False(oSigma.LogPeek(0, Date.MinValue, 0))
        oSigma.Shutdown()
    End Sub

    <Fact>
    Public Sub UnknownTagsAndAServerThatGoesAndComesBack()
        Dim nPort As Integer
        Dim oSigma As SIGMA
        Using oServer As StandIn = Start()
            nPort = oServer.Port
            oSigma = Connect(oServer)
            ' Unknown names and ids set the bad-tag function status, and GetTagId also returns −1.
            Assert.Equal(-1, oSigma.GetTagId("NONE"))
            Assert.Equal(SIGMABadTagId, oSigma.nFunctionStatus)
            oSigma.GetRawTagValue("NONE")
            Assert.Equal(SIGMABadTagId, oSigma.nFunctionStatus)
            oSigma.GetTag(99)
            Assert.Equal(SIGMABadTagId, oSigma.nFunctionStatus)
            ' This write of 1 is lost along with the server.
            oSigma.SetRawTagValue(2, 1)
        End Using
        ' Once the server is gone, a read returns 0, and the failure shows in either the request
        ' status or the socket status.
        Assert.Equal(0, oSigma.GetRawTagValue(2))
        Assert.True(oSigma.nRequestStatus = -1 OrElse oSigma.lSocketStatus <> 0)
        ' A new server on the same port starts from the rewritten table. The client reconnects on
        ' its own, and LEVEL reads 4250 again with a request status of 0.
        Using oServer As StandIn = Start(nPort)
            Assert.True(WaitFor(Function() oSigma.GetRawTagValue(2) = 4250 AndAlso oSigma.nRequestStatus = 0))
            Assert.Equal(SIGMA.ConnectionState.Connected, oSigma.oConnectionState)
            oSigma.Shutdown()
        End Using
    End Sub

End Class
