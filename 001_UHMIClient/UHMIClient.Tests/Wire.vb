Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

' Test classes run one at a time: Mono 6.8 was seen to crash when two classes reached the nested
' message classes through reflection at the same moment.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the private message classes nested in Prophecy and SIGMA, and plays the far end of one
''' TCP link so the tests can feed the client chosen frames.
''' </summary>
Friend Module Wire

    Private Const ALL_MEMBERS As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    Public Function Msg(ByVal tOuter As Type, ByVal sClass As String, ParamArray oArgs() As Object) As Object
        Return Activator.CreateInstance(tOuter.GetNestedType(sClass, BindingFlags.NonPublic), oArgs)
    End Function

    Public Function Field(ByVal oMsg As Object, ByVal sName As String) As Object
        Return oMsg.GetType().GetField(sName, ALL_MEMBERS).GetValue(oMsg)
    End Function

    Public Sub SetField(ByVal oMsg As Object, ByVal sName As String, ByVal oValue As Object)
        Dim oField As FieldInfo = oMsg.GetType().GetField(sName, ALL_MEMBERS)
        oField.SetValue(oMsg, Convert.ChangeType(oValue, oField.FieldType))
    End Sub

    ''' <summary>Reads a (parameterised) property of a message, e.g. Read(oMsg, "TagId", bReply, 1).</summary>
    Public Function Read(ByVal oMsg As Object, ByVal sName As String, ParamArray oArgs() As Object) As Object
        Return oMsg.GetType().GetProperty(sName, ALL_MEMBERS).GetValue(oMsg, oArgs)
    End Function

    Public Function Bytes(ByVal oMsg As Object) As Byte()
        Return DirectCast(oMsg.GetType().GetMethod("ToByteArray").Invoke(oMsg, Nothing), Byte())
    End Function

    Public Sub Put(ByVal bTo() As Byte, ByVal nAt As Integer, ByVal oValue As Object)
        Dim bValue() As Byte
        If TypeOf oValue Is String Then
            bValue = Text.Encoding.ASCII.GetBytes(CStr(oValue))
        Else
            bValue = DirectCast(GetType(BitConverter).GetMethod("GetBytes", New Type() {oValue.GetType()}).Invoke(Nothing, New Object() {oValue}), Byte())
        End If
        Array.Copy(bValue, 0, bTo, nAt, bValue.Length)
    End Sub

    Public Function WaitFor(ByVal fCondition As Func(Of Boolean)) As Boolean
        Dim dUntil As Date = Date.Now.AddSeconds(10)
        Do Until fCondition()
            If Date.Now > dUntil Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function

End Module

''' <summary>
''' The server end of one link on a free port of 127.0.0.1; the test says what it reads and writes.
''' </summary>
Friend Class Peer
    Implements IDisposable

    Private ReadOnly oListener As TcpListener
    Private oLink As Socket

    Public Sub New()
        oListener = New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(oListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Function Take(ByVal nBytes As Integer) As Byte()
        If oLink Is Nothing Then
            Dim oAccept = oListener.AcceptSocketAsync()
            If Not oAccept.Wait(10000) Then Throw New TimeoutException("client did not connect")
            oLink = oAccept.Result
            oLink.ReceiveTimeout = 10000
        End If
        Dim bRead(nBytes - 1) As Byte
        Dim nHave As Integer = 0
        Do While nHave < nBytes
            Dim nGot As Integer = oLink.Receive(bRead, nHave, nBytes - nHave, SocketFlags.None)
            If nGot = 0 Then Throw New InvalidOperationException("client closed the link")
            nHave += nGot
        Loop
        Return bRead
    End Function

    ''' <summary>Writes all frames in one send, as a server that has several queued would.</summary>
    Public Sub Send(ParamArray bFrames As Byte()())
        oLink.Send(bFrames.SelectMany(Function(b) b).ToArray())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If oLink IsNot Nothing Then oLink.Close()
        oListener.Stop()
    End Sub

End Class
