Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The SQL Server stand-in (stubs/SqlServer) on a free port of 127.0.0.1 with its data in a fresh
''' folder, for the tests of one collection; databases are made from the editor's schema.
''' </summary>
Public Class SqlStandIn
    Implements IDisposable

    Public ReadOnly nPort As Integer
    Public ReadOnly sDataFolder As String = Path.Combine(Path.GetTempPath(), "uhmi-editor-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sServerDll As String
    Private ReadOnly oProcess As Process

    Public Sub New()
        Dim sRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRoot, "UHMI.sln"))
            sRoot = Path.GetDirectoryName(sRoot.TrimEnd("/"c))
        Loop
        Dim sProject As String = Path.Combine(sRoot, "stubs", "SqlServer", "SqlServer.vbproj")
        sServerDll = Path.Combine(sRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        If Not File.Exists(sServerDll) Then Run("dotnet", "build """ & sProject & """")
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        nPort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Directory.CreateDirectory(sDataFolder)
        oProcess = Process.Start(New ProcessStartInfo("dotnet", """" & sServerDll & """ --port " & nPort & " --data """ & sDataFolder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        oProcess.BeginOutputReadLine()
        Dim dEnd As Date = Now.AddSeconds(30)
        Do
            Try
                Using oClient As New TcpClient("127.0.0.1", nPort)
                End Using
                Exit Do
            Catch ex As SocketException
                If Now > dEnd Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Private Shared Sub Run(ByVal sFile As String, ByVal sArguments As String)
        Using oRun As Process = Process.Start(New ProcessStartInfo(sFile, sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            oRun.StandardOutput.ReadToEnd()
            oRun.WaitForExit()
        End Using
    End Sub

    ''' <summary>A new database made from the schema the editor ships; returns its connection string.</summary>
    Public Function CreateDatabase(ByVal sName As String) As String
        Run("dotnet", """" & sServerDll & """ --data """ & sDataFolder & """ --database " & sName & " --input """ & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "UHMI.sql") & """")
        Return ConnectionString(sName)
    End Function

    Private nDatabases As Integer = 0

    ''' <summary>A database made from the schema under a name no test has used yet: "Editor1", "Editor2" and so on.</summary>
    Public Function CreateNewDatabase() As String
        nDatabases += 1
        Return CreateDatabase("Editor" & nDatabases)
    End Function

    ''' <summary>A new database (CreateNewDatabase) with one UHMI server, "Line 1", in it; nServerId gets the server's Id.</summary>
    Public Function CreateDatabaseWithServer(ByRef nServerId As Integer) As String
        Dim sConnection As String = CreateNewDatabase()
        nServerId = Ui.Sql(sConnection, "exec spInsertServer 'Line 1','L1', (Select Id From Servers Where Parent = 0), 2")
        Return sConnection
    End Function

    Public Function ConnectionString(ByVal sDatabase As String) As String
        Return "Data Source=127.0.0.1," & nPort & ";Initial Catalog=" & sDatabase & ";User ID=sa;Password=test"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            oProcess.Kill()
            oProcess.WaitForExit()
        Catch ex As Exception
        End Try
        Data.SqlClient.SqlConnection.ClearAllPools()
        Try
            Directory.Delete(sDataFolder, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

<CollectionDefinition("SQL")>
Public Class SqlCollection
    Implements ICollectionFixture(Of SqlStandIn)
End Class
