' Stand-in for Microsoft SQL Server for the UHMI Database Editor: start-up. It listens on
' 127.0.0.1 and keeps each database as a SQLite file in the data folder; with --input it runs a
' T-SQL script (batches between GO lines) in one database, as sqlcmd -i does, and stops.
' Start: dotnet SqlServer.dll [--port 14330] [--data ./data] [--database UHMI --input UHMI.sql]
Module Program
    Function Main(ByVal sArgs() As String) As Integer
        Dim oArgs As New Dictionary(Of String, String) From {{"--port", "14330"}, {"--data", "data"}, {"--database", "UHMI"}, {"--input", ""}}
        For n As Integer = 0 To sArgs.Length - 2 Step 2 : oArgs(sArgs(n).ToLowerInvariant()) = sArgs(n + 1) : Next
        Session.sDataFolder = Path.GetFullPath(oArgs("--data"))
        Directory.CreateDirectory(Session.sDataFolder)
        If oArgs("--input") <> "" Then Return New Session().RunScript(oArgs("--database"), File.ReadAllText(oArgs("--input")))
        Dim oListener As New TcpListener(IPAddress.Loopback, CInt(oArgs("--port")))
        oListener.Start()
        Console.WriteLine("SqlServer listening on 127.0.0.1:" & oArgs("--port") & ", data in " & Session.sDataFolder)
        Do
            Dim oSession As New TdsSession(oListener.AcceptTcpClient())
            Dim oThread As New Thread(AddressOf oSession.Run) With {.IsBackground = True}
            oThread.Start()
        Loop
    End Function
End Module
