' Stand-in for the SIGMA runtime server that UHMIClient's SIGMA class talks to over TCP (default
' port 25856). It holds an in-memory tag table loaded from a text file and answers every request
' from the request and that table: values, tag info, templates, trends from the values held,
' exceptions from changes of exception tags, handshakes and logs. It serves no FTP, so the tag
' database download (slcvar.dbf) is not available.
' Start: dotnet SigmaServer.dll [tagfile] [port]   (defaults: tags.txt beside the program, 25856)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Sub Main(ByVal sArgs() As String)
        Dim nPort As Integer = 25856
        Dim sTagFile As String = Path.Combine(AppContext.BaseDirectory, "tags.txt")
        For Each sArg As String In sArgs
            If IsNumeric(sArg) Then nPort = CInt(sArg) Else sTagFile = sArg
        Next
        Dim oServer As New SigmaServer(sTagFile)
        Dim oListener As New TcpListener(IPAddress.Loopback, nPort)
        oListener.Start()
        Console.WriteLine("SigmaServer listening on 127.0.0.1:" & nPort & " with " & oServer.TagCount & " tags from " & sTagFile)
        Do
            Dim oClient As TcpClient = oListener.AcceptTcpClient()
            Dim oThread As New Thread(Sub() oServer.Serve(oClient))
            oThread.IsBackground = True
            oThread.Start()
        Loop
    End Sub
End Module

Class SigmaServer
    Private Const SIGMASuccess As Short = 0
    Private Const SIGMATrendTruncated As Short = 2
    Private Const SIGMABadTagId As Short = 22534
    Private Const SIGMANoData As Short = 16902
    Private Const SIGMAHandshakeInProgress As Short = 16899
    Private Const SIGMAHandshakeTimeout As Short = 18946
    Private Const HandshakeTimeoutMs As Integer = 3000
    Private Const RawTrendTicks As Integer = 100            ' hundredths of a second per raw trend sample
    Private Const ExceptionHistoryCount As Integer = 1000

    Private Class SigmaTag
        Public sName As String
        Public lId As Integer
        Public nType As Short
        Public fdScale As Double
        Public fdOffset As Double
        Public fdRaw As Double
        Public bChars() As Byte = {}
        Public bException As Boolean
        Public oHistory As New List(Of KeyValuePair(Of Date, Double))

        Public ReadOnly Property Raw As Integer
            Get
                Return CInt(Math.Round(fdRaw))
            End Get
        End Property

        Public ReadOnly Property Scaled As Double
            Get
                Return fdRaw * fdScale + fdOffset
            End Get
        End Property
    End Class

    Private Class SigmaException
        Public oTag As SigmaTag
        Public dTime As Date
        Public dClear As Date = Date.MinValue
        Public dAck As Date = Date.MinValue
        Public nType As Integer
        Public sMessage As String
    End Class

    Private Class SigmaHandshake
        Public oRequest As SigmaTag
        Public oResponse As SigmaTag
        Public fdTarget As Double
        Public dDeadline As Date
        Public nStatus As Short = SIGMAHandshakeInProgress
    End Class

    Private Class SigmaLog
        Public nId As Short
        Public oTrigger As SigmaTag
        Public oTags As New List(Of SigmaTag)
        Public nDataType As Short
    End Class

    Private Class SigmaLogEntry
        Public oLog As SigmaLog
        Public dTime As Date
        Public fdValues() As Double
    End Class

    Private ReadOnly oLock As New Object
    Private ReadOnly sDirectory As String
    Private ReadOnly dBase As Date
    Private ReadOnly oByName As New Dictionary(Of String, SigmaTag)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly oById As New Dictionary(Of Integer, SigmaTag)
    Private ReadOnly oDelayed As New Dictionary(Of SigmaTag, KeyValuePair(Of Date, Double))
    Private ReadOnly oExceptionList As New List(Of SigmaException)
    Private ReadOnly oExceptionHistory As New List(Of SigmaException)
    Private dExceptionChanged As Date = Date.MinValue
    Private ReadOnly oHandshakes As New Dictionary(Of Short, SigmaHandshake)
    Private nNextHandshake As Short = 0
    Private ReadOnly oLogs As New Dictionary(Of Short, SigmaLog)
    Private ReadOnly oLogQueue As New List(Of SigmaLogEntry)

    Public Sub New(ByVal sTagFile As String)
        Dim oNow As Date = Date.Now
        dBase = oNow.AddTicks(-(oNow.Ticks Mod TimeSpan.TicksPerSecond))
        sDirectory = Path.GetDirectoryName(Path.GetFullPath(sTagFile)) & "/"
        ' One tag a line: name, id, type, scale, offset, initial value, exception flag (# starts a comment).
        For Each sLine As String In File.ReadAllLines(sTagFile)
            If sLine.Trim = "" OrElse sLine.TrimStart.StartsWith("#") Then Continue For
            Dim s() As String = sLine.Split(","c).Select(Function(x) x.Trim).ToArray
            Dim oTag As New SigmaTag With {.sName = s(0), .lId = CInt(s(1)), .nType = TypeCode(s(2)),
                .fdScale = Num(s(3)), .fdOffset = Num(s(4)), .bException = (s(6) <> "0")}
            If oTag.nType = 128 Then
                oTag.bChars = Encoding.ASCII.GetBytes(s(5))
            Else
                oTag.fdRaw = Coerce(oTag, Num(s(5)))
                oTag.oHistory.Add(New KeyValuePair(Of Date, Double)(dBase, oTag.Scaled))
            End If
            oByName(oTag.sName) = oTag
            oById(oTag.lId) = oTag
        Next
    End Sub

    Public ReadOnly Property TagCount As Integer
        Get
            Return oById.Count
        End Get
    End Property

    Private Shared Function Num(ByVal s As String) As Double
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function TypeCode(ByVal s As String) As Short
        Select Case s.ToUpperInvariant
            Case "FLOATINGPOINT" : Return 8
            Case "DOUBLEINTEGER" : Return 16
            Case "SINGLEINTEGER" : Return 32
            Case "BIT" : Return 64
            Case "CHARACTER" : Return 128
            Case Else : Return CShort(s)
        End Select
    End Function

#Region "Framing"
    Public Sub Serve(ByVal oClient As TcpClient)
        Try
            Using oStream As NetworkStream = oClient.GetStream()
                Dim bLength(1) As Byte
                Do While ReadAll(oStream, bLength, 0, 2)
                    Dim nLength As Integer = BitConverter.ToInt16(bLength, 0)
                    If nLength < 34 Then Exit Do
                    Dim bRqst(nLength - 1) As Byte
                    Array.Copy(bLength, bRqst, 2)
                    If Not ReadAll(oStream, bRqst, 2, nLength - 2) Then Exit Do
                    Dim nRqstId As Short = BitConverter.ToInt16(bRqst, 32)
                    Dim bReply() As Byte
                    If nRqstId = 23 Then
                        bReply = HandshakeWait(bRqst, oStream)
                    Else
                        SyncLock oLock
                            ApplyDelayed()
                            bReply = Dispatch(nRqstId, bRqst)
                        End SyncLock
                    End If
                    Send(oStream, bRqst, bReply, 1)
                Loop
            End Using
        Catch ex As IOException
        Finally
            oClient.Close()
        End Try
    End Sub

    Private Shared Function ReadAll(ByVal oStream As NetworkStream, ByVal b() As Byte, ByVal nOffset As Integer, ByVal nCount As Integer) As Boolean
        Do While nCount > 0
            Dim nRead As Integer = oStream.Read(b, nOffset, nCount)
            If nRead <= 0 Then Return False
            nOffset += nRead
            nCount -= nRead
        Loop
        Return True
    End Function

    ' Header: length at 0, subtype at 2 (99 = still waiting), type 83 at 3, the request's serial
    ' number at 4, TCP status at 8, trend base time (s since 1970) at 20 and trend update time
    ' (hundredths of a second since the base time) at 24.
    Private Sub Send(ByVal oStream As NetworkStream, ByVal bRqst() As Byte, ByVal b() As Byte, ByVal bSubtype As Byte)
        PutI16(b, 0, CShort(b.Length))
        b(2) = bSubtype
        b(3) = 83
        Array.Copy(bRqst, 4, b, 4, 4)
        PutI32(b, 8, 0)
        PutI32(b, 20, CInt((dBase - New Date(1970, 1, 1)).TotalSeconds))
        Array.Copy(BitConverter.GetBytes(CUInt(HSec(Date.Now))), 0, b, 24, 4)
        oStream.Write(b, 0, b.Length)
    End Sub

    Private Function HSec(ByVal dTime As Date) As Long
        If dTime = Date.MinValue Then Return 0
        Return CLng(Math.Round((dTime - dBase).TotalMilliseconds / 10))
    End Function

    Private Shared Function Reply(ByVal bRqst() As Byte, ByVal nLength As Integer) As Byte()
        Dim b(nLength - 1) As Byte
        Array.Copy(bRqst, b, Math.Min(nLength, bRqst.Length))
        Return b
    End Function

    Private Shared Sub PutI16(ByVal b() As Byte, ByVal n As Integer, ByVal v As Short)
        Array.Copy(BitConverter.GetBytes(v), 0, b, n, 2)
    End Sub

    Private Shared Sub PutI32(ByVal b() As Byte, ByVal n As Integer, ByVal v As Integer)
        Array.Copy(BitConverter.GetBytes(v), 0, b, n, 4)
    End Sub

    Private Shared Sub PutF64(ByVal b() As Byte, ByVal n As Integer, ByVal v As Double)
        Array.Copy(BitConverter.GetBytes(v), 0, b, n, 8)
    End Sub

    Private Shared Sub PutStr(ByVal b() As Byte, ByVal n As Integer, ByVal s As String, ByVal nMax As Integer)
        Dim bText() As Byte = Encoding.ASCII.GetBytes(s)
        Array.Copy(bText, 0, b, n, Math.Min(bText.Length, nMax))
    End Sub

    Private Shared Function GetStr(ByVal b() As Byte, ByVal n As Integer, ByVal nMax As Integer) As String
        Dim nEnd As Integer = Array.IndexOf(b, CByte(0), n, nMax)
        Return Encoding.ASCII.GetString(b, n, If(nEnd < 0, nMax, nEnd - n)).Trim
    End Function

    Private Function TagByName(ByVal b() As Byte, ByVal n As Integer) As SigmaTag
        Dim oTag As SigmaTag = Nothing
        oByName.TryGetValue(GetStr(b, n, 32), oTag)
        Return oTag
    End Function

    Private Function TagById(ByVal lId As Integer) As SigmaTag
        Dim oTag As SigmaTag = Nothing
        oById.TryGetValue(lId, oTag)
        Return oTag
    End Function
#End Region

#Region "Tag values"
    Private Shared Function Coerce(ByVal oTag As SigmaTag, ByVal fdValue As Double) As Double
        Select Case oTag.nType
            Case 32 : Return Math.Max(Short.MinValue, Math.Min(Short.MaxValue, Math.Round(fdValue)))
            Case 16 To 19 : Return Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, Math.Round(fdValue)))
            Case 64 : Return If(fdValue <> 0, 1, 0)
            Case 8 : Return CSng(fdValue)
            Case Else : Return fdValue
        End Select
    End Function

    Private Sub SetRaw(ByVal oTag As SigmaTag, ByVal fdValue As Double, ByVal dTime As Date)
        fdValue = Coerce(oTag, fdValue)
        If fdValue = oTag.fdRaw Then Return
        oTag.fdRaw = fdValue
        oTag.oHistory.Add(New KeyValuePair(Of Date, Double)(dTime, oTag.Scaled))
        Changed(oTag, dTime)
    End Sub

    Private Sub SetScaled(ByVal oTag As SigmaTag, ByVal fdValue As Double, ByVal dTime As Date)
        SetRaw(oTag, (fdValue - oTag.fdOffset) / If(oTag.fdScale = 0, 1, oTag.fdScale), dTime)
    End Sub

    ' A change of an exception tag raises an exception when the value leaves 0 and clears it when
    ' it returns to 0; a change of a log's trigger (or, with no trigger, of a logged tag) queues a
    ' log entry with the logged tags' values.
    Private Sub Changed(ByVal oTag As SigmaTag, ByVal dTime As Date)
        If oTag.bException Then
            Dim oActive As SigmaException = oExceptionList.FirstOrDefault(Function(x) x.oTag Is oTag AndAlso x.dClear = Date.MinValue)
            If oTag.fdRaw <> 0 AndAlso oActive Is Nothing Then
                Dim oEx As New SigmaException With {.oTag = oTag, .dTime = dTime, .nType = If(oTag.fdRaw > 0, 8, 16),
                    .sMessage = oTag.sName & " = " & oTag.Scaled.ToString(CultureInfo.InvariantCulture)}
                oExceptionList.Add(oEx)
                oExceptionHistory.Add(oEx)
                If oExceptionHistory.Count > ExceptionHistoryCount Then oExceptionHistory.RemoveAt(0)
                dExceptionChanged = dTime
            ElseIf oTag.fdRaw = 0 AndAlso oActive IsNot Nothing Then
                oActive.dClear = dTime
                oExceptionList.RemoveAll(Function(x) x.dClear <> Date.MinValue AndAlso x.dAck <> Date.MinValue)
                dExceptionChanged = dTime
            End If
        End If
        For Each oLog As SigmaLog In oLogs.Values
            If oLog.oTrigger Is oTag OrElse (oLog.oTrigger Is Nothing AndAlso oLog.oTags.Contains(oTag)) Then
                oLogQueue.Add(New SigmaLogEntry With {.oLog = oLog, .dTime = dTime, .fdValues = oLog.oTags.Select(
                    Function(t) If(t Is Nothing, 0, If(oLog.nDataType >= 2, t.Scaled, CDbl(t.Raw)))).ToArray})
            End If
        Next
    End Sub

    Private Sub ApplyDelayed()
        For Each oPending In oDelayed.Where(Function(x) x.Value.Key <= Date.Now).ToList
            oDelayed.Remove(oPending.Key)
            SetRaw(oPending.Key, oPending.Value.Value, oPending.Value.Key)
        Next
    End Sub

    Private Function TagValue(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 86)
        Dim oTag As SigmaTag = If(nRqstId Mod 2 = 0, TagByName(bRqst, 36), TagById(BitConverter.ToInt32(bRqst, 68)))
        If oTag Is Nothing Then
            PutI16(b, 84, SIGMABadTagId)
            If nRqstId = 0 Then PutI32(b, 68, -1)
            Return b
        End If
        Select Case nRqstId
            Case 8, 9 : SetRaw(oTag, BitConverter.ToInt32(bRqst, 72), Date.Now)
            Case 10, 11 : SetScaled(oTag, BitConverter.ToDouble(bRqst, 76), Date.Now)
        End Select
        PutI32(b, 68, oTag.lId)
        PutI32(b, 72, oTag.Raw)
        PutF64(b, 76, oTag.Scaled)
        PutI16(b, 84, SIGMASuccess)
        Return b
    End Function

    ' Character values: tag id at 68, length at 72, status at 80, characters from 82.
    Private Function CharValue(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, bRqst.Length)
        Dim oTag As SigmaTag = If(nRqstId = 24 Or nRqstId = 25, TagByName(bRqst, 36), TagById(BitConverter.ToInt32(bRqst, 68)))
        Dim nLength As Integer = Math.Min(BitConverter.ToInt32(bRqst, 72), bRqst.Length - 82)
        If oTag Is Nothing Then
            PutI16(b, 80, SIGMABadTagId)
            Return b
        End If
        If nRqstId = 25 Or nRqstId = 26 Then
            Dim bNew() As Byte = bRqst.Skip(82).Take(nLength).Reverse.SkipWhile(Function(x) x = 0).Reverse.ToArray
            If Not bNew.SequenceEqual(oTag.bChars) Then
                oTag.bChars = bNew
                Changed(oTag, Date.Now)
            End If
        End If
        Array.Clear(b, 82, nLength)
        Array.Copy(oTag.bChars, 0, b, 82, Math.Min(nLength, oTag.bChars.Length))
        PutI16(b, 80, SIGMASuccess)
        Return b
    End Function

    ' Delayed writes: tag id at 70, initial value at 74, final value at 86, status at 98, delay
    ' (hundredths of a second) at 100. 19 sets the initial value and restores the old one after
    ' the delay; 20 and 61 set the initial value and then the final one; 21 and 62 only the final
    ' one. 61 and 62 restart a pending delay, the others keep it.
    Private Function Delayed(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 102)
        Dim oTag As SigmaTag = TagById(BitConverter.ToInt32(bRqst, 70))
        If oTag Is Nothing Then
            PutI16(b, 98, SIGMABadTagId)
            Return b
        End If
        Dim dNow As Date = Date.Now
        Dim fdFinal As Double = If(nRqstId = 19, oTag.fdRaw, BitConverter.ToInt32(bRqst, 86))
        Dim dDue As Date = dNow.AddMilliseconds(BitConverter.ToInt16(bRqst, 100) * 10)
        Dim oPending As KeyValuePair(Of Date, Double)
        If oDelayed.TryGetValue(oTag, oPending) Then
            If nRqstId = 19 Then fdFinal = oPending.Value
            If nRqstId <> 61 And nRqstId <> 62 Then dDue = oPending.Key
        End If
        If nRqstId = 19 Or nRqstId = 20 Or nRqstId = 61 Then SetRaw(oTag, BitConverter.ToInt32(bRqst, 74), dNow)
        oDelayed(oTag) = New KeyValuePair(Of Date, Double)(dDue, fdFinal)
        PutI16(b, 98, SIGMASuccess)
        Return b
    End Function

    Private Function TagInfo(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 34)
        ReDim Preserve b(123)
        Dim oTag As SigmaTag = If(nRqstId = 16, TagByName(bRqst, 36), TagById(BitConverter.ToInt32(bRqst, 68)))
        If oTag Is Nothing Then
            PutI16(b, 36, SIGMABadTagId)
            Return b
        End If
        PutI32(b, 38, oTag.lId)
        PutStr(b, 42, oTag.sName, 31)
        PutI16(b, 74, oTag.nType)
        PutF64(b, 80, oTag.fdOffset)
        PutF64(b, 88, oTag.fdScale)
        PutI16(b, 100, CShort(If(oTag.bException, 1, 0)))
        PutI16(b, 102, CShort(If(oTag.nType = 128, 0, 1)))
        ' The client reads the exception number times 98 as the tag's exception id.
        PutI16(b, 114, CShort(If(oTag.bException, oTag.lId, 0)))
        Return b
    End Function
#End Region

#Region "Templates"
    Private Shared Function TemplateSize(ByVal nDataType As Short) As Integer
        Return {2, 4, 4, 8}(nDataType)
    End Function

    ' Names at 46 + i * 40; each entry's status goes to +34 and the tag id to +36.
    Private Function InitializeTemplate(ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, bRqst.Length)
        Dim nQuantity As Integer = BitConverter.ToInt32(bRqst, 38)
        For i As Integer = 0 To nQuantity - 1
            Dim oTag As SigmaTag = TagByName(bRqst, 46 + i * 40)
            PutI16(b, 80 + i * 40, If(oTag Is Nothing, SIGMABadTagId, SIGMASuccess))
            PutI32(b, 82 + i * 40, If(oTag Is Nothing, -1, oTag.lId))
        Next
        PutI16(b, 36, SIGMASuccess)
        Return b
    End Function

    ' Entries (type, tag id) at 58 + i * 6; the reply holds the statuses at 58 + i * 2 and then
    ' the values. Integer types carry raw values, float types scaled ones.
    Private Function ReadTemplate(ByVal bRqst() As Byte) As Byte()
        Dim nQuantity As Integer = BitConverter.ToInt32(bRqst, 38)
        Dim nType As Short = If(nQuantity > 0, BitConverter.ToInt16(bRqst, 58), 0S)
        Dim nSize As Integer = TemplateSize(nType)
        Dim b() As Byte = Reply(bRqst, 58)
        ReDim Preserve b(58 + nQuantity * (2 + nSize) - 1)
        For i As Integer = 0 To nQuantity - 1
            Dim oTag As SigmaTag = TagById(BitConverter.ToInt32(bRqst, 60 + i * 6))
            PutI16(b, 58 + i * 2, If(oTag Is Nothing, SIGMABadTagId, SIGMASuccess))
            If oTag Is Nothing Then Continue For
            Dim n As Integer = 58 + nQuantity * 2 + i * nSize
            Select Case nType
                Case 0 : PutI16(b, n, CShort(Math.Max(Short.MinValue, Math.Min(Short.MaxValue, oTag.Raw))))
                Case 1 : PutI32(b, n, oTag.Raw)
                Case 2 : Array.Copy(BitConverter.GetBytes(CSng(oTag.Scaled)), 0, b, n, 4)
                Case 3 : PutF64(b, n, oTag.Scaled)
            End Select
        Next
        PutI16(b, 36, SIGMASuccess)
        Return b
    End Function

    ' Entries (type, tag id, value) at 58 + i * (6 + size); the reply holds the statuses.
    Private Function WriteTemplate(ByVal bRqst() As Byte) As Byte()
        Dim nQuantity As Integer = BitConverter.ToInt32(bRqst, 38)
        Dim nType As Short = If(nQuantity > 0, BitConverter.ToInt16(bRqst, 58), 0S)
        Dim nSize As Integer = TemplateSize(nType)
        Dim b() As Byte = Reply(bRqst, 58)
        ReDim Preserve b(58 + nQuantity * 2 - 1)
        For i As Integer = 0 To nQuantity - 1
            Dim n As Integer = 58 + i * (6 + nSize)
            Dim oTag As SigmaTag = TagById(BitConverter.ToInt32(bRqst, n + 2))
            PutI16(b, 58 + i * 2, If(oTag Is Nothing, SIGMABadTagId, SIGMASuccess))
            If oTag Is Nothing Then Continue For
            Select Case nType
                Case 0 : SetRaw(oTag, BitConverter.ToInt16(bRqst, n + 6), Date.Now)
                Case 1 : SetRaw(oTag, BitConverter.ToInt32(bRqst, n + 6), Date.Now)
                Case 2 : SetScaled(oTag, BitConverter.ToSingle(bRqst, n + 6), Date.Now)
                Case 3 : SetScaled(oTag, BitConverter.ToDouble(bRqst, n + 6), Date.Now)
            End Select
        Next
        PutI16(b, 36, SIGMASuccess)
        Return b
    End Function
#End Region

#Region "Trends"
    ' Block size at 40, start (hundredths since the base time) at 42, tag count at 50, resolution
    ' (s) at 52, tag ids at 60 + i * 14. Samples returned at 46, status at 48, values (scaled, as
    ' Single) from 116, one block of the block size per tag; samples after now are not returned.
    Private Function TrendData(ByVal bRqst() As Byte) As Byte()
        Dim nSize As Integer = BitConverter.ToInt16(bRqst, 40)
        Dim nTagQty As Integer = BitConverter.ToInt16(bRqst, 50)
        Dim dStart As Date = dBase.AddMilliseconds(BitConverter.ToUInt32(bRqst, 42) * 10.0)
        Dim fdResolution As Double = BitConverter.ToDouble(bRqst, 52)
        Dim b() As Byte = Reply(bRqst, 120 + nSize * 4 * nTagQty)
        Dim nStatus As Short = SIGMASuccess
        Dim nSamples As Integer = 0
        Do While nSamples < nSize AndAlso dStart.AddSeconds(nSamples * fdResolution) <= Date.Now
            nSamples += 1
        Loop
        If nSamples < nSize Then nStatus = SIGMATrendTruncated
        For i As Integer = 0 To nTagQty - 1
            Dim oTag As SigmaTag = TagById(BitConverter.ToInt32(bRqst, 60 + i * 14))
            If oTag Is Nothing Then nStatus = SIGMABadTagId
            For k As Integer = 0 To nSamples - 1
                Dim dTime As Date = dStart.AddSeconds(k * fdResolution)
                Dim fsValue As Single = Single.NegativeInfinity
                If oTag IsNot Nothing Then
                    For Each oHeld In oTag.oHistory
                        If oHeld.Key <= dTime Then fsValue = CSng(oHeld.Value)
                    Next
                End If
                Array.Copy(BitConverter.GetBytes(fsValue), 0, b, 116 + (i * nSize + k) * 4, 4)
            Next
        Next
        PutI16(b, 46, CShort(nSamples))
        PutI16(b, 48, nStatus)
        Return b
    End Function
#End Region

#Region "Exceptions"
    Private Shared Function ExceptionTime(ByVal dTime As Date) As Double
        If dTime = Date.MinValue Then Return 0
        Return (dTime - New Date(1899, 12, 31)).TotalMilliseconds / 10
    End Function

    ' Type filter at 56, start and stop (OLE dates) at 60 and 68, id count at 76, reverse flag at
    ' 82, first subscript (from 1) at 84, count wanted at 88, ids from 98. The reply holds the last
    ' change at 42, the counts before, returned, after and in total at 86 to 92, and 170-byte
    ' records after the ids.
    Private Function ExceptionList(ByVal oSource As List(Of SigmaException), ByVal bRqst() As Byte) As Byte()
        Dim lTypeFilter As Integer = BitConverter.ToInt32(bRqst, 56)
        Dim fdStart As Double = BitConverter.ToDouble(bRqst, 60)
        Dim fdStop As Double = BitConverter.ToDouble(bRqst, 68)
        Dim nIdQty As Integer = BitConverter.ToInt16(bRqst, 76)
        Dim lIds As New List(Of Integer)
        For i As Integer = 0 To nIdQty - 1
            lIds.Add(BitConverter.ToInt32(bRqst, 98 + i * 4))
        Next
        Dim oFound As List(Of SigmaException) = oSource.Where(Function(x) (lTypeFilter = 0 OrElse (lTypeFilter And 128) <> 0 OrElse (lTypeFilter And x.nType) <> 0) AndAlso
            (fdStart = 0 OrElse x.dTime.ToOADate >= fdStart) AndAlso (fdStop = 0 OrElse x.dTime.ToOADate <= fdStop) AndAlso
            (nIdQty = 0 OrElse lIds.Contains(x.oTag.lId * 98))).OrderBy(Function(x) x.dTime).ToList
        If BitConverter.ToInt16(bRqst, 82) <> 0 Then oFound.Reverse()
        Dim nFirst As Integer = Math.Min(Math.Max(BitConverter.ToInt16(bRqst, 84), 1S) - 1, oFound.Count)
        Dim nCount As Integer = Math.Max(0, Math.Min(BitConverter.ToInt16(bRqst, 88), oFound.Count - nFirst))
        Dim nRecords As Integer = 98 + nIdQty * 4
        Dim b() As Byte = Reply(bRqst, nRecords)
        ReDim Preserve b(nRecords + nCount * 170 - 1)
        PutI32(b, 42, CInt(HSec(dExceptionChanged)))
        PutI16(b, 86, CShort(nFirst))
        PutI16(b, 88, CShort(nCount))
        PutI16(b, 90, CShort(oFound.Count - nFirst - nCount))
        PutI16(b, 92, CShort(oFound.Count))
        For j As Integer = 0 To nCount - 1
            Dim oEx As SigmaException = oFound(nFirst + j)
            Dim n As Integer = nRecords + j * 170
            PutF64(b, n, ExceptionTime(oEx.dTime))
            PutF64(b, n + 8, ExceptionTime(oEx.dClear))
            PutF64(b, n + 16, ExceptionTime(oEx.dAck))
            PutI32(b, n + 24, oEx.nType)
            PutI32(b, n + 28, 1)
            PutI32(b, n + 32, oEx.oTag.lId)
            PutI16(b, n + 36, CShort(oEx.oTag.lId * 98))
            PutStr(b, n + 38, oEx.oTag.sName, 31)
            Dim sType As String = If(oEx.nType = 8, "HighAlarm", "LowAlarm")
            PutI16(b, n + 70, CShort(sType.Length))
            PutStr(b, n + 72, sType, 32)
            Dim sMessage As String = Left(oEx.sMessage, 64)
            PutI16(b, n + 104, CShort(sMessage.Length))
            PutStr(b, n + 106, sMessage, 64)
        Next
        Return b
    End Function

    ' Last change known to the caller at 38; the reply holds the changed flag at 42 and the
    ' active, inactive, unacknowledged and total counts at 44 to 50.
    Private Function ExceptionStats(ByVal oSource As List(Of SigmaException), ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 52)
        PutI16(b, 42, CShort(If(dExceptionChanged <> Date.MinValue AndAlso HSec(dExceptionChanged) > BitConverter.ToInt32(bRqst, 38), 1, 0)))
        PutI16(b, 44, CShort(oSource.Where(Function(x) x.dClear = Date.MinValue).Count))
        PutI16(b, 46, CShort(oSource.Where(Function(x) x.dClear <> Date.MinValue).Count))
        PutI16(b, 48, CShort(oSource.Where(Function(x) x.dAck = Date.MinValue).Count))
        PutI16(b, 50, CShort(oSource.Count))
        Return b
    End Function

    Private Function Acknowledge(ByVal bRqst() As Byte) As Byte()
        Dim dNow As Date = Date.Now
        For Each oEx As SigmaException In oExceptionList.Where(Function(x) x.dAck = Date.MinValue)
            oEx.dAck = dNow
            dExceptionChanged = dNow
        Next
        oExceptionList.RemoveAll(Function(x) x.dClear <> Date.MinValue AndAlso x.dAck <> Date.MinValue)
        Return Reply(bRqst, 52)
    End Function
#End Region

#Region "Handshakes"
    ' Code at 34, request and response tag ids at 40 and 44, handshake id at 48, status at 50. A
    ' start steps the request tag on; the handshake is done once the response tag holds the same
    ' value, and times out after HandshakeTimeoutMs.
    Private Function HandshakeStart(ByVal bRqst() As Byte, ByRef oHandshake As SigmaHandshake) As Byte()
        Dim b() As Byte = Reply(bRqst, 56)
        Dim oRequest As SigmaTag = TagById(BitConverter.ToInt32(bRqst, 40))
        Dim oResponse As SigmaTag = TagById(BitConverter.ToInt32(bRqst, 44))
        If oRequest Is Nothing Or oResponse Is Nothing Then
            PutI16(b, 48, -1)
            PutI16(b, 50, SIGMABadTagId)
            Return b
        End If
        SetRaw(oRequest, (oRequest.Raw Mod Short.MaxValue) + 1, Date.Now)
        nNextHandshake = CShort((nNextHandshake Mod Short.MaxValue) + 1)
        oHandshake = New SigmaHandshake With {.oRequest = oRequest, .oResponse = oResponse, .fdTarget = oRequest.fdRaw,
            .dDeadline = Date.Now.AddMilliseconds(HandshakeTimeoutMs)}
        oHandshakes(nNextHandshake) = oHandshake
        PutI16(b, 48, nNextHandshake)
        PutI16(b, 50, SIGMASuccess)
        Return b
    End Function

    Private Shared Function HandshakeCheck(ByVal oHandshake As SigmaHandshake) As Short
        If oHandshake.nStatus = SIGMAHandshakeInProgress Then
            If oHandshake.oResponse.fdRaw = oHandshake.fdTarget Then
                oHandshake.nStatus = SIGMASuccess
            ElseIf Date.Now > oHandshake.dDeadline Then
                oHandshake.nStatus = SIGMAHandshakeTimeout
            End If
        End If
        Return oHandshake.nStatus
    End Function

    Private Function HandshakeStatus(ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 56)
        Dim oHandshake As SigmaHandshake = Nothing
        PutI16(b, 50, If(oHandshakes.TryGetValue(BitConverter.ToInt16(bRqst, 48), oHandshake), HandshakeCheck(oHandshake), SIGMANoData))
        Return b
    End Function

    ' Starts a handshake and answers when it is done or timed out, sending a waiting frame
    ' (subtype 99) every half second meanwhile.
    Private Function HandshakeWait(ByVal bRqst() As Byte, ByVal oStream As NetworkStream) As Byte()
        Dim oHandshake As SigmaHandshake = Nothing
        Dim b() As Byte
        SyncLock oLock
            ApplyDelayed()
            b = HandshakeStart(bRqst, oHandshake)
        End SyncLock
        Dim dWaiting As Date = Date.Now
        Do While oHandshake IsNot Nothing
            SyncLock oLock
                ApplyDelayed()
                If HandshakeCheck(oHandshake) <> SIGMAHandshakeInProgress Then
                    PutI16(b, 50, oHandshake.nStatus)
                    Exit Do
                End If
            End SyncLock
            If (Date.Now - dWaiting).TotalMilliseconds >= 500 Then
                Send(oStream, bRqst, Reply(bRqst, 34), 99)
                dWaiting = Date.Now
            End If
            Thread.Sleep(50)
        Loop
        Return b
    End Function
#End Region

#Region "Logs"
    ' Log id at 36, tag count at 70, trigger tag name at 82, entries (name, data type) at
    ' 324 + i * 40; function status at 72, each entry's status at +34.
    Private Function LogSet(ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, bRqst.Length)
        Dim oLog As New SigmaLog With {.nId = BitConverter.ToInt16(bRqst, 36), .oTrigger = TagByName(bRqst, 82)}
        If oLog.oTrigger Is Nothing AndAlso GetStr(bRqst, 82, 32) <> "" Then
            PutI16(b, 72, SIGMABadTagId)
            Return b
        End If
        Dim nQuantity As Integer = BitConverter.ToInt16(bRqst, 70)
        For i As Integer = 0 To nQuantity - 1
            Dim oTag As SigmaTag = TagByName(bRqst, 324 + i * 40)
            oLog.oTags.Add(oTag)
            oLog.nDataType = BitConverter.ToInt16(bRqst, 324 + i * 40 + 32)
            PutI16(b, 324 + i * 40 + 34, If(oTag Is Nothing, SIGMABadTagId, SIGMASuccess))
        Next
        oLogs(oLog.nId) = oLog
        PutI16(b, 72, SIGMASuccess)
        Return b
    End Function

    Private Function LogCancel(ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 324)
        Dim nId As Short = BitConverter.ToInt16(bRqst, 36)
        PutI16(b, 72, If(oLogs.Remove(nId), SIGMASuccess, SIGMANoData))
        oLogQueue.RemoveAll(Function(x) x.oLog.nId = nId)
        Return b
    End Function

    ' The oldest queued entry: status at 72, log id at 74, time at 254 and date at 262 as text,
    ' value count at 282, values from 324. Get (54) takes the entry, peek (55) leaves it queued.
    Private Function LogGet(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 324)
        If oLogQueue.Count = 0 Then
            PutI16(b, 72, SIGMANoData)
            Return b
        End If
        Dim oEntry As SigmaLogEntry = oLogQueue(0)
        PutI16(b, 72, SIGMASuccess)
        PutI16(b, 74, oEntry.oLog.nId)
        PutStr(b, 254, oEntry.dTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), 8)
        PutStr(b, 262, oEntry.dTime.ToString("MM/dd/yy", CultureInfo.InvariantCulture), 8)
        PutI32(b, 282, oEntry.fdValues.Length)
        If nRqstId = 54 Then
            oLogQueue.RemoveAt(0)
            Dim nSize As Integer = TemplateSize(oEntry.oLog.nDataType)
            Dim nCount As Integer = Math.Min(oEntry.fdValues.Length, (bRqst.Length - 324) \ 40)
            ReDim Preserve b(324 + nCount * nSize - 1)
            For k As Integer = 0 To nCount - 1
                Dim fdValue As Double = oEntry.fdValues(k)
                Select Case oEntry.oLog.nDataType
                    Case 0 : PutI16(b, 324 + k * 2, CShort(Math.Max(Short.MinValue, Math.Min(Short.MaxValue, fdValue))))
                    Case 1 : PutI32(b, 324 + k * 4, CInt(fdValue))
                    Case 2 : Array.Copy(BitConverter.GetBytes(CSng(fdValue)), 0, b, 324 + k * 4, 4)
                    Case 3 : PutF64(b, 324 + k * 8, fdValue)
                End Select
            Next
        End If
        Return b
    End Function
#End Region

    ' Config: database directories at 114 and 194, raw and reduced trend hours at 274 and 282,
    ' reduction rate at 290, raw trend ticks at 614, exception history size at 622.
    Private Function Config(ByVal bRqst() As Byte) As Byte()
        Dim b() As Byte = Reply(bRqst, 727)
        PutStr(b, 114, sDirectory, 79)
        PutStr(b, 194, sDirectory, 79)
        PutF64(b, 274, 24)
        PutF64(b, 282, 720)
        PutI32(b, 290, 10)
        PutI32(b, 614, RawTrendTicks)
        PutI32(b, 622, ExceptionHistoryCount)
        Return b
    End Function

    Private Function Dispatch(ByVal nRqstId As Short, ByVal bRqst() As Byte) As Byte()
        Select Case nRqstId
            Case 9998 : Return Reply(bRqst, 32)
            Case 28 : Return Config(bRqst)
            Case 0, 1, 2, 8, 9, 10, 11, 14, 15 : Return TagValue(nRqstId, bRqst)
            Case 24 To 27 : Return CharValue(nRqstId, bRqst)
            Case 19, 20, 21, 61, 62 : Return Delayed(nRqstId, bRqst)
            Case 5 : Return InitializeTemplate(bRqst)
            Case 6 : Return ReadTemplate(bRqst)
            Case 7 : Return WriteTemplate(bRqst)
            Case 16, 17 : Return TagInfo(nRqstId, bRqst)
            Case 43 : Return TrendData(bRqst)
            Case 32 : Return ExceptionList(oExceptionList, bRqst)
            Case 38 : Return ExceptionList(oExceptionHistory, bRqst)
            Case 33 : Return Acknowledge(bRqst)
            Case 34, 35 : Return ExceptionStats(oExceptionList, bRqst)
            Case 40, 41 : Return ExceptionStats(oExceptionHistory, bRqst)
            Case 22 : Return HandshakeStart(bRqst, Nothing)
            Case 31 : Return HandshakeStatus(bRqst)
            Case 52 : Return LogSet(bRqst)
            Case 53 : Return LogCancel(bRqst)
            Case 54, 55 : Return LogGet(nRqstId, bRqst)
            Case Else : Return Reply(bRqst, 34)
        End Select
    End Function
End Class
