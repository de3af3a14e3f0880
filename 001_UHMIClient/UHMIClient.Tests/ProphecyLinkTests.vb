Imports System.Threading.Tasks

''' <summary>
''' Reply matching of the TCP link: the test plays the server end of a real connection.
''' </summary>
Public Class ProphecyLinkTests

    Private Shared Function Frame(ByVal lSerial As Integer, ByVal lStatus As Integer, Optional ByVal dlSystemTime As Long = 0) As Byte()
        Dim b(27) As Byte
        Put(b, 0, 28S) : Put(b, 4, lSerial) : Put(b, 8, lStatus) : Put(b, 20, dlSystemTime)
        Return b
    End Function

    <Fact>
    Public Sub RepliesAreMatchedBySerialPastWaitingAndStaleFrames()
        Using oPeer As New Peer
            Dim oClient As New Prophecy("127.0.0.1", UHMI.LicenseType.Standard, oPeer.Port)
            Try
                Dim bHello = oPeer.Take(28)
                Assert.Equal(28S, BitConverter.ToInt16(bHello, 0))
                Assert.Equal(0S, BitConverter.ToInt16(bHello, 2))
                Assert.Equal(1, BitConverter.ToInt32(bHello, 4))
                oPeer.Send(Frame(1, 1), Frame(7, 0), Frame(1, 0))
                Assert.True(WaitFor(Function() oClient.oConnectionState = Prophecy.ConnectionState.Connected))

                Dim dlOld As Long = New Date(2001, 1, 1).ToFileTime(), dlNow As Long = New Date(2024, 2, 3, 4, 5, 6).ToFileTime()
                Dim oServer = Task.Run(Sub()
                                           Assert.Equal(2, BitConverter.ToInt32(oPeer.Take(28), 4))
                                           oPeer.Send(Frame(1, 0, dlOld), Frame(2, 1, dlOld), Frame(2, 0, dlNow))
                                       End Sub)
                Assert.Equal(Date.FromFileTime(dlNow), oClient.GetServerTime())
                oServer.Wait()
            Finally
                oClient.Shutdown()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HelloRefusedWithLicenceFailureLeavesNoUsableLink()
        Using oPeer As New Peer
            Dim oClient As New Prophecy("127.0.0.1", UHMI.LicenseType.Standard, oPeer.Port)
            Try
                oPeer.Take(28)
                oPeer.Send(Frame(1, Prophecy.ProphecyLicenseFailed))
                Assert.True(WaitFor(Function() oClient.oConnectionState = Prophecy.ConnectionState.LicenseFailed))
                Assert.Equal(Date.MinValue, oClient.GetServerTime())
                Assert.Equal(5, oClient.lTransportStatus)
            Finally
                oClient.Shutdown()
            End Try
        End Using
    End Sub

End Class
