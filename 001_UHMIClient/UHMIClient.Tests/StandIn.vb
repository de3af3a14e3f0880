Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A server stand-in from stubs/ (SigmaServer, ProphecyServer) run with dotnet on a free port of
''' 127.0.0.1 (or a given one) until Dispose.
''' </summary>
Friend Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' The dotnet child process; it runs until Dispose kills it.
    ''' </summary>
    Private ReadOnly oProcess As Process
    Public ReadOnly Port As Integer

    ''' <summary>
    ''' A port of 0 means choose a free one. The port always goes last on the command line, after
    ''' sArgument, and the constructor blocks until the child prints a line containing "listening"
    ''' or 20 seconds pass.
    ''' </summary>
    Public Sub New(ByVal sName As String, Optional ByVal sArgument As String = "", Optional ByVal nPort As Integer = 0)
        If nPort = 0 Then
            ' Binding to port 0 lets the OS pick a free port. The listener is stopped at once so
            ' the child can bind that port itself.
            Dim oFree As New TcpListener(IPAddress.Loopback, 0)
            oFree.Start()
            nPort = CType(oFree.LocalEndpoint, IPEndPoint).Port
            oFree.Stop()
        End If
        Port = nPort
        ' The path to the dll is quoted so that spaces in it survive. An empty sArgument just
        ' leaves an extra space before the port.
        Dim oStart As New ProcessStartInfo("dotnet", """" & Program(sName) & """ " & sArgument & " " & nPort)
        oStart.UseShellExecute = False
        oStart.RedirectStandardOutput = True
        Dim oListening As New Threading.ManualResetEvent(False)
        oProcess = New Process With {.StartInfo = oStart}
        ' The handler runs on the output-reader thread. Any line containing "listening" sets the
        ' event, and later lines set it again with no effect.
        AddHandler oProcess.OutputDataReceived, Sub(o, e) If e.Data IsNot Nothing AndAlso e.Data.Contains("listening") Then oListening.Set()
        oProcess.Start()
        oProcess.BeginOutputReadLine()
        ' On a timeout the child is killed before the exception is thrown, so no stray process is
        ' left running.
        If Not oListening.WaitOne(20000) Then
            Dispose()
            Throw New InvalidOperationException(sName & " did not start")
        End If
    End Sub

    ''' <summary>The newest build of stubs/name found above the test's folder.</summary>
    Private Shared Function Program(ByVal sName As String) As String
        ' The search walks up from the test's output folder, one parent at a time, until a folder
        ' holding stubs/name is found.
        Dim oDirectory As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(oDirectory.FullName, "stubs", sName))
            oDirectory = oDirectory.Parent
        Loop
        ' Several builds can sit under bin, so the one with the newest write time wins.
        Return New DirectoryInfo(Path.Combine(oDirectory.FullName, "stubs", sName, "bin")).GetFiles(sName & ".dll", SearchOption.AllDirectories).
            OrderByDescending(Function(f) f.LastWriteTimeUtc).First().FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The kill happens only while the child still runs, and WaitForExit makes Dispose return
        ' only after the child has ended.
        If Not oProcess.HasExited Then oProcess.Kill()
        oProcess.WaitForExit()
    End Sub

End Class
