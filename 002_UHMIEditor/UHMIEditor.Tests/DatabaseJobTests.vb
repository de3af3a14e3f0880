Imports System.IO
Imports Crownwood.DotNetMagic.Menus
Imports FendaToCommon.RegistryFunctions
Imports UHMIEditor.UHMIEditorGlobal

''' <summary>
''' The File, Users and screen jobs of the editor against the SQL Server stand-in, each on a
''' database made from the editor's schema.
''' </summary>
<Collection("SQL")>
Public Class DatabaseJobTests
    ''' <summary>
    ''' Injected by xUnit as the "SQL" collection's shared fixture. Every test here builds its
    ''' databases through it and reads nPort and sDataFolder from it to predict labels and backup
    ''' paths.
    ''' </summary>
    Private ReadOnly oSql As SqlStandIn

    ''' <summary>
    ''' xUnit makes a new instance for each test but passes the same fixture every time. Tests in
    ''' one collection never run in parallel, which these tests need because they read and write
    ''' shared globals such as gnServerId and gsConnectionString.
    ''' </summary>
    Public Sub New(ByVal oSqlStandIn As SqlStandIn)
        oSql = oSqlStandIn
    End Sub

    ''' <summary>
    ''' Builds a right-button click on oNode for the form's oTreeView_NodeMouseClick handler. It
    ''' then takes the popup from the form's private m_oPopupMenu field, so that menu must exist
    ''' once the click has been handled.
    ''' </summary>
    Private Shared Function RightClick(ByVal frm As UHMIEditor.frmSelectServer, ByVal oNode As TreeNode, ByVal sCommand As String) As TreeNode
        Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oNode, MouseButtons.Right, 1, 0, 0))
        Dim oPopup As PopupMenu = Ui.Field(frm, "m_oPopupMenu")
        ' Single throws when no command, or more than one, has this text, so a menu that lacks the
        ' command or shows it twice fails the test here.
        oPopup.MenuCommands.Cast(Of MenuCommand)().Single(Function(c) c.Text = sCommand).PerformClick()
        ' DoEvents lets the window messages queued by the command run before the caller looks at
        ' the tree or the database.
        Application.DoEvents()
        Return oNode
    End Function

    ''' <summary>
    ''' With bNoServer, the start must ask for a database and then show the Servers screen. The
    ''' server added there and confirmed with OK must become the editor's current server in the
    ''' global, the labels and the registry.
    ''' </summary>
    <Fact>
    Public Sub SelectDatabaseThenAddAndSelectAServer()
        Using oUi As New Ui
            Dim bDatabaseAsked As Boolean = False
            ' The hook answers only frmSelectDatabaseForClientSettings, with OK and no change to
            ' the dialog, and records that it was asked. For any other form it returns False and
            ' touches nothing.
            oUi.oDialogs.Add(Function(f)
                                 If TypeOf f IsNot UHMIControls.frmSelectDatabaseForClientSettings Then Return False
                                 bDatabaseAsked = True
                                 f.DialogResult = DialogResult.OK
                                 Return True
                             End Function)
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql, bNoServer:=True)
            Assert.True(oUi.Until(Function() oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers") IsNot Nothing))
            Assert.True(bDatabaseAsked)
            Dim frm = oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers")
            Dim oRoot As TreeNode = frm.tvServers.Nodes(0)
            RightClick(frm, oRoot, "Add Server")
            ' Add Server on the root must leave exactly one child named "New Server ..."; Single
            ' fails on none or on several.
            Dim oServer As TreeNode = oRoot.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "New Server ...")
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oServer, MouseButtons.Left, 1, 0, 0))
            frm.tvServers.SelectedNode = oServer
            frm.btnOk.PerformClick()
            Application.DoEvents()

            Dim nId As Integer = Ui.Sql(sConnection, "Select Id From Servers Where LongName = 'New Server ...' And Type = 2")
            Assert.Equal(nId, gnServerId)
            Assert.Equal("New Server ...", oUi.oMain.lblCurrentServer.Text)
            Assert.Equal("127.0.0.1," & oSql.nPort & "\" & ExtractFromConnectionString(sConnection, "Initial Catalog"), oUi.oMain.lblCurrentDatabase.Text)
            Assert.Equal(nId, CInt(GetUserRegistryValue("UHMI\Editor", "LastServerId", -1, False)))
            Assert.NotNull(oUi.Menu("Objects", "Variables"))
        End Using
    End Sub

    ''' <summary>
    ''' On a fresh database this adds a group with a server under it, saves an edit when leaving the
    ''' server, renames the group by label edit, and deletes the group while it is not empty.
    ''' </summary>
    <Fact>
    Public Sub ServerTreeAddsGroupsRenamesAndDeletes()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            oUi.Click("File", "Select Server")
            Dim frm = oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers")
            Dim oRoot As TreeNode = frm.tvServers.Nodes(0)
            RightClick(frm, oRoot, "Add Group")
            Dim oGroup As TreeNode = oRoot.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "New Group ...")
            RightClick(frm, oGroup, "Add Server")
            ' The server was added through the group's menu, so exactly one Servers row must carry
            ' the group's id as Parent.
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From Servers Where Parent = (Select Id From Servers Where LongName = 'New Group ...')"))

            ' Leaving a server whose event count was cleared saves its other edits.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oGroup.Nodes(0), MouseButtons.Left, 1, 0, 0))
            frm.txtShortName.Text = "S9"
            frm.txtEventCount.Text = ""
            ' The click on the group moves the selection off the server, and the S9 count is
            ' checked only after that move.
            Ui.Raise(frm, "oTreeView_NodeMouseClick", New TreeNodeMouseClickEventArgs(oGroup, MouseButtons.Left, 1, 0, 0))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From Servers Where ShortName = 'S9'"))

            ' Ending a label edit with "Hall 2" must rename the group's own row, which keeps Type
            ' 1.
            Ui.Raise(frm, "oTreeView_AfterLabelEdit", New NodeLabelEditEventArgs(oGroup, "Hall 2"))
            Assert.Equal(1, Ui.Sql(sConnection, "Select Count(*) From Servers Where LongName = 'Hall 2' And Type = 1"))

            ' Deleting the group shows a message containing "has children", yet the node leaves
            ' the tree. The Servers count then falls back to 2, the count a fresh database holds
            ' (the SQL window test updates 2 rows), so both the group's row and its server's row
            ' are gone.
            RightClick(frm, oGroup, "Delete")
            Assert.Contains("has children", oUi.oMessages.Last())
            Assert.Null(oGroup.TreeView)
            Assert.Equal(2, Ui.Sql(sConnection, "Select Count(*) From Servers"))
        End Using
    End Sub

    ''' <summary>
    ''' Backs up a database holding a marked Trends row, then restores the file under a new name,
    ''' first running into the check for an existing name.
    ''' </summary>
    <Fact>
    Public Sub BackupThenRestoreIntoANewDatabase()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Dim sSource As String = ExtractFromConnectionString(sConnection, "Initial Catalog")
            ' The 'Kept' trend is the marker that proves the restored copy holds this database's
            ' data.
            Ui.Sql(sConnection, "Insert Trends (ServerId, Name) Values (" & gnServerId & ", 'Kept')")
            Dim sFile As String = Path.Combine(oSql.sDataFolder, "editor-backup.bak")
            oUi.AnswerFile(sFile)
            oUi.Click("Backup")
            Assert.True(File.Exists(sFile))
            Assert.Contains("BACKUP DATABASE successfully processed", oUi.oMessages.Last())

            oUi.Click("File", "Restore")
            Dim frm = oUi.Screen(Of UHMIEditor.frmFileToRestore)("Restore From Backup")
            oUi.AnswerFile(sFile)
            Ui.Raise(frm, "btnOpenFile_Click")
            ' The backup radio's caption names the catalog stored in the file; a backup of Db1
            ' gives "From Backup File (Db1)".
            Assert.Equal("From Backup File (" & sSource & ")", frm.rdoBackup.Text)
            frm.rdoNew.Checked = True
            ' Restoring into a new database that has the source's own name must be refused with
            ' this exact message.
            frm.txtNew.Text = sSource
            Ui.Raise(frm, "OK_Button_Click")
            Assert.Equal("That database already exists.", oUi.oMessages.Last())

            ' With "Copy" appended the restore succeeds. The global connection string, the
            ' database label and LastConnectionString in the registry must all then point at the
            ' copy.
            frm.txtNew.Text = sSource & "Copy"
            Ui.Raise(frm, "OK_Button_Click")
            Assert.Contains("RESTORE DATABASE successfully processed", oUi.oMessages.Last())
            Assert.Equal(sSource & "Copy", ExtractFromConnectionString(gsConnectionString, "Initial Catalog"))
            Assert.Equal("Kept", Ui.Sql(gsConnectionString, "Select Name From Trends"))
            Assert.Equal("127.0.0.1," & oSql.nPort & "\" & sSource & "Copy", oUi.oMain.lblCurrentDatabase.Text)
            Assert.Equal(gsConnectionString, GetUserRegistryValue("UHMI\Editor", "LastConnectionString", "", False))
        End Using
    End Sub

    ''' <summary>
    ''' Covers a start with an empty connection: the hook fills the SQL server dialog, Restore needs
    ''' a chosen SQL server before it is enabled, and restoring a prepared backup makes the editor
    ''' use it.
    ''' </summary>
    <Fact>
    Public Sub FirstStartPicksTheSqlServerAndRestoresABackup()
        ' The source database and its backup are made before the editor starts.
        Dim sSource As String = oSql.CreateDatabase("FirstSource")
        Ui.Sql(sSource, "exec spInsertServer 'Line 1','L1', (Select Id From Servers Where Parent = 0), 2")
        Dim sFile As String = Path.Combine(oSql.sDataFolder, "first-start.bak")
        ' WITH INIT overwrites any backup sets already in the file, so a repeated run never
        ' appends to an old backup.
        Ui.Sql(sSource, "BACKUP DATABASE FirstSource TO DISK = '" & sFile & "' WITH INIT")
        Using oUi As New Ui
            oUi.SetStart("", -1, 1)
            ' The hook fills in the address, the fixture's port and a password, presses Test
            ' before OK, and claims only frmSelectSQLServer.
            oUi.oDialogs.Add(Function(f)
                                 Dim frmSql = TryCast(f, UHMIEditor.frmSelectSQLServer)
                                 If frmSql Is Nothing Then Return False
                                 frmSql.cboServerList.Text = "127.0.0.1"
                                 frmSql.txtPortNumber.Text = CStr(oSql.nPort)
                                 frmSql.txtPassword.Text = "test"
                                 frmSql.btnTest.PerformClick()
                                 frmSql.btnOK.PerformClick()
                                 Return True
                             End Function)
            oUi.Start()
            Assert.True(oUi.Until(Function() oUi.Screen(Of UHMIEditor.frmFileToRestore)("Restore From Backup") IsNot Nothing))
            Dim frm = oUi.Screen(Of UHMIEditor.frmFileToRestore)("Restore From Backup")
            ' Restore stays disabled until btnSelectSQLServer_Click has run.
            Assert.False(frm.btnRestore.Enabled)
            Ui.Raise(frm, "btnSelectSQLServer_Click")
            Assert.True(frm.btnRestore.Enabled)
            oUi.AnswerFile(sFile)
            Ui.Raise(frm, "btnOpenFile_Click")
            frm.txtNew.Text = "FirstRestored"
            Ui.Raise(frm, "OK_Button_Click")
            Assert.Equal("FirstRestored", ExtractFromConnectionString(gsConnectionString, "Initial Catalog"))
            Assert.Equal("Line 1", gsServerName)
            Assert.Equal(0, CInt(GetUserRegistryValue("UHMI\Editor", "FirstStart", 1, False)))
        End Using
    End Sub

    ''' <summary>
    ''' Clicks every leaf command of the main menu that is not in oSkip, recursing into submenus,
    ''' then calls six handlers by name. It collects the failures so that one run reports every
    ''' broken screen.
    ''' </summary>
    <Fact>
    Public Sub EveryScreenOpensInTheDockingHost()
        Using oUi As New Ui
            oUi.StartOnNewDatabase(oSql)
            ' "-" matches separator entries.
            Dim oSkip As New List(Of String) From {"Select Database", "Exit", "Backup", "About", "Login", "-"}
            Dim oFailures As New List(Of String)
            Dim nOpened As Integer = 0
            ' Each open must add exactly one tab, so after the n-th open there must be n tabs. If
            ' the third screen shows no tab, the count stays 2 against nOpened 3 and "<name>: no
            ' tab" is recorded; every later check then lags by one as well. Exceptions are
            ' recorded instead of stopping the walk.
            Dim oOpen As Action(Of String, Action) = Sub(sName, dOpen)
                                                         Try
                                                             dOpen()
                                                             nOpened += 1
                                                             If oUi.Tabs().Count <> nOpened Then oFailures.Add(sName & ": no tab")
                                                         Catch ex As Exception
                                                             oFailures.Add(sName & ": " & ex.ToString())
                                                         End Try
                                                     End Sub
            ' The variable is declared first and assigned afterwards so that the lambda can call
            ' itself for submenus.
            Dim oWalk As Action(Of MenuCommandCollection) = Nothing
            oWalk = Sub(oCommands)
                        ' The commands are copied to a list first, so a click that changes the
                        ' menu collection does not disturb the loop.
                        For Each oCommand As MenuCommand In oCommands.Cast(Of MenuCommand)().ToList()
                            If oCommand.MenuCommands.Count > 0 Then
                                oWalk(oCommand.MenuCommands)
                            ElseIf Not oSkip.Contains(oCommand.Text) Then
                                oOpen(oCommand.Text, Sub() oCommand.PerformClick())
                            End If
                        Next
                    End Sub
            oWalk(oUi.MenuControl().MenuCommands)
            ' These six handlers are called with CallByName, passing Nothing as sender and
            ' EventArgs.Empty, and they go through oOpen like the menu commands.
            For Each sHandler As String In {"OnSQL", "OnControllers", "OnImportSLC", "OnImportAutoMAX", "OnSPCDataBanks", "OnSPCTestConfig"}
                oOpen(sHandler, Sub() CallByName(oUi.oMain, sHandler, CallType.Method, Nothing, EventArgs.Empty))
            Next
            oFailures.AddRange(oUi.oMessages.Where(Function(s) s.Contains("Exception")))
            Assert.True(oFailures.Count = 0, String.Join(vbLf, oFailures))
            ' The floor of 30 keeps the test from passing when the walk finds only a few commands.
            Assert.True(nOpened >= 30, nOpened & " screens")
        End Using
    End Sub

    ''' <summary>
    ''' A screen opened again after the current server changes must be a new instance that filters
    ''' on the new server. An open Servers screen must follow a database switch without gaining a
    ''' second tab.
    ''' </summary>
    <Fact>
    Public Sub AScreenOpenedAgainShowsTheCurrentDatabaseAndServer()
        Using oUi As New Ui
            Dim sFirst As String = oUi.StartOnNewDatabase(oSql)
            Dim nServerA As Integer = gnServerId
            oUi.Click("Objects", "Variables")
            Dim frmFirst = oUi.Screen(Of UHMIEditor.frmVariablesNew)("Variables")
            ' The new server id is the result of spInsertServer. Setting gnServerId directly
            ' switches the server without the Servers screen.
            Dim nServerB As Integer = Ui.Sql(sFirst, "exec spInsertServer 'Line 2','L2', (Select Id From Servers Where Parent = 0), 2")
            gnServerId = nServerB
            oUi.Click("Objects", "Variables")
            Dim frmSecond = oUi.Screen(Of UHMIEditor.frmVariablesNew)("Variables")
            Assert.NotSame(frmFirst, frmSecond)
            Assert.True(frmFirst.IsDisposed)
            ' The second instance's adapter query must end with the new server's filter, for id 7
            ' "ServerId=7 Order By Type Desc, SortOrder, Name".
            Assert.EndsWith("ServerId=" & nServerB & " Order By Type Desc, SortOrder, Name", Ui.Field(frmSecond, "oSqlDataAdapter").SelectCommand.CommandText)
            Assert.NotEqual(nServerA, nServerB)

            ' The Servers screen is opened before the database switch so that its refresh can be
            ' checked.
            oUi.Click("File", "Select Server")
            Dim sSecond As String = oSql.CreateNewDatabase()
            Ui.Sql(sSecond, "exec spInsertServer 'Other Line','OL', (Select Id From Servers Where Parent = 0), 2")
            ' This hook hands sSecond to the database dialog as the chosen connection and confirms
            ' it.
            oUi.oDialogs.Add(Function(f)
                                 If TypeOf f IsNot UHMIControls.frmSelectDatabaseForClientSettings Then Return False
                                 CType(f, UHMIControls.frmSelectDatabaseForClientSettings).ConnectionString = sSecond
                                 f.DialogResult = DialogResult.OK
                                 Return True
                             End Function)
            oUi.Click("File", "Select Database")
            Assert.True(oUi.Until(Function() gsConnectionString = sSecond))
            ' The root of the Servers tree that was already open must now list only the second
            ' database's server.
            Dim oNames As List(Of String) = oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers").tvServers.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToList()
            Assert.Equal({"Other Line"}, oNames)
            Assert.Equal(1, oUi.Tabs().Cast(Of TabPage)().Count(Function(p) p.Text = "Servers"))
        End Using
    End Sub

    ''' <summary>
    ''' Checks that the SLC import lists only SLC messages, lists the sigma files of a chosen
    ''' folder, and shows its error messages in its log.
    ''' </summary>
    <Fact>
    Public Sub ImportSLCListsTheSigmasOfTheChosenFolderAndShowsTheProvidersError()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            ' Two messages of different record types are inserted, and only the SLC one, 'Rack
            ' Data', may be listed.
            Ui.Sql(sConnection, "Insert Messages (ServerId, RecordType, Name) Values (" & gnServerId & ", " & CInt(FendaToCommon.MessageTypeEnum.SLCMessageId) & ", 'Rack Data')")
            Ui.Sql(sConnection, "Insert Messages (ServerId, RecordType, Name) Values (" & gnServerId & ", " & CInt(FendaToCommon.MessageTypeEnum.eEthernetIP) & ", 'Logix Data')")
            Dim sFolder As String = Path.Combine(oSql.sDataFolder, "sigma")
            Directory.CreateDirectory(sFolder)
            ' Empty files are enough. Of the four, only the two M- names are expected, without the
            ' .DBF extension and with M-12 before M-3.
            For Each sFile As String In {"M-12.DBF", "M-3.DBF", "QUANTUM.DBF", "RACK.DBF"}
                File.WriteAllText(Path.Combine(sFolder, sFile), "")
            Next
            CallByName(oUi.oMain, "OnImportSLC", CallType.Method, Nothing, EventArgs.Empty)
            Dim frm = oUi.Screen(Of UHMIEditor.frmImportSLC)("Import from SLC Source Files")
            Assert.Equal({"Rack Data"}, frm.lvMessages.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))

            ' The folder browser is matched by its caption and confirmed with its OK button.
            oUi.oDialogs.Add(Function(f)
                                 If f.Text <> "Browse For Folder" Then Return False
                                 f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                 Return True
                             End Function)
            frm.txtFolder.Text = sFolder
            frm.btnOpenFolder.PerformClick()
            Assert.Equal({"M-12", "M-3"}, frm.cboSigma.Items.Cast(Of String)())
            frm.cboSigma.SelectedIndex = 0
            frm.lvMessages.Items(0).Checked = True
            frm.btnGo.PerformClick()
            ' The system info, the PC-Link cards and the SLC files each reach the provider, which Mono lacks.
            Assert.Equal(3, oUi.oMessages.Count)
            ' Each of the three messages must also appear in the form's log.
            Assert.All(oUi.oMessages, Sub(s) Assert.Contains(s, frm.txtLog.Text))
        End Using
    End Sub

    ''' <summary>
    ''' After SimpleSetpoints and CustomEvents are dropped and the server is confirmed again,
    ''' Setpoints and Custom Events must vanish from the menus while Recipe / Data remains.
    ''' </summary>
    <Fact>
    Public Sub MenusShowWhatTheDatabaseHolds()
        Using oUi As New Ui
            Dim sConnection As String = oUi.StartOnNewDatabase(oSql)
            Assert.NotNull(oUi.Menu("Setpoints"))
            Assert.NotNull(oUi.Menu("Recipe", "Data"))
            Assert.NotNull(oUi.Menu("Objects", "Custom Events"))
            Ui.Sql(sConnection, "Drop Table SimpleSetpoints")
            Ui.Sql(sConnection, "Drop Table CustomEvents")
            oUi.Click("File", "Select Server")
            Dim frm = oUi.Screen(Of UHMIEditor.frmSelectServer)("Servers")
            frm.btnOk.PerformClick()
            Application.DoEvents()
            Assert.Null(oUi.Menu("Setpoints"))
            Assert.Null(oUi.Menu("Objects", "Custom Events"))
            Assert.NotNull(oUi.Menu("Recipe", "Data"))
        End Using
    End Sub

    ''' <summary>
    ''' Until a login, the user list is read-only, and a fresh database reports inserting Admin with
    ''' password 'default'.
    ''' </summary>
    <Fact>
    Public Sub UsersLoginUnlocksTheUserList()
        Using oUi As New Ui
            oUi.StartOnNewDatabase(oSql)
            oUi.Click("Users", "Manage")
            Dim frm = oUi.Screen(Of UHMIEditor.frmUsers)("Users")
            Assert.True(frm.dgvUserList.ReadOnly)
            Assert.Contains("User: 'Admin' Password: 'default' inserted.", oUi.oMessages)
            Dim sPassword As String = "wrong"
            ' The first prompt gets "wrong" and every later prompt gets "default", because the
            ' hook changes sPassword after using it. The test then expects the failure message and
            ' an editable list.
            oUi.oDialogs.Add(Function(f)
                                 Dim frmLogin = TryCast(f, UHMIControls.frmLogin)
                                 If frmLogin Is Nothing Then Return False
                                 frmLogin.txtUserName.Text = "admin"
                                 frmLogin.txtPassword.Text = sPassword
                                 sPassword = "default"
                                 f.DialogResult = DialogResult.OK
                                 Return True
                             End Function)
            oUi.Click("Users", "Login")
            Assert.Equal("Unknown user name or wrong password.", oUi.oMessages.Last())
            Assert.False(frm.dgvUserList.ReadOnly)
        End Using
    End Sub

    ''' <summary>
    ''' Runs a query, an update and an invalid statement in the SQL window, checking the result
    ''' label and the grid after each.
    ''' </summary>
    <Fact>
    Public Sub SqlWindowRunsStatementsOnTheCurrentDatabase()
        Using oUi As New Ui
            oUi.StartOnNewDatabase(oSql)
            oUi.oMain.OnSQL(Nothing, Nothing)
            Dim frm = oUi.Screen(Of UHMIEditor.frmSQL)("SQL")
            frm.txtSQL.Text = "Select Name From DataTypes Order By Id"
            frm.btnRun.PerformClick()
            ' A fresh database holds six DataTypes rows, and the first by Id is named Int16.
            Assert.Equal("6 row(s)", frm.lblResult.Text)
            Assert.Equal("Int16", CType(frm.dgvResult.DataSource, DataTable).Rows(0)(0))
            frm.txtSQL.Text = "Update Servers Set ShortName = 'X'"
            frm.btnRun.PerformClick()
            ' The two affected rows are the two Servers rows of a fresh database.
            Assert.Equal("2 row(s) affected", frm.lblResult.Text)
            frm.txtSQL.Text = "Select Nothing From Nowhere"
            frm.btnRun.PerformClick()
            ' A failing statement leaves no grid data and puts some text in the label.
            Assert.Null(frm.dgvResult.DataSource)
            Assert.NotEqual("", frm.lblResult.Text)
        End Using
    End Sub
End Class
