''' <summary>
''' Reply matching of the TCP link: the test plays the server end of a real connection.
''' </summary>
Public Class ProphecyLinkTests

    Private Shared Function Frame(ByVal lSerial As Integer, ByVal lStatus As Integer) As Byte()
        Dim b(27) As Byte
        Put(b, 0, 28S) : Put(b, 4, lSerial) : Put(b, 8, lStatus)
        Return b
    End Function

    ''' <summary>
    ''' The hello is the server's licence check: its reply is found past a waiting frame and a
    ''' frame of another serial (either, if taken, would leave the link Connected), and the
    ''' refusal leaves no usable link.
    ''' </summary>
    <Fact>
    Public Sub HelloReplyIsMatchedBySerialPastWaitingAndStaleFramesAndRefusalLeavesNoUsableLink()
        Using oPeer As New Peer
            Dim oClient As New Prophecy("127.0.0.1", UHMI.LicenseType.Standard, oPeer.Port)
            Try
                Dim bHello = oPeer.Take(28)
                Assert.Equal(28S, BitConverter.ToInt16(bHello, 0))
                Assert.Equal(0S, BitConverter.ToInt16(bHello, 2))
                Assert.Equal(1, BitConverter.ToInt32(bHello, 4))
                oPeer.Send(Frame(1, 1), Frame(7, Prophecy.ProphecyDataError), Frame(1, Prophecy.ProphecyLicenseFailed))
                Assert.True(WaitFor(Function() oClient.oConnectionState = Prophecy.ConnectionState.LicenseFailed))
                Assert.Equal(Date.MinValue, oClient.GetServerTime())
                Assert.Equal(5, oClient.lTransportStatus)
            Finally
                oClient.Shutdown()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A hello reply cut short by the server closing the link fails the hello and frees the link.
    ''' </summary>
    <Fact>
    Public Sub AReplyCutShortByAClosedLinkFailsTheRequest()
        Dim oPeer As New Peer
        Dim oClient As New Prophecy("127.0.0.1", UHMI.LicenseType.Standard, oPeer.Port)
        oPeer.Take(28)
        oPeer.Send(Frame(1, Prophecy.ProphecyLicenseFailed).Take(10).ToArray())
        oPeer.Dispose()
        Assert.True(Threading.Tasks.Task.Run(Function() oClient.GetServerTime()).Wait(10000))
        oClient.Shutdown()
    End Sub

End Class
