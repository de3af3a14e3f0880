Imports FendaToCommon.RegistryFunctions
Imports UHMIEditor.UHMIEditorGlobal

''' <summary>Starting the editor, its layout, and the screens that need no database.</summary>
Public Class StartTests

    <Fact>
    Public Sub FirstStartOffersRestoreInTheMainWindow()
        Using oUi As New Ui
            oUi.SetStart("", -1, 1)
            oUi.Start()
            ' Until pumps messages for up to 20 seconds, since the restore screen opens as a tab
            ' after Start returns; the tab is found by its caption "Restore From Backup".
            Assert.True(oUi.Until(Function() oUi.Screen(Of UHMIEditor.frmFileToRestore)("Restore From Backup") IsNot Nothing))
            ' Single fails unless exactly one message box has been answered, so the first start
            ' must show its never-connected note and nothing else.
            Assert.Contains("never been connected", oUi.oMessages.Single())
            For Each sMenu As String In {"File", "Objects", "Drive Overviews", "Users", "Backup", "Help"}
                Assert.NotNull(oUi.Menu(sMenu))
            Next
            Assert.Equal("", oUi.oMain.lblCurrentDatabase.Text)
            ' The clock label is filled by a timer, so the test waits for it; the pattern needs
            ' six digits, as in "09:05:03".
            Assert.True(oUi.Until(Function() oUi.oMain.lblTime.Text Like "##:##:##"))
        End Using
    End Sub

    <Fact>
    Public Sub LaterStartWithoutConnectionAsksForTheDatabase()
        Using oUi As New Ui
            oUi.SetStart("", -1, 0)
            Dim bAsked As Boolean = False
            ' The handler returns False for every other form, so the Ui timer still answers
            ' message boxes with OK; cancelling this dialog leaves the editor with no connection.
            oUi.oDialogs.Add(Function(f)
                                 If TypeOf f IsNot UHMIControls.frmSelectDatabaseForClientSettings Then Return False
                                 bAsked = True
                                 f.DialogResult = DialogResult.Cancel
                                 Return True
                             End Function)
            oUi.Start()
            Assert.True(oUi.Until(Function() bAsked))
            Assert.Contains("Can't find connection information", oUi.oMessages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub WindowLayoutComesBackFromTheRegistryAndIsSavedOnClose()
        Using oUi As New Ui
            oUi.SetStart("", -1, 0)
            ' The layout is written before Start because the main window reads it as it opens.
            SetUserRegistryValue("UHMI\Editor\NonMdiMain", "WindowState", CInt(FormWindowState.Normal))
            SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Left", 40)
            SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Top", 30)
            SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Width", 700)
            SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Height", 500)
            Dim oMain = oUi.Start()
            ' Bounds checks position and size together: left 40, top 30, width 700, height 500.
            Assert.Equal(New Rectangle(40, 30, 700, 500), oMain.Bounds)
            oMain.Width = 650
            oMain.Close()
            Assert.Equal(650, CInt(GetUserRegistryValue("UHMI\Editor\NonMdiMain", "Width", 0, False)))
            ' LastServerId keeps the -1 that SetStart wrote, as no server was chosen.
            Assert.Equal(-1, CInt(GetUserRegistryValue("UHMI\Editor", "LastServerId", 0, False)))
        End Using
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheCopyright()
        Using oUi As New Ui
            oUi.SetStart("", -1, 0)
            Dim sAbout As String = Nothing
            oUi.oDialogs.Add(Function(f)
                                 If TypeOf f IsNot UHMIControls.AboutBox2 Then Return False
                                 sAbout = String.Join("|", f.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(c.Controls.Cast(Of Control)())).Select(Function(c) c.Text))
                                 ' Returning True after closing keeps the timer from also setting
                                 ' Cancel on this form.
                                 f.Close()
                                 Return True
                             End Function)
            oUi.Start()
            oUi.Click("Help", "About")
            Assert.Contains("© 2023 FendaTo", sAbout)
        End Using
    End Sub

    <Fact>
    Public Sub ScreensNeedADatabaseAndAServer()
        Using oUi As New Ui
            oUi.SetStart("", -1, 0)
            oUi.Start()
            ' Clearing drops any messages from starting, so Single below sees only the menu
            ' click's message.
            oUi.oMessages.Clear()
            oUi.Click("Objects", "Variables")
            Assert.Contains("connection string not configured", oUi.oMessages.Single())
            ' A connection string on port 1 passes the first check and reaches the server check;
            ' the earlier message stays in the list, hence Last.
            gsConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=X"
            oUi.Click("Objects", "Variables")
            Assert.Contains("UHMI Server not selected", oUi.oMessages.Last())
            Assert.Equal(0, oUi.Tabs().Count)
            ' The global is shared by the whole editor, so the made-up connection is cleared
            ' before the next test.
            gsConnectionString = ""
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionStringKeysAreFoundRegardlessOfCaseAndSpaces()
        ' Holds a lower-case spaced key and a password containing "=": lookups ignore case and
        ' spaces, keep everything after the first "=", and give "" for a missing key.
        Dim s As String = "Data Source=127.0.0.1,1433; user id = sa;Password=a=b;Initial Catalog=UHMI"
        Assert.Equal("127.0.0.1,1433", ExtractFromConnectionString(s, "data source"))
        Assert.Equal("sa", ExtractFromConnectionString(s, "User ID"))
        Assert.Equal("a=b", ExtractFromConnectionString(s, "Password"))
        Assert.Equal("", ExtractFromConnectionString(s, "Integrated Security"))
    End Sub
End Class
