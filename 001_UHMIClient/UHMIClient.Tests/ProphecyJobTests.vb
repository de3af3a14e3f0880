''' <summary>
''' Prophecy against the ProphecyServer stand-in, which refuses the hello (the server's licence
''' check): the connection ends LicenseFailed and the requests behind the licence go unsent.
''' </summary>
Public Class ProphecyJobTests

    <Fact>
    Public Sub TheRefusedHelloEndsLicenseFailedAndRequestsThenFail()
        Using oServer As New StandIn("ProphecyServer")
            Dim oProphecy As New Prophecy("127.0.0.1", UHMI.LicenseType.Standard, oServer.Port)
            Assert.True(WaitFor(Function() oProphecy.oConnectionState = Prophecy.ConnectionState.LicenseFailed))
            Assert.Equal(CInt(Prophecy.ProphecyLicenseFailed), oProphecy.lTransportStatus)
            Assert.Equal(-1, oProphecy.GetTagId("PUMP1_SPEED"))
            Assert.Equal(CInt(Prophecy.ProphecyRequestError), oProphecy.lTransportStatus)
            Assert.Equal(Prophecy.ConnectionState.LicenseFailed, oProphecy.oConnectionState)
            ' A failed event peek ends the polling loop, and an empty tag list reads no samples.
            Assert.False(oProphecy.PeekClientEvent(0, Date.MinValue, 0))
            Assert.False(oProphecy.GetClientEventRaw(0, Date.MinValue, 0, New Integer(0) {}))
            Assert.Equal(0, oProphecy.GetRawStreamSamples(New Integer() {}, Date.Now, 1, 10, New Single(9) {}))
            oProphecy.Shutdown()
        End Using
    End Sub

End Class
