' Runs the editor's main window. On load it restores its position, size and state and the last
' database connection and server from the per-user registry, builds the top menu bar, installs
' process-wide exception handlers, and prompts the user to restore or select a database when no
' usable connection is stored. Most menu handlers first call OkToSwitch, which requires both a
' connection string and a server name, then pass a new form to SwitchTo, which shows it as a
' document in the docking manager and updates the caption. The connection state lives in shared
' globals (gsConnectionString, gnServerId, gsServerName) that the selection handlers change and
' the closing handler writes back to the registry. Choosing a database leads straight into
' choosing a server, and the server form is given CreateMenus through dServerSelect so the menu
' bar can be rebuilt.
Option Strict Off

Imports FendaToCommon.RegistryFunctions
Imports UHMIControls.Global
Imports System.Threading
Imports FendaToCommon.CommonGlobal
Imports FendaToCommon.mUHMISetting

Public Class NonMdiMain

    ''' <summary>
    ''' Sets up the designer components and the paint style before the form is loaded; the docking
    ''' manager and menu bar are created later, in the Load handler.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Double buffering together with AllPaintingInWmPaint lets background erase and paint
        ' happen in one pass into an off-screen buffer, which reduces flicker when documents are
        ' swapped in the form.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Writes the construction time to the console as an OLE Automation value, a Double whose
        ' integer part counts days and whose fraction is the time of day.
        Console.WriteLine(Date.Now.ToOADate)
        TestRoutine()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Sub TestRoutine()
    End Sub

    ''' <summary>
    ''' Created in the Load handler and used by SwitchTo, so SwitchTo cannot run before the form has
    ''' loaded.
    ''' </summary>
    Private oDockingManager As DockingManager
    ''' <summary>
    ''' One menu control lives for the whole life of the form; CreateMenus refills its commands
    ''' rather than replacing the control.
    ''' </summary>
    Private oMenuControlTop As New Crownwood.DotNetMagic.Menus.MenuControl
    ''' <summary>
    ''' Set once the menu control has been styled, docked and added to Controls, so later
    ''' CreateMenus calls only clear and refill the commands.
    ''' </summary>
    Private bMenuInit As Boolean = False
    ''' <summary>
    ''' Keeps the form hidden while its geometry, connection state and menus are set up, and shows
    ''' it only once the menu bar exists.
    ''' </summary>
    Private Sub NonMdiMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Hide()
        sCopyrightCustom = "© 2023 FendaTo"
        sRightsCustom = "All rights reserved."
        ' The docking manager hosts every editor form inside this window as a document.
        oDockingManager = New DockingManager(Me, "", Nothing)

        ' Each geometry value falls back to the form's current value when nothing is stored; the
        ' Closing handler writes them back under the same key.
        Me.Left = GetUserRegistryValue("UHMI\Editor\NonMdiMain", "Left", Me.Left, False)
        Me.Top = GetUserRegistryValue("UHMI\Editor\NonMdiMain", "Top", Me.Top, False)
        Me.Width = GetUserRegistryValue("UHMI\Editor\NonMdiMain", "Width", Me.Width, False)
        Me.Height = GetUserRegistryValue("UHMI\Editor\NonMdiMain", "Height", Me.Height, False)

        ' A window closed while minimized would otherwise come back minimized, so it opens
        ' maximized instead: a stored 1 (Minimized) becomes 2 (Maximized), while 0 (Normal) or 2
        ' are used unchanged.
        Dim oDefaultState As Windows.Forms.FormWindowState = CType(GetUserRegistryValue("UHMI\Editor\NonMdiMain", "WindowState", Me.WindowState, False), FormWindowState)
        If oDefaultState = FormWindowState.Minimized Then
            oDefaultState = FormWindowState.Maximized
        End If
        Me.WindowState = oDefaultState
        FixLeftTop(Me)

        gsConnectionString = GetUserRegistryValue("UHMI\Editor", "LastConnectionString", "", False)
        Dim bClearRegistryOnLoad As Boolean = False
        If bClearRegistryOnLoad = True Then
            gsConnectionString = ""
        End If
        ' The flag ends up True when any link in the chain is missing: no stored connection
        ' string, no stored server id (default -1), or an id whose name lookup returns an empty
        ' string. In that last case the id is reset to -1, so the Closing handler also stores -1
        ' and the stale id is not restored next time.
        Dim bNothingInRegistry As Boolean = False
        If gsConnectionString = "" Then
            bNothingInRegistry = True
        Else
            gnServerId = GetUserRegistryValue("UHMI\Editor", "LastServerId", -1, False)
            If gnServerId = -1 Then
                bNothingInRegistry = True
            Else
                gsServerName = GetServerName(gnServerId)
                If gsServerName = "" Then
                    bNothingInRegistry = True
                    gnServerId = -1
                End If
            End If
        End If

        ' Builds the menu bar before the form is shown, so the window appears with its menus
        ' already in place.
        CreateMenus()

        ' Publishes this form through a global before the status bar is updated and the form is
        ' shown.
        goNonMdiMain = Me
        UpdateStatusBar()
        ' Starts the clock timer whose Tick handler refreshes lblTime.
        tmrTime.Enabled = True
        Me.Text = My.Application.Info.Title
        Me.Show()
        'Now handle exceptions.
        'Hooks up the routine to run for any unhandled exceptions.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf OnThreadException

        ' FirstStart defaults to 1 and is cleared to 0 by a successful OnDatabaseSelect. On a
        ' fresh machine the user is sent to restore a backup; once a database has been selected at
        ' least once, missing connection data leads to the selection dialog instead.
        If bNothingInRegistry Then
            Dim bFirstStart As Boolean = (GetUserRegistryValue("UHMI\Editor", "FirstStart", 1, False) = 1)
            If bFirstStart Then
                MsgBox("It looks like the editor has never been connected to a Prophecy database.  If this is true, restore a database.  If you believe this is an error, use File/Select Database to connect the editor to an existing database.")
                ' OnRestore is called without OkToSwitch, because restoring is how a database is
                ' obtained when none is configured.
                OnRestore(Nothing, Nothing)
            Else
                MsgBox("Can't find connection information for the Prophecy database.  Please select the database and server information.")
                OnDatabaseSelect(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Receives exceptions raised on the UI thread through Application.ThreadException. It logs the
    ''' full exception text, including the stack trace, and then shows the same text with the log
    ''' path, which comes from the system registry with a default under the local application data
    ''' folder.
    ''' </summary>
    Private Sub OnThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        LogToFileWithoutCheck("OnThreadException-" + e.Exception.ToString)
        Dim sLogFile As String = GetSystemRegistryValue("UHMI", "LogFileName", Environment.ExpandEnvironmentVariables("%LocalAppData%\ProphecyUHMI\ProphecyUHMIErrors.log"), False)
        MsgBox("An unhandled error occurred." + vbCrLf + vbCrLf + "The text of the error is:" + vbCrLf + e.Exception.ToString + vbCrLf + vbCrLf + "The text was written to: " + sLogFile)
    End Sub

    'Handles routine to run for any unhandled exceptions.
    Private Sub OnUnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        LogToFileWithoutCheck("OnUnhandledException-" + e.ExceptionObject.ToString)
        Dim sLogFile As String = GetSystemRegistryValue("UHMI", "LogFileName", Environment.ExpandEnvironmentVariables("%LocalAppData%\ProphecyUHMI\ProphecyUHMIErrors.log"), False)
        MsgBox("An unhandled error occurred." + vbCrLf + vbCrLf + "The text of the error is:" + vbCrLf + e.ExceptionObject.ToString + vbCrLf + vbCrLf + "The text was written to: " + sLogFile)
    End Sub

    ''' <summary>
    ''' Saves the window state as an integer plus the current bounds, then the connection string and
    ''' server id that Load reads back. When the form closes maximized, the saved bounds are the
    ''' maximized ones; Load applies them and then maximizes again.
    ''' </summary>
    Private Sub NonMdiMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SetUserRegistryValue("UHMI\Editor\NonMdiMain", "WindowState", CInt(Me.WindowState))
        SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Left", Me.Left)
        SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Top", Me.Top)
        SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Width", Me.Width)
        SetUserRegistryValue("UHMI\Editor\NonMdiMain", "Height", Me.Height)

        SetUserRegistryValue("UHMI\Editor", "LastConnectionString", gsConnectionString)
        SetUserRegistryValue("UHMI\Editor", "LastServerId", gnServerId)
    End Sub

    ''' <summary>
    ''' Close raises the Closing handler, so settings are saved before End stops the process at
    ''' once.
    ''' </summary>
    Protected Sub OnExit(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
        End
    End Sub

    ''' <summary>
    ''' Opens the database dialog filled with the current connection string. Only an OK result
    ''' replaces the string, clears FirstStart, refreshes the status bar and moves on to server
    ''' selection; Cancel leaves everything unchanged.
    ''' </summary>
    Protected Sub OnDatabaseSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frm As New UHMIControls.frmSelectDatabaseForClientSettings

        frm.ConnectionString = gsConnectionString
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            gsConnectionString = frm.ConnectionString
            SetUserRegistryValue("UHMI\Editor", "FirstStart", 0)
            UpdateStatusBar()
            OnServerSelect(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Hands CreateMenus to the server form as a callback, then shows that form without OkToSwitch,
    ''' because no server has to be chosen yet.
    ''' </summary>
    Protected Sub OnServerSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        dServerSelect = AddressOf Me.CreateMenus
        SwitchTo(New frmSelectServer, "Servers")
    End Sub

    ''' <summary>
    ''' Checks the connection string before the server name and stops at the first one that is
    ''' missing, telling the user which File menu command to use. It returns True only when both are
    ''' non-empty.
    ''' </summary>
    Private Function OkToSwitch() As Boolean
        If gsConnectionString = "" Then
            MsgBox("SQL Server connection string not configured.  Please use 'Select Database' in the File menu to configure it.")
            Return False
        End If
        If gsServerName = "" Then
            MsgBox("UHMI Server not selected.  Please use 'Select Server' in the File menu to select it.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows the control as a document tab and sets the window caption to the application title, a
    ''' dash and the caption, for example a title plus " - Variables".
    ''' </summary>
    Private Sub SwitchTo(ByVal frmForm As Windows.Forms.Control, ByVal sCaption As String)
        oDockingManager.SwitchTo(frmForm, sCaption, DockingManager.State.Document)
        Me.Text = My.Application.Info.Title + " - " + sCaption
    End Sub

    ''' <summary>
    ''' Rebuilds the whole menu bar. The top-level order is File, Objects, Drive Overviews, Custom
    ''' Overviews, Min/Max, Feedback Value Overviews, Permissives, optional Recipe and Setpoints,
    ''' Live Curves, Users, Bulk Updates, optional SPC and Import / Export, Backup and Help. The
    ''' optional parts are decided again on each call.
    ''' </summary>
    Private Sub CreateMenus()
        Dim bIsPodDebug As Boolean = False
        ' On a rebuild the old commands are removed first, so nothing is duplicated; the IDE
        ' visual style is set only on the first call.
        If bMenuInit Then
            oMenuControlTop.MenuCommands.Clear()
        Else
            oMenuControlTop.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        End If
        Dim oMenu As Crownwood.DotNetMagic.Menus.MenuCommand, oMenuItem As Crownwood.DotNetMagic.Menus.MenuCommand

        oMenu = New Crownwood.DotNetMagic.Menus.MenuCommand("File")

        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Select Database", New System.EventHandler(AddressOf Me.OnDatabaseSelect))
        oMenu.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Select Server", New System.EventHandler(AddressOf Me.OnServerSelect))
        oMenu.MenuCommands.Add(oMenuItem)
        ' A command whose text is "-" is shown as a separator line.
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("-")
        oMenu.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Restore", New EventHandler(AddressOf Me.OnRestore))
        oMenu.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("-")
        oMenu.MenuCommands.Add(oMenuItem)

        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Exit", New EventHandler(AddressOf Me.OnExit))
        oMenu.MenuCommands.Add(oMenuItem)

        Dim oMenuObjects As Crownwood.DotNetMagic.Menus.MenuCommand
        oMenuObjects = New Crownwood.DotNetMagic.Menus.MenuCommand("Objects")

        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Variables", New System.EventHandler(AddressOf Me.OnVariables))
        oMenuObjects.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Event Categories", New System.EventHandler(AddressOf Me.OnEventCategories))
        oMenuObjects.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Event Classes", New System.EventHandler(AddressOf Me.OnEventClasses))
        oMenuObjects.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Trends", New System.EventHandler(AddressOf Me.OnTrends))
        oMenuObjects.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Messages", New System.EventHandler(AddressOf Me.OnMessages))
        oMenuObjects.MenuCommands.Add(oMenuItem)
        ' The three custom-event items appear together, and only when CustomEventsAvailable
        ' returns True at the time of the build.
        If CustomEventsAvailable() Then
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Custom Events", New System.EventHandler(AddressOf Me.OnCustomEvents))
            oMenuObjects.MenuCommands.Add(oMenuItem)
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Connection Strings", New System.EventHandler(AddressOf Me.OnConnectionStrings))
            oMenuObjects.MenuCommands.Add(oMenuItem)
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Custom Event Actions", New System.EventHandler(AddressOf Me.OnCustomEventActions))
            oMenuObjects.MenuCommands.Add(oMenuItem)
        End If
        If AbbreviationsAvailable() Then
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Data Type Tag Abbreviations", New System.EventHandler(AddressOf Me.OnDataTypeTagAbbreviations))
            oMenuObjects.MenuCommands.Add(oMenuItem)
        End If
        ' Event Trend Config is shown, after a separator, when the system registry value
        ' IncludeEventTrend is 1; the default 0 hides it.
        If bIsPodDebug Or (GetSystemRegistryValue("UHMI", "IncludeEventTrend", 0, False) = 1) Then
            oMenuObjects.MenuCommands.Add(New Crownwood.DotNetMagic.Menus.MenuCommand("-"))
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Event Trend Config", New System.EventHandler(AddressOf Me.OnEventTrendConfig))
            oMenuObjects.MenuCommands.Add(oMenuItem)
        End If

        Dim oOverviews As New Crownwood.DotNetMagic.Menus.MenuCommand("Drive Overviews")
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Layout", New System.EventHandler(AddressOf OnOverviews))
        oOverviews.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Tags", New System.EventHandler(AddressOf OnOverviewTags))
        oOverviews.MenuCommands.Add(oMenuItem)
        oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("User Defined Drive Diagnostics", New System.EventHandler(AddressOf OnOverviewUserDefinedDriveDiagnostics))
        oOverviews.MenuCommands.Add(oMenuItem)

        Dim oMenuMinMaxOverviews As New Crownwood.DotNetMagic.Menus.MenuCommand("Min/Max Overviews", New System.EventHandler(AddressOf Me.OnMinMaxOverviews))
        Dim oMenuFeedbackValuesOverviews As New Crownwood.DotNetMagic.Menus.MenuCommand("Feedback Value Overviews", New System.EventHandler(AddressOf Me.OnFeedbackValuesOverviews))
        Dim oMenuPermissives As New Crownwood.DotNetMagic.Menus.MenuCommand("Permissives", New System.EventHandler(AddressOf Me.OnPermissives))
        Dim oMenuUsers As New Crownwood.DotNetMagic.Menus.MenuCommand("Users")
        Dim oMenuManage As New Crownwood.DotNetMagic.Menus.MenuCommand("Manage", New System.EventHandler(AddressOf Me.OnUsers))
        ' The Login command is stored in a global so other code can reach it; each rebuild
        ' replaces it with a new instance.
        goLogin = New Crownwood.DotNetMagic.Menus.MenuCommand("Login", New System.EventHandler(AddressOf OnLogin))

        oMenuUsers.MenuCommands.Add(oMenuManage)
        oMenuUsers.MenuCommands.Add(goLogin)

        Dim oMenuBulkUpdates As New Crownwood.DotNetMagic.Menus.MenuCommand("Bulk Updates", New System.EventHandler(AddressOf OnBulkUpdates))

        Dim oMenuCustomOverviews As New Crownwood.DotNetMagic.Menus.MenuCommand("Custom Overviews", New System.EventHandler(AddressOf Me.OnCustomOverviews))

        oMenuControlTop.MenuCommands.Add(oMenu)
        oMenuControlTop.MenuCommands.Add(oMenuObjects)
        oMenuControlTop.MenuCommands.Add(oOverviews)
        oMenuControlTop.MenuCommands.Add(oMenuCustomOverviews)
        oMenuControlTop.MenuCommands.Add(oMenuMinMaxOverviews)
        oMenuControlTop.MenuCommands.Add(oMenuFeedbackValuesOverviews)
        oMenuControlTop.MenuCommands.Add(oMenuPermissives)
        Dim oMenuRecipe As Crownwood.DotNetMagic.Menus.MenuCommand
        If RecipeAvailable() Then
            oMenuRecipe = New Crownwood.DotNetMagic.Menus.MenuCommand("Recipe")
            Dim oMenuRecipeConfiguration As New Crownwood.DotNetMagic.Menus.MenuCommand("Configuration", New System.EventHandler(AddressOf Me.OnRecipeConfiguration))
            Dim oMenuRecipeData As New Crownwood.DotNetMagic.Menus.MenuCommand("Data", New System.EventHandler(AddressOf Me.OnRecipeData))
            oMenuRecipe.MenuCommands.Add(oMenuRecipeConfiguration)
            oMenuRecipe.MenuCommands.Add(oMenuRecipeData)
            oMenuControlTop.MenuCommands.Add(oMenuRecipe)
        End If
        If SetpointsAvailable() Then
            Dim oMenuSetpoints As New Crownwood.DotNetMagic.Menus.MenuCommand("Setpoints", New System.EventHandler(AddressOf Me.OnSetpoints))
            oMenuControlTop.MenuCommands.Add(oMenuSetpoints)
        End If
        Dim oMenuLiveCurves As New Crownwood.DotNetMagic.Menus.MenuCommand("Live Curves", New System.EventHandler(AddressOf Me.OnLiveCurves))
        oMenuControlTop.MenuCommands.Add(oMenuLiveCurves)
        oMenuControlTop.MenuCommands.Add(oMenuUsers)
        oMenuControlTop.MenuCommands.Add(oMenuBulkUpdates)
        ' SPC needs both IncludeSPC = 1 in the system registry (default 0) and SPCAvailable. VB's
        ' And does not short-circuit, so SPCAvailable is called even when the registry value is 0.
        If (GetSystemRegistryValue("UHMI", "IncludeSPC", 0, False) = 1) And SPCAvailable() Then
            Dim oMenuSPC As New Crownwood.DotNetMagic.Menus.MenuCommand("SPC")

            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Data Banks", New System.EventHandler(AddressOf Me.OnSPCDataBanks))
            oMenuSPC.MenuCommands.Add(oMenuItem)
            oMenuItem = New Crownwood.DotNetMagic.Menus.MenuCommand("Test Config", New System.EventHandler(AddressOf Me.OnSPCTestConfig))
            oMenuSPC.MenuCommands.Add(oMenuItem)
            oMenuControlTop.MenuCommands.Add(oMenuSPC)
        End If

        ' Import / Export is shown by default (a missing value reads as 1); any other stored value
        ' hides the whole menu.
        If GetSystemRegistryValue("UHMI", "IncludeNewImport", 1, False) = 1 Then
            Dim oMenuImportExport As New Crownwood.DotNetMagic.Menus.MenuCommand("Import / Export")

            Dim oMenuItemTraditional As New Crownwood.DotNetMagic.Menus.MenuCommand("RA Logix EthernetIP Import", New System.EventHandler(AddressOf Me.OnImportTraditionalLogix))
            oMenuImportExport.MenuCommands.Add(oMenuItemTraditional)
            Dim oMenuItemCsvImport As New Crownwood.DotNetMagic.Menus.MenuCommand("Generic CSV Tag Import", New System.EventHandler(AddressOf OnImportGenericCSV))
            oMenuImportExport.MenuCommands.Add(oMenuItemCsvImport)
            Dim oMenuItemCsvExport As New Crownwood.DotNetMagic.Menus.MenuCommand("Generic CSV Tag Export", New System.EventHandler(AddressOf Me.OnExportGenericCSV))
            oMenuImportExport.MenuCommands.Add(oMenuItemCsvExport)

            Dim oMenuItemCsvFull As Crownwood.DotNetMagic.Menus.MenuCommand
            oMenuImportExport.MenuCommands.Add(New Crownwood.DotNetMagic.Menus.MenuCommand("-"))
            oMenuItemCsvFull = New Crownwood.DotNetMagic.Menus.MenuCommand("Generic CSV Full Import", New System.EventHandler(AddressOf Me.OnImportFullGenericCSV))
            oMenuImportExport.MenuCommands.Add(oMenuItemCsvFull)

            oMenuItemCsvFull = New Crownwood.DotNetMagic.Menus.MenuCommand("Generic CSV Full Export", New System.EventHandler(AddressOf Me.OnExportFullGenericCSV))
            oMenuImportExport.MenuCommands.Add(oMenuItemCsvFull)
            oMenuControlTop.MenuCommands.Add(oMenuImportExport)
        End If

        Dim oMenuBackup As Crownwood.DotNetMagic.Menus.MenuCommand
        oMenuBackup = New Crownwood.DotNetMagic.Menus.MenuCommand("Backup", New EventHandler(AddressOf Me.OnBackup))

        oMenuControlTop.MenuCommands.Add(oMenuBackup)


        Dim oHelp As New Crownwood.DotNetMagic.Menus.MenuCommand("Help")
        Dim oMenuAbout As New Crownwood.DotNetMagic.Menus.MenuCommand("About", New EventHandler(AddressOf Me.OnAbout))
        oHelp.MenuCommands.Add(oMenuAbout)
        oMenuControlTop.MenuCommands.Add(oHelp)
        ' Only the first call docks the control at the top and adds it to the form; later calls
        ' reuse the control that is already there.
        If Not bMenuInit Then
            oMenuControlTop.Dock = DockStyle.Top
            Me.Controls.Add(oMenuControlTop)
            bMenuInit = True
        End If
    End Sub
    Private Sub OnAbout(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sCopyrightCustom As String = "© 2023 FendaTo"
        Dim sRightsCustom As String = "All rights reserved."
        Dim frmAbout As New UHMIControls.AboutBox2(sCopyrightCustom, sRightsCustom)
        frmAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Passes the current server id, server name and connection string to the shared login routine.
    ''' There is no OkToSwitch check here, so the routine may receive -1 or empty values.
    ''' </summary>
    Public Sub OnLogin(ByVal sender As Object, ByVal e As System.EventArgs)
        UHMIControls.Global.OnLogin(gnServerId, gsServerName, gsConnectionString)
    End Sub

    ''' <summary>
    ''' Most handlers below follow one pattern: check with OkToSwitch, then create a new form
    ''' instance and hand it to SwitchTo. What happens to an earlier document of the same kind is
    ''' left to the docking manager.
    ''' </summary>
    Public Sub OnControllers(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmControllers, "Controllers")
        End If
    End Sub

    Public Sub OnEventTrendConfig(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmEventTrendConfig, "EventTrendConfig")
        End If
    End Sub
    Public Sub OnConnectionStrings(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmConnectionStrings, "Connection Strings")
        End If
    End Sub
    Public Sub OnCustomEventActions(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmCustomEventActions, "Custom Event Actions")
        End If
    End Sub
    Public Sub OnSPCDataBanks(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmSPCDataBanks, "SPC Data Banks")
        End If
    End Sub
    Public Sub OnLiveCurves(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmLiveCurves, "Live Curves")
        End If
    End Sub
    Public Sub OnSetpoints(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmSetpointsConfiguration, "Setpoint Configuration")
        End If
    End Sub
    Public Sub OnRecipeConfiguration(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmRecipeConfiguration, "Recipe Configuration")
        End If
    End Sub
    Public Sub OnRecipeData(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmRecipeData, "Recipe Data")
        End If
    End Sub
    ''' <summary>
    ''' Handles SQL Server info messages raised during a restore. It splits the message into lines,
    ''' drops the lines that contain the upgrade-step text, and searches what is left, ignoring
    ''' case, for the restore success text. For example, "A", "running the upgrade step from version
    ''' 3" and "RESTORE DATABASE successfully processed 90 pages" keep the first and last lines, and
    ''' the success text matches.
    ''' </summary>
    Public Sub RestoreCallback(ByVal sender As System.Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        Dim arrMessages As String() = Split(e.Message, vbCrLf)
        Dim sLogFileUpgrade As String = ""
        ' Split returns a zero-based array, so the loop runs from 0; InStr returns 0 when the text
        ' is not found, so only lines without the upgrade-step text are kept.
        For i As Integer = LBound(arrMessages) To UBound(arrMessages)
            If InStr(arrMessages(i), "running the upgrade step from version") = 0 Then
                sLogFileUpgrade += (arrMessages(i) + vbCrLf)
            End If
        Next
        If InStr(LCase(sLogFileUpgrade), LCase("RESTORE DATABASE successfully processed")) > 0 Then
            ' The completion routine runs, and the status is set to 1, only when a routine has
            ' been registered and this message contains the success text.
            If Not gdOnRestoreCompleteRoutine Is Nothing Then
                gnLastRestoreStatus = 1
                gdOnRestoreCompleteRoutine.Invoke()
            End If
        End If
        MsgBox(sLogFileUpgrade)
        LogToFileWithoutCheck("RestoreCallback: " + vbCrLf + sLogFileUpgrade)
        ' DoEvents lets the window repaint and handle pending input while the restore is still
        ' sending messages from inside the SQL call.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Logs each backup info message and shows it unfiltered, unlike the restore callback.
    ''' </summary>
    Public Sub BackupCallback(ByVal sender As System.Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        LogToFileWithoutCheck("BackupCallback: " + vbCrLf + e.Message)
        MsgBox(e.Message)
    End Sub

    ''' <summary>
    ''' Starts a backup without the OkToSwitch gate; BackupRoutine receives an empty string.
    ''' </summary>
    Public Sub OnBackup(ByVal sender As Object, ByVal e As System.EventArgs)
        BackupRoutine("")
    End Sub
    Public Sub OnSQL(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmSQL, "SQL")
        End If
    End Sub
    ''' <summary>
    ''' Not gated by OkToSwitch, so a database can be restored when no connection or server is
    ''' configured, as the Load handler relies on.
    ''' </summary>
    Public Sub OnRestore(ByVal sender As Object, ByVal e As System.EventArgs)
        SwitchTo(New frmFileToRestore, "Restore From Backup")
    End Sub
    Public Sub OnImportTraditionalLogix(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmImportEthernetIP, "Traditional Logix Import")
        End If
    End Sub
    Public Sub OnExportGenericCSV(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmExportGenericCSV, "Generic CSV Export")
        End If
    End Sub
    Public Sub OnImportGenericCSV(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmImportGenericCSV, "Generic CSV Import")
        End If
    End Sub
    Public Sub OnImportFullGenericCSV(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmImportFullGenericCSV, "Full Generic CSV Import")
        End If
    End Sub
    Public Sub OnExportFullGenericCSV(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmExportFullGenericCSV, "Full Generic CSV Export")
        End If
    End Sub

    Public Sub OnVerify(ByVal sender As Object, ByVal e As System.EventArgs)
        MsgBox("Not implemented yet.")
    End Sub
    Public Sub OnImportSLC(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmImportSLC, "Import from SLC Source Files")
        End If
    End Sub
    Public Sub OnImportAutoMAX(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmImportAutoMAX, "Import from AutoMAX Source Files")
        End If
    End Sub
    Public Sub OnImportInsite(ByVal sender As Object, ByVal e As System.EventArgs)
        MsgBox("Not implemented yet.")
    End Sub
    Public Sub OnImportTraditional(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Public Sub OnSPCTestConfig(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmSPCTestConfig, "SPC Test Config")
        End If
    End Sub
    Public Sub OnDataTypeTagAbbreviations(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmDataTypeTagAbbreviations, "Data Type Tag Abbreviations")
        End If
    End Sub
    Public Sub OnCustomEvents(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmCustomEvents, "Custom Events")
        End If
    End Sub
    Public Sub OnMessages(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmMessages, "Messages")
        End If
    End Sub
    Public Sub OnEventClasses(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmEventClasses, "Event Classes")
        End If
    End Sub
    Public Sub OnEventCategories(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmEventCategories, "Event Categories")
        End If
    End Sub

    Public Sub OnOverviewUserDefinedDriveDiagnostics(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmUserDefinedDriveDiagnostics, "User Defined Drive Diagnostics")
        End If
    End Sub
    Public Sub OnOverviewTags(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmOverviewTags, "Overview Tags")
        End If
    End Sub

    Public Sub OnBulkUpdates(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmBulkUpdatesNew, "Bulk Updates")
        End If
    End Sub

    Public Sub OnUsers(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmUsers, "Users")
        End If
    End Sub

    Public Sub OnPermissives(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmPermissives, "Permissives")
        End If
    End Sub
    Public Sub OnEventTriggers(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Public Sub OnTrends(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmTrends, "Trends")
        End If
    End Sub

    Public Sub OnFeedbackValuesOverviews(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmFeedbackvaluesOverviews, "Feedback Values Overviews")
        End If
    End Sub
    Public Sub OnCustomOverviews(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmCustomOverviews, "Custom Overviews")
        End If
    End Sub

    Public Sub OnMinMaxOverviews(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmMinMaxOverviews, "Min/Max Overviews")
        End If
    End Sub

    Public Sub OnOverviews(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmOverviews, "Overviews")
        End If
    End Sub

    Public Sub OnVariables(ByVal sender As Object, ByVal e As System.EventArgs)
        If OkToSwitch() Then
            SwitchTo(New frmVariablesNew, "Variables")
        End If
    End Sub
    ''' <summary>
    ''' Ctrl+P saves a screenshot of this form; marking the key as handled stops further processing
    ''' of that keystroke.
    ''' </summary>
    Private Sub NonMdiMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Control Then
            If e.KeyCode = Windows.Forms.Keys.P Then
                ScreenShot(Me)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the time of day in 24-hour form with leading zeros, for example 14:05:09, each time
    ''' the timer fires.
    ''' </summary>
    Private Sub tmrTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTime.Tick
        lblTime.Text = Format(Now, "HH:mm:ss")
    End Sub
End Class
