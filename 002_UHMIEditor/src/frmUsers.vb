Imports FendaToCommon.RegistryFunctions
Imports FendaToCommon.ADOSupport

Public Class frmUsers

#Region " Member Variables "

    Private oSqlDataAdapterUsers As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter("Select * From UserRights Where ServerId=" & gnServerId, gsConnectionString)
    Private dsUsers As New DataSet()
    Private oSqlDataAdapterUserList As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter("Select * From Users Where ServerId=" & gnServerId, gsConnectionString)
    Private dsUserList As New DataSet()
    ''' <summary>
    ''' Marks which bit positions already have a right row. Filled by VerifyAdminUser so it can pick
    ''' the first free bit for a new 'Admin' right.
    ''' </summary>
    Private bUsedBits(32) As Boolean
    ''' <summary>
    ''' Set by the ListChanged handlers and cleared only after the matching adapter Update in
    ''' RowValidated, so changes are written once per row.
    ''' </summary>
    Private bUsersUpdatePending As Boolean = False
    Private bUserListUpdatePending As Boolean = False

#End Region

#Region " Private Functions "

    Private Sub SetupGrid()

        ' Turned off so that only the columns built below appear, each bound through its
        ' DataPropertyName.
        dgvUsers.AutoGenerateColumns = False

        Dim oDGVColumn As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .ReadOnly = True
            .Name = "Id"
            .HeaderText = "Id"
            .DataPropertyName = "Id"
        End With
        dgvUsers.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .ReadOnly = True
            .Name = "ServerId"
            .HeaderText = "ServerId"
            .DataPropertyName = "ServerId"
        End With
        dgvUsers.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .Name = "Name"
            .HeaderText = "Name"
            .DataPropertyName = "Name"
        End With
        dgvUsers.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .Name = "Bit"
            .HeaderText = "Bit"
            .DataPropertyName = "Bit"
        End With
        dgvUsers.Columns.Add(oDGVColumn)

        ' Saved widths are keyed by column position ("dgvUsers0", "dgvUsers1", ...). Adding or
        ' reordering columns above shifts which stored width each column gets. The current width
        ' is the fallback.
        For nColumn As Integer = 0 To dgvUsers.Columns.Count - 1
            dgvUsers.Columns(nColumn).Width = GetUserRegistryValue("UHMI\Editor\Users", "dgvUsers" & nColumn, dgvUsers.Columns(nColumn).Width, False)
        Next

        dgvUserList.AutoGenerateColumns = False

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .ReadOnly = True
            .Name = "Id"
            .HeaderText = "Id"
            .DataPropertyName = "Id"
        End With
        dgvUserList.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .ReadOnly = True
            .Name = "ServerId"
            .HeaderText = "ServerId"
            .DataPropertyName = "ServerId"
        End With
        dgvUserList.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .Name = "UserName"
            .HeaderText = "User Name"
            .DataPropertyName = "UserName"
        End With
        dgvUserList.Columns.Add(oDGVColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .Name = "RightsBitmask"
            .HeaderText = "Rights Bitmask"
            .DataPropertyName = "RightsBitmask"
        End With
        dgvUserList.Columns.Add(oDGVColumn)

        ' Unbound button column showing "..."; dgvUserList_CellClick recognises it by its Name and
        ' opens the password dialog.
        Dim oDGVButtonColumn As DataGridViewButtonColumn = New DataGridViewButtonColumn
        With oDGVButtonColumn
            .Name = "ChangePassword"
            .HeaderText = "Change Password"
            .UseColumnTextForButtonValue = True
            .Text = "..."
        End With
        dgvUserList.Columns.Add(oDGVButtonColumn)

        oDGVColumn = New DataGridViewTextBoxColumn
        With oDGVColumn
            .Name = "PasswordHash"
            .HeaderText = "Password Hash"
            .DataPropertyName = "PasswordHash"
        End With
        dgvUserList.Columns.Add(oDGVColumn)

        For nColumn As Integer = 0 To dgvUserList.Columns.Count - 1
            dgvUserList.Columns(nColumn).Width = GetUserRegistryValue("UHMI\Editor\UserList", "dgvUserList" & nColumn, dgvUserList.Columns(nColumn).Width, False)
        Next

    End Sub

    Private Sub LoadUsers()

        ' The explicit Update, Delete and Insert commands below are set on the adapter, so these
        ' statements are the ones Update runs.
        Dim oSqlCommandBuilder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(oSqlDataAdapterUsers)
        Dim oSQLParameter As SqlClient.SqlParameter
        Dim sSQL As String

        sSQL = "Update UserRights Set Name=@Name,Bit=@Bit Where Id=@Id"
        oSqlDataAdapterUsers.UpdateCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapterUsers.SelectCommand.Connection)
        oSqlDataAdapterUsers.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterUsers.UpdateCommand.Parameters.Add("@Bit", SqlDbType.Int, 0, "Bit")
        oSqlDataAdapterUsers.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete UserRights Where Id=@Id"
        oSqlDataAdapterUsers.DeleteCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapterUsers.SelectCommand.Connection)
        oSqlDataAdapterUsers.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' The batch returns SCOPE_IDENTITY through the output parameter @Id, which is mapped to
        ' the Id column, so a newly inserted row gets its database Id back in the DataSet.
        oSqlDataAdapterUsers.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [UserRights] ([ServerId], [Name], [Bit]) VALUES (@p1, @p2, @p3); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterUsers.SelectCommand.Connection)
        oSqlDataAdapterUsers.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterUsers.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterUsers.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "Bit")
        oSQLParameter = oSqlDataAdapterUsers.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSQLParameter.Direction = ParameterDirection.Output

        ' The table is named "Users" even though it holds UserRights rows. The Update call in
        ' dgvUsers_RowValidated must use this same name.
        oSqlDataAdapterUsers.Fill(dsUsers, "Users")
        oBSUsers.DataSource = dsUsers
        oBSUsers.DataMember = "Users"
        dgvUsers.DataSource = oBSUsers

    End Sub

    Private Sub LoadUserList()

        Dim oSqlCommandBuilder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(oSqlDataAdapterUserList)
        Dim oSQLParameter As SqlClient.SqlParameter
        Dim sSQL As String

        sSQL = "Update Users Set UserName=@UserName,PasswordHash=@PasswordHash,RightsBitMask=@RightsBitMask Where Id=@Id"
        oSqlDataAdapterUserList.UpdateCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapterUserList.SelectCommand.Connection)
        oSqlDataAdapterUserList.UpdateCommand.Parameters.Add("@UserName", SqlDbType.VarChar, 0, "UserName")
        oSqlDataAdapterUserList.UpdateCommand.Parameters.Add("@PasswordHash", SqlDbType.VarChar, 0, "PasswordHash")
        oSqlDataAdapterUserList.UpdateCommand.Parameters.Add("@RightsBitMask", SqlDbType.Int, 0, "RightsBitMask")
        oSqlDataAdapterUserList.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete Users Where Id=@Id"
        oSqlDataAdapterUserList.DeleteCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapterUserList.SelectCommand.Connection)
        oSqlDataAdapterUserList.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        oSqlDataAdapterUserList.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [Users] ([ServerId], [UserName], [PasswordHash], [RightsBitMask]) VALUES (@p1, @p2, @p3, @p4); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterUserList.SelectCommand.Connection)
        oSqlDataAdapterUserList.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterUserList.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "UserName")
        oSqlDataAdapterUserList.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "PasswordHash")
        oSqlDataAdapterUserList.InsertCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "RightsBitMask")
        oSQLParameter = oSqlDataAdapterUserList.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSQLParameter.Direction = ParameterDirection.Output

        ' Filled after SetupGrid has created the columns, so binding through the BindingSource
        ' matches them by DataPropertyName.
        oSqlDataAdapterUserList.Fill(dsUserList, "Users")
        oBSUserList.DataSource = dsUserList
        oBSUserList.DataMember = "Users"
        dgvUserList.DataSource = oBSUserList

    End Sub

    Private Sub frmUsers_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed

        ' The shared callback is cleared only if it still points at this form and the handle is
        ' being destroyed for good, not recreated. This way a callback set by another form is left
        ' alone.
        If Not Me.RecreatingHandle AndAlso UHMIControls.Login.goLoginChanged IsNot Nothing AndAlso UHMIControls.Login.goLoginChanged.Target Is Me Then
            UHMIControls.Login.goLoginChanged = Nothing
        End If

        ' Writes widths back under the same index-based keys that SetupGrid reads.
        For nColumn As Integer = 0 To dgvUsers.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\Users", "dgvUsers" & nColumn, dgvUsers.Columns(nColumn).Width)
        Next

        For nColumn As Integer = 0 To dgvUserList.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\UserList", "dgvUserList" & nColumn, dgvUserList.Columns(nColumn).Width)
        Next

    End Sub

    ''' <summary>
    ''' Scans every user of the current server and returns True as soon as one has the given bit
    ''' set. For example, with bit 3 the mask is 8, and a RightsBitMask of 13 (binary 1101) gives 13
    ''' And 8 = 8 &gt; 0. Returns False when there are no users.
    ''' </summary>
    Private Function AdminUserExists(ByVal nAdminBitPos As Integer) As Boolean

        Dim oSqlDataReader As SqlClient.SqlDataReader

        oSqlDataReader = ExecuteSQLWithReturn("Select * From Users Where ServerId=" & UHMIEditorGlobal.gnServerId, UHMIEditorGlobal.gsConnectionString, 30)
        Try
            Do While oSqlDataReader.Read
                If (oSqlDataReader("RightsBitMask") And 2 ^ nAdminBitPos) > 0 Then
                    Return True
                End If
            Loop
        Finally
            oSqlDataReader.Close()
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Ensures the current server has a right named 'Admin' and at least one user holding it. It
    ''' creates the right in the first free bit and an 'Admin' user if either is absent. Problems
    ''' are reported with a message box instead of an exception.
    ''' </summary>
    Private Sub VerifyAdminUser()

        Dim oSqlDataReader As SqlClient.SqlDataReader
        Dim nAdminBitPos As Integer = -1
        Dim i As Integer = 0

        ' Rows come ordered by Bit. The loop stops at the 'Admin' row, so only bits up to that row
        ' are marked in bUsedBits.
        oSqlDataReader = ExecuteSQLWithReturn("Select * From UserRights Where ServerId=" & UHMIEditorGlobal.gnServerId & " Order By Bit", UHMIEditorGlobal.gsConnectionString, 30)
        Try
            Do While oSqlDataReader.Read
                bUsedBits(oSqlDataReader("Bit")) = True
                If oSqlDataReader("Name") = "Admin" Then
                    nAdminBitPos = oSqlDataReader("Bit")
                    Exit Do
                End If
            Loop
        Finally
            oSqlDataReader.Close()
        End Try

        If nAdminBitPos = -1 Then
            ' Runs only when no 'Admin' right was found. It takes the lowest unmarked bit from 0
            ' to 31. For example, with bits 0, 1 and 3 used, Admin gets bit 2.
            For i = 0 To 31
                If bUsedBits(i) = False Then
                    Try
                        ExecuteSQL("INSERT INTO [UserRights] ([ServerId], [Name], [Bit]) VALUES (" & UHMIEditorGlobal.gnServerId & ", 'Admin', " & i & ")", UHMIEditorGlobal.gsConnectionString)
                        nAdminBitPos = i
                    Catch oException As Exception
                    End Try
                    ' Only the first free bit is tried. If its insert throws, nAdminBitPos stays
                    ' -1 and the message below is shown.
                    Exit For
                End If
            Next
        End If

        If nAdminBitPos = -1 Then
            MsgBox("There's a problem inserting/finding the 'Admin' right.")
            Exit Sub
        End If

        If AdminUserExists(nAdminBitPos) = False Then
            Try
                Dim oEncryption As New FendaToCommon.Security.Encryption()
                ' First ORs the admin bit into an existing user named 'Admin'. With bit 2, a mask
                ' of 1 becomes 1 | 4 = 5.
                Dim nRowsAffected As Integer = ExecuteSQLWithRowsAffected("UPDATE [Users] Set [RightsBitMask] = [RightsBitMask] | " & 2 ^ nAdminBitPos & " Where UserName='Admin' And ServerId=" & UHMIEditorGlobal.gnServerId, UHMIEditorGlobal.gsConnectionString)
                ' No 'Admin' user row exists, so one is inserted holding only the admin bit, with
                ' the stored hash of "default" as its password.
                If nRowsAffected = 0 Then
                    ExecuteSQL("INSERT INTO [Users] ([ServerId], [UserName], [PasswordHash], [RightsBitMask]) VALUES (" & UHMIEditorGlobal.gnServerId & ", 'Admin', '" & oEncryption.MD5Hash("default") & "', " & 2 ^ nAdminBitPos & ")", UHMIEditorGlobal.gsConnectionString)
                    MsgBox("User: 'Admin' Password: 'default' inserted.")
                End If
            Catch oException As Exception
                MsgBox("There's a problem inserting/finding the 'Admin' user.")
                Exit Sub
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Registered as the login-change callback. Both grids become editable only while the logged-in
    ''' user has the 'Admin' right on this server.
    ''' </summary>
    Private Sub LoginChanged(ByVal sender As Object, ByVal e As EventArgs)
        dgvUserList.ReadOnly = Not UHMIControls.Login.CurrentlyLoggedInUserHasRight(gsServerName, "Admin")
        dgvUsers.ReadOnly = dgvUserList.ReadOnly
    End Sub

#End Region

#Region " Private Sub "

    Private Sub frmUsers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Hooked before any login so that later login changes also update the grids' ReadOnly
        ' state.
        UHMIControls.Login.goLoginChanged = AddressOf LoginChanged

        ' Runs before the rights check so that an 'Admin' right and user exist for the login below
        ' to find.
        VerifyAdminUser()

        If Not UHMIControls.Login.CurrentlyLoggedInUserHasRight(gsServerName, "Admin") Then
            ' Called only when the current user lacks 'Admin'. The ReadOnly state is then computed
            ' again below from whoever is logged in afterwards.
            UHMIControls.[Global].OnLogin(gnServerId, gsServerName, gsConnectionString)
        End If
        dgvUserList.ReadOnly = Not UHMIControls.Login.CurrentlyLoggedInUserHasRight(gsServerName, "Admin")
        dgvUsers.ReadOnly = dgvUserList.ReadOnly

        ' Columns must exist before the Load methods bind data, because generated columns are
        ' disabled.
        SetupGrid()

        LoadUsers()
        LoadUserList()

    End Sub

    Private Sub dgvUser_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvUsers.DefaultValuesNeeded
        ' ServerId is read-only in the grid, so new rows get the current server here. The insert's
        ' @p1 takes this value.
        e.Row.Cells("ServerId").Value = UHMIEditorGlobal.gnServerId
    End Sub


    Private Sub dgvUserList_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUserList.CellClick

        ' Ignores clicks on header cells (index -1) and all clicks while the grid is read-only, so
        ' users without the Admin right cannot change passwords.
        If dgvUserList.ReadOnly OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
            Exit Sub
        End If

        If dgvUserList.Columns(e.ColumnIndex).Name = "ChangePassword" Then

            Dim frmPassword As New frmNewPassword
            ' The dialog receives the user name and current hash. On OK its new hash is written
            ' into the bound PasswordHash cell, which marks the row changed so it is saved on row
            ' validation.
            frmPassword.lblUser.Text = dgvUserList.Rows(e.RowIndex).Cells("UserName").Value
            frmPassword.sOldPasswordHash = dgvUserList.Rows(e.RowIndex).Cells("PasswordHash").Value
            frmPassword.ShowDialog()

            If frmPassword.DialogResult = Windows.Forms.DialogResult.OK Then
                dgvUserList.Rows(e.RowIndex).Cells("PasswordHash").Value = frmPassword.sNewPasswordHash
                dgvUserList.InvalidateCell(dgvUserList.Columns("PasswordHash").DisplayIndex, e.RowIndex)
            End If

        End If

    End Sub

    Private Sub dgvUserList_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvUserList.DefaultValuesNeeded

        Dim oEncryption As New FendaToCommon.Security.Encryption()

        e.Row.Cells("ServerId").Value = UHMIEditorGlobal.gnServerId
        ' New accounts start with the hash of "default", the same value VerifyAdminUser uses for
        ' the 'Admin' user.
        e.Row.Cells("PasswordHash").Value = oEncryption.MD5Hash("default")

    End Sub

    Private Sub oBSUsers_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSUsers.ListChanged

        ' List notifications also occur during fill and binding. The flag is set only when the
        ' DataSet really holds unsaved changes.
        If Not dsUsers.HasChanges = True Then
            Exit Sub
        End If

        bUsersUpdatePending = True

    End Sub

    Private Sub dgvUsers_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUsers.RowValidated

        If bUsersUpdatePending = True Then
            ' Sends inserts, updates and deletes for the table named "Users" through the commands
            ' built in LoadUsers. If Update throws, the flag stays set and the save is tried again
            ' on the next row validation.
            oSqlDataAdapterUsers.Update(dsUsers, "Users")
            dsUsers.AcceptChanges()
            bUsersUpdatePending = False
        End If

    End Sub

    Private Sub oBSUserList_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSUserList.ListChanged

        If Not dsUserList.HasChanges = True Then
            Exit Sub
        End If

        bUserListUpdatePending = True

    End Sub

    Private Sub dgvUserList_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUserList.RowValidated

        ' Same save pattern as dgvUsers_RowValidated, using the Users-table commands built in
        ' LoadUserList.
        If bUserListUpdatePending = True Then
            oSqlDataAdapterUserList.Update(dsUserList, "Users")
            dsUserList.AcceptChanges()
            bUserListUpdatePending = False
        End If

    End Sub


    Private Sub frmUsers_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Keeps the right margin equal to the left one. With Left = 12 and a form width of 800,
        ' the grid is 776 wide.
        dgvUsers.Width = Me.Width - 2 * dgvUsers.Left
        dgvUserList.Width = Me.Width - 2 * dgvUserList.Left

    End Sub


#End Region

End Class
