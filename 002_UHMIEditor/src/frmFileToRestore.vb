' A Windows Forms dialog that picks a backup file and a target database, validates the choice and
' passes both to RestoreRoutine. Before that call it resets the shared gnLastRestoreStatus and
' stores RestoreComplete in gdOnRestoreCompleteRoutine as the callback. When the status reads 1,
' RestoreComplete can rebuild gsConnectionString to point at the restored database. It then
' reloads the server id and name and saves them to the registry. On a first start, the file and
' restore controls stay disabled until a SQL Server is chosen.
Imports VB = Microsoft.VisualBasic
Imports FendaToCommon
Imports System.Data.SqlClient
Public Class frmFileToRestore
    ''' <summary>
    ''' Set when Restore is clicked and read later by RestoreComplete to build the new Initial
    ''' Catalog, so it must outlive the click handler.
    ''' </summary>
    Dim sDatabaseName As String = ""
    ''' <summary>
    ''' Stays "N/A" when there is no connection string; otherwise it holds the connected database,
    ''' which is left out of the "other" list.
    ''' </summary>
    Public sCurrent As String = "N/A"
    Public sBackupFile As String = ""
    ''' <summary>
    ''' Each check exits before any shared state changes, so a rejected click leaves the last
    ''' restore's globals untouched.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        If txtFileName.Text = "" Then
            MsgBox("You must select a file to restore.")
            Exit Sub
        End If
        If (rdoNew.Checked And txtNew.Text = "") Then
            MsgBox("You must specify new Database Name")
            Exit Sub
        End If
        If (rdoNew.Checked) Then
            If DBExists(txtNew.Text) Then
                MsgBox("That database already exists.")
                Exit Sub
            End If
        End If
        If (rdoOther.Checked) Then
            If (cboOther.SelectedIndex = -1) Then
                MsgBox("You must select an 'other' database to restore into.")
                Exit Sub
            End If
        End If
        ' If no option is checked, sDatabaseName stays empty and nBackup keeps the enum's default
        ' value.
        Dim nBackup As BackupOption
        sDatabaseName = ""
        If rdoCurrent.Checked Then
            sDatabaseName = sCurrent
            nBackup = BackupOption.Current
        ElseIf rdoBackup.Checked Then
            sDatabaseName = sBackupFile
            nBackup = BackupOption.FromBackup
        ElseIf rdoNew.Checked Then
            sDatabaseName = txtNew.Text
            nBackup = BackupOption.New
        ElseIf rdoOther.Checked Then
            sDatabaseName = cboOther.Text
            nBackup = BackupOption.Other
        End If
        ' The status is reset and the callback registered before RestoreRoutine runs, so
        ' RestoreComplete sees only this restore's result; it clears both again in its Finally
        ' block.
        gnLastRestoreStatus = -1
        gdOnRestoreCompleteRoutine = AddressOf RestoreComplete
        RestoreRoutine(txtFileName.Text, sDatabaseName, nBackup)
    End Sub

    Private Sub btnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click
        Dim dlgOpen As New OpenFileDialog
        dlgOpen.Title = "File to restore"
        dlgOpen.Filter = "Bak files (*.BAK)|*.bak|All files (*.*)|*.*"
        dlgOpen.FilterIndex = 1
        dlgOpen.RestoreDirectory = True
        If dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFileName.Text = dlgOpen.FileName
            ' Keeps the database name read from the backup so the "From Backup File" option
            ' restores under that name.
            sBackupFile = GetBackupDatabaseName(txtFileName.Text)
            rdoBackup.Text = "From Backup File (" & sBackupFile & ")"
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub FillInOtherDatabasesCombo()
        Dim sSQL As String
        Dim oReader As SqlDataReader = Nothing
        ' Single quotes in sCurrent are doubled so the name stays inside the SQL literal, e.g.
        ' ab'c becomes ab''c. The four system databases are also excluded.
        sSQL = "SELECT name FROM master..sysdatabases where name not in ('master','tempdb','model','msdb','" & Replace(sCurrent, "'", "''") & "')"
        Try
            oReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
            While oReader.Read
                cboOther.Items.Add(ADOSupport.GetCleanValue(oReader.Item("name")))
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Closes the reader on both success and error paths, since ExecuteSQLWithReturn hands
            ' back an open reader.
            If (oReader IsNot Nothing) Then
                If (Not oReader.IsClosed) Then
                    oReader.Close()
                End If
            End If
        End Try
    End Sub
    Private Sub frmFileToRestore_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without a connection string, sCurrent stays "N/A" and the "other" combo is left empty.
        If gsConnectionString <> "" Then
            sCurrent = ExtractFromConnectionString(gsConnectionString, "Initial Catalog")
        End If
        rdoCurrent.Text = "Current (" & sCurrent & ")"
        If gsConnectionString <> "" Then
            FillInOtherDatabasesCombo()
        End If
        ' FirstStart defaults to 1 when the value is missing. On first use, the file and restore
        ' controls stay off until btnSelectSQLServer supplies a connection, and a new database is
        ' preselected.
        Dim bFirstTime As Boolean = (RegistryFunctions.GetUserRegistryValue("UHMI\Editor", "FirstStart", 1, False) = 1)
        If (bFirstTime) Then
            btnOpenFile.Enabled = False
            txtFileName.Enabled = False
            btnRestore.Enabled = False
            btnSelectSQLServer.Visible = True
            rdoNew.Checked = True
        End If
    End Sub

    Private Sub frmFileToRestore_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the button 10 pixels from the right edge and stretches the text box to end 10
        ' pixels before it.
        btnOpenFile.Left = Me.Width - btnOpenFile.Width - 10
        txtFileName.Width = btnOpenFile.Left - txtFileName.Left - 10
    End Sub

    Private Sub btnSelectSQLServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectSQLServer.Click
        Dim frmSel As New frmSelectSQLServer
        If frmSel.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Replaces the global connection string and re-enables the controls that the
            ' first-start path disabled on load.
            gsConnectionString = frmSel.txtConnectionString.Text
            UpdateStatusBar()
            btnOpenFile.Enabled = True
            txtFileName.Enabled = True
            btnRestore.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs only as the callback stored in gdOnRestoreCompleteRoutine, and does nothing unless the
    ''' status is 1.
    ''' </summary>
    Private Sub RestoreComplete()
        Try
            If (gnLastRestoreStatus = 1) Then
                ' The database was restored.  Now, if specified connect to it...
                If (chkConnect.Checked AndAlso Not rdoCurrent.Checked) Then
                    Try
                        ' First split up the current connection string.
                        Dim sServerName As String = ""
                        Dim sSSPI As String = ""
                        Dim sUserId As String = ""
                        Dim sPassword As String = ""
                        Dim sInitialCatalog As String = ""

                        ' Example: "Data Source=srv;Integrated Security=SSPI;Initial Catalog=Db1"
                        ' gives sServerName "Data Source=srv" and sSSPI "Integrated
                        ' Security=SSPI". Keys match without regard to case but must otherwise be
                        ' exact.
                        For Each sConnValue In Split(gsConnectionString, ";")
                            sConnValue = Trim(sConnValue)
                            Dim aValues = Split(sConnValue, "=", 2)
                            If Not aValues Is Nothing Then
                                ' Each pair is split at its first "=" only, so a value containing
                                ' "=" is kept whole. Each kept variable holds the whole "key=value"
                                ' text, not just the value.
                                If (UBound(aValues) = 1) Then
                                    Dim sKey As String = aValues(0)
                                    Select Case LCase(sKey)
                                        Case "integrated security"
                                            ' Integrated security is kept only for the values
                                            ' sspi, true or yes; any other value leaves sSSPI
                                            ' empty, so the user id and password are used.
                                            If LCase(aValues(1)) = "sspi" OrElse LCase(aValues(1)) = "true" OrElse LCase(aValues(1)) = "yes" Then
                                                sSSPI = sConnValue
                                            End If
                                        Case "initial catalog"
                                            sInitialCatalog = sConnValue
                                        Case "data source"
                                            sServerName = sConnValue
                                        Case "user id"
                                            sUserId = sConnValue
                                        Case "password"
                                            sPassword = sConnValue
                                    End Select
                                End If
                            End If
                        Next
                        ' We found the current values.  Now overlay to what we want to connect to.
                        Dim sNewConnection As String = sServerName & ";"
                        ' Without SSPI the result is like "Data Source=srv;User
                        ' Id=u;Password=p;Initial Catalog=NewDb;". With SSPI it is "Data
                        ' Source=srv;Integrated Security=SSPI;Initial Catalog=NewDb;".
                        If sSSPI = "" Then
                            sNewConnection = sNewConnection & sUserId & ";"
                            sNewConnection = sNewConnection & sPassword & ";"
                        Else
                            sNewConnection = sNewConnection & sSSPI & ";"
                        End If
                        sNewConnection = sNewConnection & "Initial Catalog=" & sDatabaseName & ";"
                        gsConnectionString = sNewConnection
                        ' Must follow the assignment above, because it queries gsConnectionString
                        ' and sets the gnServerId saved two lines below.
                        GetFirstProphecyServer()
                        UpdateStatusBar()
                        RegistryFunctions.SetUserRegistryValue("UHMI\Editor", "LastConnectionString", gsConnectionString)
                        RegistryFunctions.SetUserRegistryValue("UHMI\Editor", "LastServerId", gnServerId)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                End If
                ' First-start mode is cleared after any successful restore, even when the user
                ' chose not to connect.
                RegistryFunctions.SetUserRegistryValue("UHMI\Editor", "FirstStart", 0)

            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Runs on success and failure alike, so a later restore never reuses this callback or
            ' status.
            gnLastRestoreStatus = -1
            gdOnRestoreCompleteRoutine = Nothing
        End Try

    End Sub
    Private Sub GetFirstProphecyServer()
        Dim nServerId As Long
        Dim sName As String
        Dim oReader As SqlDataReader = Nothing
        ' Takes one row of Type 2 from the Servers table of the newly connected database.
        Dim sSQL As String = "Select Top 1 * From Servers Where Type = 2"

        Try
            oReader = ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)

            ' If no row matches, gnServerId and gsServerName keep their earlier values.
            If oReader.Read Then
                nServerId = oReader.Item("Id")
                sName = ADOSupport.GetCleanValue(oReader.Item("LongName"))
                gnServerId = nServerId
                gsServerName = sName
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If (oReader IsNot Nothing) Then
                If (Not oReader.IsClosed) Then
                    oReader.Close()
                End If
            End If
        End Try
    End Sub
End Class
