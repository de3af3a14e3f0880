Imports System.Reflection
Imports Crownwood.DotNetMagic.Menus
Imports FendaToCommon.RegistryFunctions
Imports UHMIEditor.UHMIEditorGlobal

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the editor as a user would: the main window's menus, its document tabs, and every modal
''' dialog, which a timer on the UI thread answers (message boxes with OK, others by a handler).
''' </summary>
Friend Class Ui
    Implements IDisposable

    ''' <summary>Texts of the message boxes answered so far.</summary>
    Public ReadOnly oMessages As New List(Of String)
    ''' <summary>Answer other dialogs (Cancel when none does): a handler that dealt with the form returns True.</summary>
    Public ReadOnly oDialogs As New List(Of Func(Of Form, Boolean))
    Private WithEvents oTimer As New Timer With {.Interval = 50}
    Public oMain As UHMIEditor.NonMdiMain

    ''' <summary>The user's editor settings before the test, put back afterwards.</summary>
    Private ReadOnly oSaved As New List(Of Tuple(Of String, String, Object))

    Public Sub New()
        For Each sKeyName As String In {"UHMI\Editor|LastConnectionString", "UHMI\Editor|LastServerId", "UHMI\Editor|FirstStart", "UHMI\Editor\NonMdiMain|Left",
                                        "UHMI\Editor\NonMdiMain|Top", "UHMI\Editor\NonMdiMain|Width", "UHMI\Editor\NonMdiMain|Height", "UHMI\Editor\NonMdiMain|WindowState"}
            Dim sPart() As String = sKeyName.Split("|"c)
            Dim oValue As Object = GetUserRegistryValue(sPart(0), sPart(1), Nothing, False)
            If oValue IsNot Nothing Then oSaved.Add(Tuple.Create(sPart(0), sPart(1), oValue))
        Next
        gsConnectionString = ""
        gnServerId = -1
        gsServerName = ""
        oTimer.Start()
    End Sub

    Private Sub oTimer_Tick(sender As Object, e As EventArgs) Handles oTimer.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not oForm.Modal OrElse Not oForm.Visible Then Continue For
            If oDialogs.Any(Function(d) d(oForm)) Then Continue For
            Dim oText As FieldInfo = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If oText Is Nothing Then
                oForm.DialogResult = DialogResult.Cancel
                Continue For
            End If
            Dim oButtons As FieldInfo = oForm.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance)
            oMessages.Add(CStr(oText.GetValue(oForm)))
            Dim eButtons As MessageBoxButtons = If(oButtons Is Nothing, MessageBoxButtons.OK, oButtons.GetValue(oForm))
            oForm.DialogResult = If(eButtons = MessageBoxButtons.YesNo Or eButtons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
        Next
    End Sub

    ''' <summary>Answers the next open or save file dialog with sPath.</summary>
    Public Sub AnswerFile(ByVal sPath As String)
        Dim bDone As Boolean = False
        oDialogs.Add(Function(f)
                         If bDone OrElse Not f.GetType().FullName.EndsWith("DialogForm") Then Return False
                         bDone = True
                         f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sPath
                         f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" Or b.Text = "Save").PerformClick()
                         Return True
                     End Function)
    End Sub

    ''' <summary>Pumps messages until the condition holds; False after nSeconds.</summary>
    Public Function Until(ByVal fCondition As Func(Of Boolean), Optional ByVal nSeconds As Integer = 20) As Boolean
        Dim dEnd As Date = Now.AddSeconds(nSeconds)
        Do Until fCondition()
            If Now > dEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>The editor's registry: last connection and server, first-start flag.</summary>
    Public Sub SetStart(ByVal sConnectionString As String, ByVal nServerId As Integer, ByVal nFirstStart As Integer)
        SetUserRegistryValue("UHMI\Editor", "LastConnectionString", sConnectionString)
        SetUserRegistryValue("UHMI\Editor", "LastServerId", nServerId)
        SetUserRegistryValue("UHMI\Editor", "FirstStart", nFirstStart)
    End Sub

    ''' <summary>Starts the editor's main window, as My.Application does.</summary>
    Public Function Start() As UHMIEditor.NonMdiMain
        oMain = New UHMIEditor.NonMdiMain
        oMain.Show()
        Until(Function() oMain.Visible AndAlso MenuControl() IsNot Nothing)
        Return oMain
    End Function

    ''' <summary>
    ''' Starts the main window on a new database with, unless bNoServer, a UHMI server that it starts on
    ''' (SqlStandIn.CreateDatabaseWithServer). sSetup, if given, runs on the database first, with
    ''' @ServerId standing for the server's Id. Gives the database's connection string.
    ''' </summary>
    Public Function StartOnNewDatabase(ByVal oSql As SqlStandIn, Optional ByVal bNoServer As Boolean = False, Optional ByVal sSetup As String = "") As String
        Dim nServerId As Integer = -1
        Dim sConnection As String
        If bNoServer Then
            sConnection = oSql.CreateNewDatabase()
        Else
            sConnection = oSql.CreateDatabaseWithServer(nServerId)
        End If
        If sSetup <> "" Then Sql(sConnection, sSetup.Replace("@ServerId", CStr(nServerId)))
        SetStart(sConnection, nServerId, 0)
        Start()
        Return sConnection
    End Function

    Public Function MenuControl() As MenuControl
        Return oMain.Controls.OfType(Of MenuControl)().FirstOrDefault()
    End Function

    ''' <summary>The menu command at a path of captions, e.g. "File", "Restore"; Nothing if absent.</summary>
    Public Function Menu(ByVal ParamArray sPath() As String) As MenuCommand
        Dim oCommands As MenuCommandCollection = MenuControl().MenuCommands
        Dim oCommand As MenuCommand = Nothing
        For Each sText As String In sPath
            oCommand = oCommands.Cast(Of MenuCommand)().FirstOrDefault(Function(c) c.Text = sText)
            If oCommand Is Nothing Then Return Nothing
            oCommands = oCommand.MenuCommands
        Next
        Return oCommand
    End Function

    Public Sub Click(ByVal ParamArray sPath() As String)
        Menu(sPath).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The document tabs of the main window.</summary>
    Public Function Tabs() As TabControl.TabPageCollection
        Dim oManager As Object = GetType(UHMIEditor.NonMdiMain).GetField("oDockingManager", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oMain)
        Return oManager.TabPages
    End Function

    ''' <summary>The screen shown in the tab with this caption.</summary>
    Public Function Screen(Of T As Control)(ByVal sCaption As String) As T
        Dim oPage As TabPage = Tabs().Cast(Of TabPage)().FirstOrDefault(Function(p) p.Text = sCaption)
        If oPage Is Nothing Then Return Nothing
        Return oPage.Controls.OfType(Of T)().FirstOrDefault()
    End Function

    ''' <summary>Calls a screen's own (private) event handler, as its control would.</summary>
    Public Shared Sub Raise(ByVal oTarget As Object, ByVal sHandler As String, Optional ByVal oArgs As EventArgs = Nothing)
        oTarget.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(oTarget, New Object() {oTarget, If(oArgs, EventArgs.Empty)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a row to a screen's data-bound grid as its new-row line does for a user: the screen's
    ''' sDefaults handler fills a new row, the typed values (name, value pairs) go in, the row goes
    ''' into the grid's table, then the screen's sValidated handler runs as the row is left. (Mono's
    ''' grid fails on a value typed into its new-row line.) Gives the new row.
    ''' </summary>
    Public Shared Function AddGridRow(ByVal frm As Object, ByVal dgv As DataGridView, ByVal oBS As BindingSource, ByVal sDefaults As String, ByVal sValidated As String, ByVal ParamArray oValues() As Object) As DataRow
        Using dgvNew As New DataGridView
            For Each oColumn As DataGridViewColumn In dgv.Columns
                dgvNew.Columns.Add(New DataGridViewTextBoxColumn With {.Name = oColumn.Name, .DataPropertyName = oColumn.DataPropertyName})
            Next
            Dim oNewRow As DataGridViewRow = dgvNew.Rows(dgvNew.Rows.Add())
            Raise(frm, sDefaults, New DataGridViewRowEventArgs(oNewRow))
            Dim oTable As DataTable = CType(oBS.List, DataView).Table
            Dim oDataRow As DataRow = oTable.NewRow()
            For Each oCell As DataGridViewCell In oNewRow.Cells
                If oCell.OwningColumn.DataPropertyName <> "" AndAlso oCell.Value IsNot Nothing Then oDataRow(oCell.OwningColumn.DataPropertyName) = oCell.Value
            Next
            For n As Integer = 0 To oValues.Length - 1 Step 2
                oDataRow(oValues(n)) = oValues(n + 1)
            Next
            oTable.Rows.Add(oDataRow)
            Application.DoEvents()
            Dim oRow As DataGridViewRow = dgv.Rows.Cast(Of DataGridViewRow)().First(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is oDataRow)
            Raise(frm, sValidated, New DataGridViewCellEventArgs(0, oRow.Index))
            Return oDataRow
        End Using
    End Function

    ''' <summary>A private field of a screen.</summary>
    Public Shared Function Field(ByVal oTarget As Object, ByVal sName As String) As Object
        Return oTarget.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).GetValue(oTarget)
    End Function

    ''' <summary>Runs SQL on a database; gives the first value of the first row, if any.</summary>
    Public Shared Function Sql(ByVal sConnectionString As String, ByVal sSQL As String) As Object
        Using oConnection As New Data.SqlClient.SqlConnection(sConnectionString)
            oConnection.Open()
            Return New Data.SqlClient.SqlCommand(sSQL, oConnection).ExecuteScalar()
        End Using
    End Function

    ''' <summary>Sets a machine registry value under UHMI (the test run's own machine registry, see the .runsettings).</summary>
    Public Shared Sub SetMachineRegistryValue(ByVal sName As String, ByVal nValue As Integer)
        Assert.NotNull(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"))
        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\FendaTo\UHMI")
            oKey.SetValue(sName, nValue, Microsoft.Win32.RegistryValueKind.DWord)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Stop()
        If oMain IsNot Nothing AndAlso Not oMain.IsDisposed Then oMain.Dispose()
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
        goNonMdiMain = Nothing
        For Each oValue In oSaved
            SetUserRegistryValue(oValue.Item1, oValue.Item2, oValue.Item3)
        Next
    End Sub
End Class
