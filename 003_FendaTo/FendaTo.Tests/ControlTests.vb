Imports FendaToCustomControls
Imports UHMIControls

''' <summary>The editor's window jobs that run through this library's controls.</summary>
Public Class ControlTests

    <Fact>
    Public Sub ColorValueEditor_TakesColourTextAndReportsChanges()
        ' Value accepts colour text or a Color. ValueChanged is expected only twice: on the change
        ' to Red and on the clear to "". Assigning Color.Red again, when it is already Red, must
        ' not raise it.
        Using oEditor As New ColorValueEditor(False)
            Dim nChanges As Integer = 0
            AddHandler oEditor.ValueChanged, Sub() nChanges += 1
            oEditor.Value = "Red"
            Assert.Equal(Color.Red, oEditor.Value)
            oEditor.Value = Color.Red
            Assert.Equal(1, nChanges)
            oEditor.Value = ""
            Assert.Equal("", oEditor.Value)
            Assert.Equal(2, nChanges)
        End Using
    End Sub

    <Fact>
    Public Sub SelectDatabase_ReadsAndBuildsTheConnectionString()
        Using frm As New frmSelectDatabaseForClientSettings()
            ' Setting the connection string splits it across the four text boxes. The server keeps
            ' its ",1433" port suffix.
            frm.ConnectionString = "Data Source=127.0.0.1,1433;Initial Catalog=UHMI;User ID=sa;Password=secret"
            Assert.Equal("127.0.0.1,1433", frm.txtServer.Text)
            Assert.Equal("UHMI", frm.txtDatabase.Text)
            Assert.Equal("sa", frm.txtUserId.Text)
            Assert.Equal("secret", frm.txtPassword.Text)
            ' Reading ConnectionString rebuilds it from the current boxes. Editing only the
            ' database changes Initial Catalog and keeps the other parts.
            frm.txtDatabase.Text = "Plant2"
            Dim oBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder(frm.ConnectionString)
            Assert.Equal("Plant2", oBuilder.InitialCatalog)
            Assert.Contains("Data Source=127.0.0.1,1433", frm.ConnectionString)
            Assert.Contains("Initial Catalog=Plant2", frm.ConnectionString)
            Assert.Contains("User ID=sa", frm.ConnectionString)
            Assert.Contains("Password=secret", frm.ConnectionString)
        End Using
    End Sub

    <Fact>
    Public Sub UserDefinedPreview_ShowsVisibleWordsWithTheirBits()
        ' Of the three words, "Hidden" is never made visible, so the form is expected to show only
        ' two group controls.
        Dim oScreen As New UserDefinedScreen With {.Name = "Drive A"}
        Dim oStatus As New UserDefinedWord With {.Name = "Status", .Type = FendaToCommon.CommonGlobal.UserDefinedWordType.Word16Bit, .ClientLabel = "Status Word", .FillInEmptyValues = True, .Visible = True}
        oStatus.Layout.Add(New UserDefinedWordLayout With {.Index = 3, .ClientLabel = "Running", .SetColor = "Lime", .ClearColor = "Control"})
        Dim oCode As New UserDefinedWord With {.Name = "Fault", .Type = FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode, .Visible = True}
        oCode.Layout.Add(New UserDefinedWordLayout With {.Index = 7, .ClientLabel = "Overcurrent", .SetColor = "White", .ClearColor = "255, 0, 0"})
        oScreen.Words.AddRange({oStatus, New UserDefinedWord With {.Name = "Hidden", .Type = FendaToCommon.CommonGlobal.UserDefinedWordType.Bit}, oCode})
        ' The screen is registered as "Drive A" but requested as "drive a", so the lookup is
        ' expected to ignore case.
        DriveOverviewSupport.oUserDefinedScreens("Drive A") = oScreen
        Dim oInfo As New FendaToCommon.DriveDiagnosticsInfoClass With {.SectionName = "Preview"}
        oInfo.DriveInfo.sUserDefinedScreenName = "drive a"
        Using frm As New frmUserDefined(oInfo, True, True)
            Assert.Equal(2, frm.oPanel.Controls.Count)
            ' The 16-bit word gives 16 bit labels. Index 3 shows its layout label, and a bit
            ' without a label shows "Bit n", counted from 0.
            Dim oBits As Control.ControlCollection = frm.oPanel.Controls(0).Controls(0).Controls
            Assert.Equal("Status Word", frm.oPanel.Controls(0).Text)
            Assert.Equal(16, oBits.Count)
            Assert.Equal("Running", oBits(3).Text)
            Assert.Equal("Bit 4", oBits(4).Text)
            ' The integer-code word shows one label per layout entry. SetColor goes to the text
            ' colour, and the "255, 0, 0" ClearColor is read as red for the background.
            Dim oCodeLabel As Control = frm.oPanel.Controls(1).Controls(0).Controls(0)
            Assert.Equal("Overcurrent", oCodeLabel.Text)
            Assert.Equal(Color.White.ToArgb(), oCodeLabel.ForeColor.ToArgb())
            Assert.Equal(Color.Red.ToArgb(), oCodeLabel.BackColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DockingManager_ShowsOneTabPerScreen()
        Using frmMain As New Form()
            ' The main form is shown first so that docked forms have a live parent.
            frmMain.Show()
            Dim oManager As New [Global].DockingManager(frmMain, "", Nothing)
            Dim frmFirst As New Form()
            ' Docking as a document turns the form into a child control inside a tab, so it stops
            ' being top-level.
            oManager.SwitchTo(frmFirst, "Variables", [Global].DockingManager.State.Document)
            Assert.False(frmFirst.TopLevel)
            Dim bFirstClosed As Boolean = False
            AddHandler frmFirst.FormClosed, Sub() bFirstClosed = True
            Dim frmSecond As New Form()
            ' A second form under the same tab name replaces the first. The tab count stays at
            ' one, the tab now holds the new form, and the old form is closed.
            oManager.SwitchTo(frmSecond, "Variables", [Global].DockingManager.State.Document)
            Assert.Equal(1, oManager.TabPages.Count)
            Assert.Same(frmSecond, oManager.TabPages(0).Controls(0))
            Assert.True(bFirstClosed)
            oManager.SwitchTo(New Form(), "Trends", [Global].DockingManager.State.Document)
            Assert.Equal(2, oManager.TabPages.Count)
            ' Closing a docked form removes its tab, which leaves only "Trends".
            frmSecond.Close()
            Assert.Equal(1, oManager.TabPages.Count)
            Assert.Equal("Trends", oManager.TabPages(0).Text)
        End Using
    End Sub

End Class
