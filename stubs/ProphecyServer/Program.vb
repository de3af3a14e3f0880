' Stand-in for the Prophecy runtime server that UHMIClient's Prophecy class talks to over TCP
' (default port 25857). The hello is the server's licence check, and this stand-in refuses it:
' every message (hello and keep-alive alike) is answered with the 28-byte reply header carrying
' status 4 (licence failed), so the client ends in ConnectionState.LicenseFailed.
' Start: dotnet ProphecyServer.dll [port]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Private Const ProphecyLicenseFailed As Integer = 4
    Private dStartTime As Date = Date.Now

    Sub Main(ByVal sArgs() As String)
        Dim nPort As Integer = 25857
        If sArgs.Length > 0 Then nPort = CInt(sArgs(0))
        Dim oListener As New TcpListener(IPAddress.Loopback, nPort)
        oListener.Start()
        Console.WriteLine("ProphecyServer listening on 127.0.0.1:" & nPort)
        Do
            Dim oClient As TcpClient = oListener.AcceptTcpClient()
            Dim oThread As New Thread(Sub() Serve(oClient))
            oThread.IsBackground = True
            oThread.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal oClient As TcpClient)
        Try
            Using oStream As NetworkStream = oClient.GetStream()
                Dim bLength(1) As Byte
                Do While ReadAll(oStream, bLength, 0, 2)
                    Dim nLength As Integer = BitConverter.ToInt16(bLength, 0)
                    If nLength < 12 Then Exit Do
                    Dim bRequest(nLength - 1) As Byte
                    Array.Copy(bLength, bRequest, 2)
                    If Not ReadAll(oStream, bRequest, 2, nLength - 2) Then Exit Do
                    ' Reply: length at 0, the request's id at 2 and serial number at 4, status at 8,
                    ' start time at 12 and system time at 20 (file times).
                    Dim bReply(27) As Byte
                    Array.Copy(BitConverter.GetBytes(CShort(28)), 0, bReply, 0, 2)
                    Array.Copy(bRequest, 2, bReply, 2, 6)
                    Array.Copy(BitConverter.GetBytes(ProphecyLicenseFailed), 0, bReply, 8, 4)
                    Array.Copy(BitConverter.GetBytes(dStartTime.ToFileTime()), 0, bReply, 12, 8)
                    Array.Copy(BitConverter.GetBytes(Date.Now.ToFileTime()), 0, bReply, 20, 8)
                    oStream.Write(bReply, 0, bReply.Length)
                    Console.WriteLine("request " & BitConverter.ToInt16(bRequest, 2) & " refused: licence failed")
                Loop
            End Using
        Catch
        Finally
            oClient.Close()
        End Try
    End Sub

    Private Function ReadAll(ByVal oStream As NetworkStream, ByVal bBuffer() As Byte, ByVal nOffset As Integer, ByVal nCount As Integer) As Boolean
        Do While nCount > 0
            Dim nRead As Integer = oStream.Read(bBuffer, nOffset, nCount)
            If nRead <= 0 Then Return False
            nOffset += nRead
            nCount -= nRead
        Loop
        Return True
    End Function
End Module
