' A Windows Forms editor for the ConnectionStrings rows of the server chosen by gnServerId. The
' rows are shown in a data-bound grid and written back to the database as the user edits. On load,
' SetupGrid builds the columns and restores their widths from the user registry, then LoadData
' gives the shared adapter its own update, delete and insert commands and fills the dataset. Edits
' raise ListChanged, which sets bUpdatePending; the next RowValidated then pushes the pending
' changes through the adapter, while a deleted row is pushed at once. Column widths are saved back
' to the registry when the window handle is destroyed.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports FendaToCommon.RegistryFunctions
Public Class frmConnectionStrings

#Region "Private"
    Private oSqlDataAdapter As New SqlDataAdapter("Select * From ConnectionStrings Where ServerId=@ServerId", gsConnectionString)
    Private oDataSet As New DataSet
    ''' <summary>
    ''' Set by ListChanged when the dataset holds unsaved changes and cleared after each save, so
    ''' RowValidated only writes when something was edited.
    ''' </summary>
    Private bUpdatePending As Boolean = False
#End Region

#Region "Private Methods"


    Private Sub SetupGrid()
        Dim oDataGridViewTextBoxColumn As DataGridViewTextBoxColumn

        ' Columns are added by hand below, so only these four are shown.
        oDataGridView.AutoGenerateColumns = False

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.ReadOnly = True
        oDataGridViewTextBoxColumn.Visible = True
        oDataGridViewTextBoxColumn.Name = "Id"
        oDataGridViewTextBoxColumn.HeaderText = "Id"
        oDataGridViewTextBoxColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.ReadOnly = True
        oDataGridViewTextBoxColumn.Visible = True
        oDataGridViewTextBoxColumn.Name = "ServerId"
        oDataGridViewTextBoxColumn.HeaderText = "ServerId"
        oDataGridViewTextBoxColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "Name"
        oDataGridViewTextBoxColumn.HeaderText = "Name"
        oDataGridViewTextBoxColumn.DataPropertyName = "Name"
        oDataGridView.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "Value"
        oDataGridViewTextBoxColumn.HeaderText = "Value"
        oDataGridViewTextBoxColumn.DataPropertyName = "Value"
        oDataGridView.Columns.Add(oDataGridViewTextBoxColumn)

        ' Widths are stored by column index under "ConnectionStrings" plus the index, so Name at
        ' index 2 uses ConnectionStrings2. The column's present width is passed in alongside.
        For nLoop1 As Integer = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nLoop1).Width = CInt(GetUserRegistryValue("UHMI\Editor\ConnectionStrings", "ConnectionStrings" & nLoop1.ToString, oDataGridView.Columns(nLoop1).Width, False))
        Next


    End Sub
    Private Sub LoadData()
        Dim sSQL As String
        Dim oSqlParameter As SqlParameter
        ' Update, delete and insert commands are all set explicitly below, and those are what
        ' Update runs.
        Dim oSqlCommandBuilder As New SqlCommandBuilder(oSqlDataAdapter)

        sSQL = "Update ConnectionStrings Set Name=@Name,Value=@Value Where Id=@Id"

        oSqlDataAdapter.UpdateCommand = New SqlCommand(sSQL,
                                oSqlDataAdapter.SelectCommand.Connection)
        ' Size 0 with a source column means each parameter takes its value from that DataRow
        ' column when Update runs.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Value", SqlDbType.Text, 0, "Value")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete ConnectionStrings Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlCommand(sSQL,
                                oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Insert ConnectionStrings (ServerId,Name,Value)"
        sSQL = sSQL & " Values (@ServerId,@Name,@Value)"
        ' The output @Id gets the new identity, and the adapter copies it into the row's Id
        ' column, so later edits or deletes of that row match the right record.
        sSQL = sSQL & "; Select @Id=SCOPE_IDENTITY();"
        oSqlDataAdapter.InsertCommand = New SqlCommand(sSQL,
                                oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Name", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@Value", SqlDbType.Text, 0, "Value")
        oSqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = ParameterDirection.Output

        ' Binding the filter to the current server means only that server's rows are loaded and
        ' edited.
        oSqlDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerId", gnServerId)
        oSqlDataAdapter.Fill(oDataSet, "ConnectionStrings")
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "ConnectionStrings"
        oDataGridView.DataSource = oBindingSource
    End Sub
#End Region

#Region "Events"
    Private Sub frmConnectionStrings_HandleDestroyed(ByVal sender As Object,
                    ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        For nLoop1 As Integer = 0 To oDataGridView.Columns.Count - 1
            ' Uses the same key names that SetupGrid reads back.
            SetUserRegistryValue("UHMI\Editor\ConnectionStrings", "ConnectionStrings" & nLoop1.ToString, oDataGridView.Columns(nLoop1).Width)
        Next
    End Sub
    Private Sub frmConnectionStrings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetupGrid()
        LoadData()
    End Sub
    Private Sub oDataGridView_DefaultValuesNeeded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' New rows get the current server so their inserts land under it; the column is read-only,
        ' so the user cannot change it.
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub
    Private Sub oBS_ListChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        ' ListChanged can also fire when nothing is left unsaved, so the flag is set only when the
        ' dataset really has changes.
        If oDataSet.HasChanges <> False Then
            bUpdatePending = True
        End If
    End Sub
    Private Sub oDataGridView_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending = True Then
            ' Saving when a row is left sends all of its cell edits in one go. AcceptChanges then
            ' marks the rows unchanged so the same changes are not sent again.
            oSqlDataAdapter.Update(oDataSet, "ConnectionStrings")
            oDataSet.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub
    Private Sub frmConnectionStrings_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the grid's left margin on both sides and a 10-pixel gap below, e.g. form width 800
        ' and grid left 12 give width 776.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = Me.Height - oDataGridView.Top - 10
    End Sub
    Private Sub oDataGridView_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' A deleted row is sent straight away, together with any other pending change in the
        ' dataset, and the flag is cleared.
        oSqlDataAdapter.Update(oDataSet, "ConnectionStrings")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub

#End Region


End Class
