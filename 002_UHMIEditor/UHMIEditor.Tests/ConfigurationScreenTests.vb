Imports System.IO
Imports UHMIEditor.UHMIEditorGlobal

''' <summary>
''' Recipe, Setpoints, Live Curves, Users, Bulk Updates and SPC, each opened from the menu on a
''' database made from the editor's schema and driven through the screen's own handlers.
''' </summary>
<Collection("SQL")>
Public Class ConfigurationScreenTests
    ''' <summary>
    ''' Supplied by xUnit through the constructor. It is handed to StartOnNewDatabase by each test,
    ''' and the Bulk Updates test also uses its data folder. Tests in the same named collection do
    ''' not run in parallel, so they never share a database at the same moment.
    ''' </summary>
    Private ReadOnly oSql As SqlStandIn

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so this runs once per test and
    ''' keeps no state from one test to the next.
    ''' </summary>
    Public Sub New(ByVal oSqlStandIn As SqlStandIn)
        oSql = oSqlStandIn
    End Sub

    ''' <summary>A control of a screen (WithEvents members are properties).</summary>
    Private Shared Function Member(ByVal frm As Object, ByVal sName As String) As Object
        ' NonPublic is included so that Friend and Private controls are found too. If no property
        ' has the name, GetProperty returns Nothing and GetValue throws, so a renamed control
        ' fails at run time, not at compile time.
        Return frm.GetType().GetProperty(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(frm)
    End Function

    ''' <summary>Adds a row to the screen's grid sGrid (bound through sBindingSource) as a user does (Ui.AddGridRow).</summary>
    Private Shared Sub AddRow(ByVal frm As Object, ByVal sGrid As String, ByVal sBindingSource As String, ByVal sDefaults As String, ByVal sValidated As String, ByVal ParamArray oValues() As Object)
        ' The grid and binding source are looked up by name. The handler names and the values go
        ' on to Ui.AddGridRow unchanged, and the values alternate column name, then value:
        ' "Label", "Speed" fills column Label with Speed.
        Ui.AddGridRow(frm, Member(frm, sGrid), Member(frm, sBindingSource), sDefaults, sValidated, oValues)
    End Sub

    ''' <summary>Closes a screen's tab and opens the screen again from the menu.</summary>
    Private Shared Function Reopen(Of T As Form)(ByVal oUi As Ui, ByVal frm As Form, ByVal sCaption As String, ByVal ParamArray sMenu() As String) As T
        ' The caller's reference to the closed form must not be used after this; each test
        ' reassigns its variable to the returned screen.
        frm.Close()
        ' Lets the close be processed before the menu is clicked again, so the assertions that
        ' follow each Reopen read what the new screen loads after saving.
        Application.DoEvents()
        oUi.Click(sMenu)
        Return oUi.Screen(Of T)(sCaption)
    End Function

    <Fact>
    Public Sub RecipeConfigurationStoresElementsDataColumnsAndGeneralSettings()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Recipe", "Configuration")
            Dim frm = oUi.Screen(Of UHMIEditor.frmRecipeConfiguration)("Recipe Configuration")
            ' One click on a new database adds one data column, so the maximum label reads 1 and
            ' the element below can use field D1.
            frm.btnAddDataColumn.PerformClick()
            Assert.Equal("1", frm.lblMaxDataColumns.Text)
            AddRow(frm, "oDataGridView", "oBindingSource", "_DefaultValuesNeeded", "_RowValidated", "Label", "Speed", "Rvar_Name", "R_SPEED", "DatabaseFieldName", "D1")
            frm.txtRecipeManagerTitle.Text = "Line 1 Recipes"
            frm.chkSigmaFormatString.Checked = True
            ' Two saves in a row: the first inserts the general row and the second updates it, so
            ' the count check after the reopen expects exactly one SimpleRecipeGeneral row.
            frm.btnSaveGeneral.PerformClick()
            Assert.Equal("General Information Insert Successful.", oUi.oMessages.Last())
            frm.txtRecipeManagerTitle.Text = "Recipes"
            frm.btnSaveGeneral.PerformClick()
            Assert.Equal("General Information Update Successful.", oUi.oMessages.Last())

            frm = Reopen(Of UHMIEditor.frmRecipeConfiguration)(oUi, frm, "Recipe Configuration", "Recipe", "Configuration")
            Assert.Equal("Recipes", frm.txtRecipeManagerTitle.Text)
            Assert.True(frm.chkSigmaFormatString.Checked)
            Assert.Equal("1", frm.lblMaxDataColumns.Text)
            ' The query also pins DataType to 32, the value that Integer32, DoubleInteger and
            ' Int32 share in UHMI.Tag.DataType, although the row entered above gave no type.
            Assert.Equal("D1", Ui.Sql(sConnection, "Select DatabaseFieldName From SimpleRecipeElement Where Label = 'Speed' And DataType = 32 And ServerId = " & gnServerId))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From SimpleRecipeGeneral"))

            oUi.Click("Recipe", "Data")
            Dim frmData = oUi.Screen(Of UHMIEditor.frmRecipeData)("Recipe Data")
            Assert.Equal("Speed", frmData.oDataGridView.Columns("D1").HeaderText)
            ' No values are given, so whatever lands in D1 comes from the grid's defaults; the
            ' query then expects "Recipe Name".
            AddRow(frmData, "oDataGridView", "oBindingSource", "_DefaultValuesNeeded", "_RowValidated")
            Assert.Equal("Recipe Name", Ui.Sql(sConnection, "Select D1 From SimpleRecipeData Where ServerId = " & gnServerId))
        End Using
    End Sub

    <Fact>
    Public Sub RecipeDataColumnsFollowTheHighestFieldAndSkipDuplicates()
        Using oUi As New Ui
            ' Worked case: the columns present are D1 and D3, and both elements point at D3. The
            ' highest field is D3, not the column count of two, which the label check expects as
            ' 3.
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql, sSetup:="Alter Table SimpleRecipeData ADD D1 varchar(50) NULL, D3 varchar(50) NULL; " &
                "Insert SimpleRecipeElement (ServerId, Label, DatabaseFieldName, SortOrder) Values (@ServerId, 'Speed', 'D3', 1); " &
                "Insert SimpleRecipeElement (ServerId, Label, DatabaseFieldName, SortOrder) Values (@ServerId, 'Feed', 'D3', 2)")
            oUi.Click("Recipe", "Configuration")
            Dim frm = oUi.Screen(Of UHMIEditor.frmRecipeConfiguration)("Recipe Configuration")
            Assert.Equal("3", frm.lblMaxDataColumns.Text)
            ' The column added follows the highest field: with D3 present, the new one is D4, not
            ' D3 or D2.
            frm.btnAddDataColumn.PerformClick()
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From INFORMATION_SCHEMA.columns Where Table_Name = 'SimpleRecipeData' And Column_Name = 'D4'"))

            oUi.Click("Recipe", "Data")
            Dim frmData = oUi.Screen(Of UHMIEditor.frmRecipeData)("Recipe Data")
            ' Feed has SortOrder 2, so it is the element reported as the duplicate. Speed, sorted
            ' first, keeps the D3 header.
            Assert.Contains("The duplicate column is : D3 for element Feed", oUi.oMessages.Last())
            Assert.Equal("Speed", frmData.oDataGridView.Columns("D3").HeaderText)
            Assert.Equal(3, frmData.oDataGridView.Columns.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SetpointsStoreARow()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Setpoints")
            Dim frm = oUi.Screen(Of UHMIEditor.frmSetpointsConfiguration)("Setpoint Configuration")
            AddRow(frm, "oDataGridView", "oBindingSource", "_DefaultValuesNeeded", "_RowValidated", "SectionName", "Drive", "Parameter", "Speed", "VarSetpoint", "SP_SPEED", "Function", "Ramp")
            frm = Reopen(Of UHMIEditor.frmSetpointsConfiguration)(oUi, frm, "Setpoint Configuration", "Setpoints")
            Assert.Equal("SP_SPEED", CType(frm.oBindingSource(0), DataRowView)("VarSetpoint"))
            ' HighLimit 1000 and StringFormat '0.0' were never entered, so they come from the
            ' grid's default values. Function is bracketed because it is a reserved word in SQL
            ' Server.
            Assert.Equal("Ramp", Ui.Sql(sConnection, "Select [Function] From SimpleSetpoints Where Parameter = 'Speed' And HighLimit = 1000 And StringFormat = '0.0' And ServerId = " & gnServerId))
        End Using
    End Sub

    ''' <summary>
    ''' Enters the first screen of Live Curves, then its first curve. (Mono's grid, filtered while it
    ''' shows its new row, keeps only that row: it shows the new row again once the filter is set.)
    ''' </summary>
    Private Shared Sub SelectScreen(ByVal frm As UHMIEditor.frmLiveCurves)
        frm.dgvLiveCurves.AllowUserToAddRows = False
        frm.dgvLiveCurveReferences.AllowUserToAddRows = False
        ' Entering row 0 of the screens grid selects the first screen. The labels then name it, as
        ' in "Live Curves in Press", and the curve grid shows only that screen's curves.
        Ui.Raise(frm, "dgvScreens_CellEnter", New DataGridViewCellEventArgs(0, 0))
        frm.dgvLiveCurves.AllowUserToAddRows = True
        frm.dgvLiveCurveReferences.AllowUserToAddRows = True
        ' The first time this runs, before any curve is added, the curve list is empty and there
        ' is no row 0 to enter.
        If frm.oBSLiveCurves.Count > 0 Then Ui.Raise(frm, "dgvLiveCurves_CellEnter", New DataGridViewCellEventArgs(0, 0))
    End Sub

    <Fact>
    Public Sub LiveCurvesStoreScreensCurvesAndReferences()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Live Curves")
            Dim frm = oUi.Screen(Of UHMIEditor.frmLiveCurves)("Live Curves")
            ' Each level is added and then reopened before the next one, so the child rows below
            ' are made against parents read back from the database.
            AddRow(frm, "dgvScreens", "oBSScreens", "dgvScreens_DefaultValuesNeeded", "dgvScreens_RowValidated", "Name", "Press")
            frm = Reopen(Of UHMIEditor.frmLiveCurves)(oUi, frm, "Live Curves", "Live Curves")
            SelectScreen(frm)
            Assert.Equal("Live Curves in Press", frm.lblLiveCurves.Text)
            AddRow(frm, "dgvLiveCurves", "oBSLiveCurves", "dgvLiveCurves_DefaultValuesNeeded", "dgvLiveCurves_RowValidated", "Name", "Force", "XMin", 0.1)
            frm = Reopen(Of UHMIEditor.frmLiveCurves)(oUi, frm, "Live Curves", "Live Curves")
            SelectScreen(frm)
            Assert.Equal("References in Force", frm.lblLiveCurveReferences.Text)
            AddRow(frm, "dgvLiveCurveReferences", "oBSLiveCurveReferences", "dgvLiveCurveReferences_DefaultValuesNeeded", "dgvLiveCurveReferences_RowValidated", "XReference", "X_POS", "YReference", "Y_FORCE")
            ' The join shows the curve was stored under the selected screen. Interval = 1000 was
            ' never entered, so it comes from the curve grid's defaults.
            Assert.Equal("Force", Ui.Sql(sConnection, "Select c.Name From LiveCurves c Inner Join LiveCurveScreens s On s.Id = c.LiveCurveScreenId Where s.Name = 'Press' And c.Interval = 1000 And c.XMin = 0.1"))
            Assert.Equal("Y_FORCE", Ui.Sql(sConnection, "Select r.YReference From LiveCurveReferences r Inner Join LiveCurves c On c.Id = r.LiveCurveId Where c.Name = 'Force'"))
        End Using
    End Sub

    <Fact>
    Public Sub LiveCurvesCreateTheirTablesWhenMissing()
        Using oUi As New Ui
            ' The tables are dropped children first (references, curves, screens), the order in
            ' which each drop leaves no table pointing at one already gone.
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql, sSetup:="Drop Table LiveCurveReferences; Drop Table LiveCurves; Drop Table LiveCurveScreens")
            oUi.Click("Live Curves")
            ' Only the messages are checked here, so any failure while the tables are rebuilt
            ' would show up as text containing "Exception".
            Assert.DoesNotContain(oUi.oMessages, Function(s) s.Contains("Exception"))
            ' One column from each rebuilt table is checked, Feedback8Units among them, to show
            ' that the tables come back with their full column sets.
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From INFORMATION_SCHEMA.columns Where Table_Name = 'LiveCurveScreens' And Column_Name = 'Feedback8Units'"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From INFORMATION_SCHEMA.columns Where Table_Name = 'LiveCurves' And Column_Name = 'EnableTag'"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From INFORMATION_SCHEMA.columns Where Table_Name = 'LiveCurveReferences' And Column_Name = 'Title'"))
        End Using
    End Sub

    ''' <summary>Answers the login that Users / Manage asks for with the default administrator.</summary>
    Private Shared Sub LogInAsAdmin(ByVal oUi As Ui)
        ' Each entry in oDialogs is offered a dialog and returns True when it has answered it.
        ' Returning False for any other form leaves it to the other entries.
        oUi.oDialogs.Add(Function(f)
                             Dim frmLogin = TryCast(f, UHMIControls.frmLogin)
                             If frmLogin Is Nothing Then Return False
                             frmLogin.txtUserName.Text = "Admin"
                             frmLogin.txtPassword.Text = "default"
                             ' Setting DialogResult on a modal form closes it, which completes the
                             ' login without a click.
                             f.DialogResult = DialogResult.OK
                             Return True
                         End Function)
    End Sub

    ''' <summary>Answers the next Change Password dialogs with each set of (old, new, confirm) in turn, then Cancel.</summary>
    Private Shared Sub AnswerNewPassword(ByVal oUi As Ui, ByVal ParamArray sTries()() As String)
        ' Counted across dialogs: the first dialog takes sTries(0), the next takes sTries(1), and
        ' any dialog after the last set is cancelled. With two sets, the third dialog gets Cancel.
        Dim nTry As Integer = 0
        Dim bClicking As Boolean = False
        oUi.oDialogs.Add(Function(f)
                             Dim frmPassword = TryCast(f, UHMIEditor.frmNewPassword)
                             If frmPassword Is Nothing Then Return False
                             ' The entry may be offered the same dialog again while its click is
                             ' still queued; it then claims the dialog but does nothing, so no
                             ' second click is posted.
                             If bClicking Then Return True
                             bClicking = True
                             Dim oButton As Button = frmPassword.btnCancel
                             If nTry < sTries.Length Then
                                 frmPassword.txtOldPassword.Text = sTries(nTry)(0)
                                 frmPassword.txtNewPassword.Text = sTries(nTry)(1)
                                 frmPassword.txtConfirmPassword.Text = sTries(nTry)(2)
                                 oButton = frmPassword.btnOk
                                 nTry += 1
                             End If
                             ' Clicked from the dialog's own loop: its message boxes then show as they do for a user.
                             frmPassword.BeginInvoke(Sub()
                                                         oButton.PerformClick()
                                                         ' The flag is cleared only after the click has run,
                                                         ' so the next dialog opened by that click is
                                                         ' answered as a new try.
                                                         bClicking = False
                                                     End Sub)
                             Return True
                         End Function)
    End Sub

    ''' <summary>Clicks a user's Change Password button, then leaves the row as the grid does.</summary>
    Private Shared Sub ChangePassword(ByVal frm As UHMIEditor.frmUsers, ByVal nRow As Integer)
        ' The column is found by name, not by a fixed index, so reordering the grid's columns does
        ' not change which button is clicked.
        Ui.Raise(frm, "dgvUserList_CellClick", New DataGridViewCellEventArgs(frm.dgvUserList.Columns("ChangePassword").Index, nRow))
        ' The edit is committed before RowValidated is raised, so the validation handler sees the
        ' changed row, as it does when a user leaves it.
        frm.oBSUserList.EndEdit()
        Ui.Raise(frm, "dgvUserList_RowValidated", New DataGridViewCellEventArgs(0, nRow))
    End Sub

    <Fact>
    Public Sub UsersStoreRightsUsersAndChangedPasswords()
        Using oUi As New Ui
            LogInAsAdmin(oUi)
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' This server's Admin user without the Admin right gets it; another server's stays as it is.
            Dim oEncryption As New FendaToCommon.Security.Encryption()
            ' Worked case: this server gets mask 0 and the next server gets mask 1. The count then
            ' checks that opening Users / Manage leaves the other server's 1 unchanged.
            For Each nServerId As Integer In {gnServerId, gnServerId + 1}
                Ui.Sql(sConnection, "Insert Users (ServerId, UserName, PasswordHash, RightsBitMask) Values (" & nServerId & ", 'Admin', '" & oEncryption.MD5Hash("default") & "', " & (nServerId - gnServerId) & ")")
            Next
            oUi.Click("Users", "Manage")
            Assert.Equal(1, Ui.Sql(sConnection, "Select RightsBitMask From Users Where ServerId = " & gnServerId + 1))
            Dim frm = oUi.Screen(Of UHMIEditor.frmUsers)("Users")
            ' The user list is editable only because the Admin login answered above was accepted.
            Assert.False(frm.dgvUserList.ReadOnly)
            AddRow(frm, "dgvUsers", "oBSUsers", "dgvUser_DefaultValuesNeeded", "dgvUsers_RowValidated", "Name", "Operator", "Bit", 1)
            ' Joe's mask 2 has only the bit of value 2 set. The checks at the end expect it to
            ' grant Operator, added with Bit 1, but not Admin.
            AddRow(frm, "dgvUserList", "oBSUserList", "dgvUserList_DefaultValuesNeeded", "dgvUserList_RowValidated", "UserName", "Joe", "RightsBitMask", 2)
            AnswerNewPassword(oUi, {"default", "secret", "secret"})
            ChangePassword(frm, 0)

            frm = Reopen(Of UHMIEditor.frmUsers)(oUi, frm, "Users", "Users", "Manage")
            ' Only the hash is compared, so this holds whatever form MD5Hash gives, as long as the
            ' screen stores the same one.
            Assert.Equal(oEncryption.MD5Hash("secret"), CType(frm.oBSUserList(0), DataRowView)("PasswordHash"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Bit From UserRights Where Name = 'Operator' And ServerId = " & gnServerId))
            Assert.Equal(2, Ui.Sql(sConnection, "Select RightsBitMask From Users Where UserName = 'Joe' And ServerId = " & gnServerId))
            ' The screen is closed and its messages handled before logging in from outside the
            ' editor, so the check runs on what was saved.
            frm.Close()
            Application.DoEvents()
            ' Joe was never given a password, yet logging in with "default" is expected to work.
            Assert.True(UHMIControls.Login.LogIn(gnServerId, gsServerName, gsConnectionString, "Joe", "default"))
            Assert.True(UHMIControls.Login.CurrentlyLoggedInUserHasRight(gsServerName, "Operator"))
            Assert.False(UHMIControls.Login.CurrentlyLoggedInUserHasRight(gsServerName, "Admin"))
        End Using
    End Sub

    <Fact>
    Public Sub NewPasswordRefusesAWrongOldPasswordAndAMismatchedConfirmation()
        Using oUi As New Ui
            LogInAsAdmin(oUi)
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("Users", "Manage")
            Dim frm = oUi.Screen(Of UHMIEditor.frmUsers)("Users")
            Dim sHash As String = Ui.Sql(sConnection, "Select PasswordHash From Users Where UserName = 'Admin'")
            ' The first try fails on the old password and the second on the confirmation. A third
            ' dialog, if one opens, gets Cancel.
            AnswerNewPassword(oUi, {"wrong", "secret", "secret"}, {"default", "secret", "secrets"})
            ChangePassword(frm, 0)
            ' Only the last two messages are compared, so messages from earlier steps do not
            ' matter. They must come in the order of the tries.
            Assert.Equal({"The old password is not correct.", "The new password and its confirmation differ."}, oUi.oMessages.Skip(oUi.oMessages.Count - 2))
            ' Both refusals must leave the stored hash exactly as it was before.
            Assert.Equal(sHash, Ui.Sql(sConnection, "Select PasswordHash From Users Where UserName = 'Admin'"))
        End Using
    End Sub

    <Fact>
    Public Sub BulkUpdateChangesOnlyTheSelectedVariables()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql, sSetup:="Insert Variables (ServerId, Type, Parent, Name, Flags) Values (@ServerId, 0, 0, 'Pump1', 0); " &
                "Insert Variables (ServerId, Type, Parent, Name, Flags) Values (@ServerId, 0, 0, 'Pump2', 0); " &
                "Insert Variables (ServerId, Type, Parent, Name, Description, Flags) Values (@ServerId, 0, 0, 'Valve1', 'Inlet', 0)")
            oUi.Click("Bulk Updates")
            Dim frm = oUi.Screen(Of UHMIEditor.frmBulkUpdatesNew)("Bulk Updates")
            Assert.Equal("3", frm.lblRecordCount.Text)
            frm.chkName.Checked = True
            ' The lower-case "pump" still matches Pump1 and Pump2, so the count drops from 3 to 2
            ' and Valve1 is left out.
            frm.txtName.Text = "pump"
            frm.btnBuildAndSet.PerformClick()
            Assert.Equal("2", frm.lblRecordCount.Text)
            frm.cboChangeField.SelectedItem = "Description"
            ' %Name% is filled in per row with that row's own name, so Pump2 becomes "Pump2
            ' motor". Valve1, outside the selection, keeps "Inlet".
            frm.txtChangeText.Text = "%Name% motor"
            frm.btnUpdate.PerformClick()
            Assert.Equal("Pump2 motor", Ui.Sql(sConnection, "Select Description From Variables Where Name = 'Pump2'"))
            Assert.Equal("Inlet", Ui.Sql(sConnection, "Select Description From Variables Where Name = 'Valve1'"))

            frm.txtSQLQuery.Text = "Select V.*, M.OutputSize As OutputSize From Variables V Left Join Messages M On M.Id = V.MessageId Where V.Description Like '%motor'"
            ' A query written by hand replaces the built filter. Its count of 2 also shows that
            ' the update reached both pumps.
            frm.btnSetQuery.PerformClick()
            Assert.Equal("2", frm.lblRecordCount.Text)

            Dim sFile As String = Path.Combine(oSql.sDataFolder, "bulk-backup.bak")
            ' The file dialog for the backup is answered with this path, and the check only
            ' asserts that the file now exists.
            oUi.AnswerFile(sFile)
            frm.btnBackup.PerformClick()
            Assert.True(File.Exists(sFile))
        End Using
    End Sub

    <Fact>
    Public Sub SpcDataBanksAndTestConfigStoreRows()
        Using oUi As New Ui
            ' This value is set on the machine, not only for this test. The Finally block puts it
            ' back to 0 even when an assertion fails, so later tests start with SPC off.
            Ui.SetMachineRegistryValue("IncludeSPC", 1)
            Try
                Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
                oUi.Click("SPC", "Data Banks")
                Dim frm = oUi.Screen(Of UHMIEditor.frmSPCDataBanks)("SPC Data Banks")
                AddRow(frm, "oDataGridView", "oBindingSource", "_DefaultValuesNeeded", "_RowValidated", "DatabankName", "Bank A", "DatabankPath", "C:\SPC", "Enabled", True)
                ' The bank's Id is read back from the database, because the test config row must
                ' point at the real key.
                Dim nBank As Integer = Ui.Sql(sConnection, "Select Id From SPCDataBanks Where DatabankName = 'Bank A' And Enabled = 1 And ServerId = " & gnServerId)

                oUi.Click("SPC", "Test Config")
                Dim frmTest = oUi.Screen(Of UHMIEditor.frmSPCTestConfig)("SPC Test Config")
                ' The bank list offered in the combo column is expected to contain the bank just
                ' stored, as its first row.
                Dim oBanks As DataGridViewComboBoxColumn = frmTest.oDataGridView.Columns("DatabankId")
                Assert.Equal("Bank A", CType(oBanks.DataSource, DataTable).Rows(0)("DatabankName"))
                AddRow(frmTest, "oDataGridView", "oBindingSource", "_DefaultValuesNeeded", "_RowValidated", "DatabankID", nBank, "DataTableName", "Thickness", "SourceColumnName", "Value")
                frmTest = Reopen(Of UHMIEditor.frmSPCTestConfig)(oUi, frmTest, "SPC Test Config", "SPC", "Test Config")
                Assert.Equal("Thickness", CType(frmTest.oBindingSource(0), DataRowView)("DataTableName"))
                Assert.Equal(nBank, Ui.Sql(sConnection, "Select DatabankID From SPCTestConfig Where SourceColumnName = 'Value' And ServerId = " & gnServerId))
            Finally
                Ui.SetMachineRegistryValue("IncludeSPC", 0)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SpcMenuNeedsTheSwitchAndTheTables()
        Using oUi As New Ui
            ' The switch is set to 0 before the database starts, so the menu is built without SPC.
            Ui.SetMachineRegistryValue("IncludeSPC", 0)
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Assert.Null(oUi.Menu("SPC"))
            Ui.SetMachineRegistryValue("IncludeSPC", 1)
            Try
                oUi.Click("File", "Select Server")
                ' Confirming the server choice again rebuilds the menu, which picks up the changed
                ' switch.
                oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers").btnOk.PerformClick()
                Application.DoEvents()
                Assert.NotNull(oUi.Menu("SPC", "Test Config"))
                ' The switch is now on but SPCTestConfig is gone. After the next rebuild the whole
                ' SPC menu is expected to be missing, not just Test Config.
                Ui.Sql(sConnection, "Drop Table SPCTestConfig")
                oUi.Click("File", "Select Server")
                oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers").btnOk.PerformClick()
                Application.DoEvents()
                Assert.Null(oUi.Menu("SPC"))
            Finally
                Ui.SetMachineRegistryValue("IncludeSPC", 0)
            End Try
        End Using
    End Sub
End Class
