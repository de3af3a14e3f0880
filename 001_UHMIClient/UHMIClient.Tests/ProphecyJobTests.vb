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
            oProphecy.Shutdown()
        End Using
    End Sub

End Class
