''' <summary>
''' Edits the SimpleRecipeData rows for the current server in a grid whose columns are built at load
''' time from SimpleRecipeElement rows. _Load calls SetupGrid first, which fills oFieldInfo, and
''' only if that succeeded does LoadData use the same oFieldInfo to build the update, delete and
''' insert commands and fill the data set bound through oBindingSource. ListChanged flags pending
''' edits, which are written back when a row is validated or deleted. Column widths are restored
''' from and saved to the user registry by column index.
''' </summary>
Public Class frmRecipeData
    ''' <summary>
    ''' The select is filtered to the current server id, and its connection is reused by every
    ''' command LoadData builds.
    ''' </summary>
    Private oSqlDataAdapter As New SqlClient.SqlDataAdapter("Select * From SimpleRecipeData Where ServerId=" & gnServerId, gsConnectionString)
    Private oDataSet As New DataSet
    ''' <summary>
    ''' Keys are 0, 1, 2… in the order columns were added, so the loops in LoadData and
    ''' _DefaultValuesNeeded follow element SortOrder. Only non-duplicate columns are held.
    ''' </summary>
    Private oFieldInfo As New SortedList(Of Integer, FieldInfo)
    ''' <summary>
    ''' Set only by SetupGrid's Catch; _Load then skips LoadData and disables the grid.
    ''' </summary>
    Private bSetupFailed As Boolean = False

    Public Class FieldInfo
        Public ColumnName As String
        Public DefaultValue As String
    End Class

    Private Sub SetupGrid()
        Dim oColumn As DataGridViewTextBoxColumn
        Dim oDR As SqlClient.SqlDataReader = Nothing
        Dim oFI As FieldInfo
        Dim bGotDuplicate As Boolean

        ' Columns are created by hand so the grid shows only Id, ServerId and the configured
        ' element columns, not every column that SELECT * returns.
        oDataGridView.AutoGenerateColumns = False

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        oDataGridView.Columns.Add(oColumn)

        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = True
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        oDataGridView.Columns.Add(oColumn)

        Try
            ' The SortOrder ordering decides both the grid's column order and the key order in
            ' oFieldInfo.
            oDR = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select * From SimpleRecipeElement Where ServerId = " & gnServerId & " Order By SortOrder", gsConnectionString, 30)

            While oDR.Read()
                oColumn = New DataGridViewTextBoxColumn
                oColumn.Name = FendaToCommon.ADOSupport.GetCleanValue(oDR("DatabaseFieldName"))
                oColumn.HeaderText = FendaToCommon.ADOSupport.GetCleanValue(oDR("Label"))
                oColumn.DataPropertyName = FendaToCommon.ADOSupport.GetCleanValue(oDR("DatabaseFieldName"))

                bGotDuplicate = False
                ' For example, if two elements both name column D3, the first is added and the
                ' second is reported and skipped, so D3 appears once in the grid and once in each
                ' command.
                For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
                    If pair.Value.ColumnName = oColumn.Name Then
                        MsgBox("More than one recipe element is configured to be stored in the same column.  This is a major error.  Tthe duplicate column will NOT be shown here.  The client will continue to run, but since more than one value is updating to the same column in the database, it will not work correctly.  The duplicate column is : " & oColumn.Name & " for element " & oColumn.HeaderText)
                        bGotDuplicate = True
                        Exit For
                    End If
                Next

                If bGotDuplicate = False Then
                    oDataGridView.Columns.Add(oColumn)

                    oFI = New FieldInfo
                    oFI.ColumnName = oColumn.Name
                    oFI.DefaultValue = FendaToCommon.ADOSupport.GetCleanValue(oDR("DefaultValue"))

                    ' Using Count as the key gives unique, ascending keys, because entries are
                    ' never removed.
                    oFieldInfo.Add(oFieldInfo.Count, oFI)
                End If
            End While
        Catch ex As Exception
            FendaToCommon.CommonGlobal.LogToFile(ex.ToString)
            ' Columns added before the failure stay in the grid, but _Load disables it.
            bSetupFailed = True
            MsgBox("The recipe element definitions could not be read.  Recipe data will not be loaded or saved.")
        Finally
            ' The reader is closed on both the success path and the failure path.
            If (oDR IsNot Nothing) Then
                If (oDR.IsClosed = False) Then
                    oDR.Close()
                End If
            End If
        End Try

        ' Widths are keyed by column position, so if the element order or count changes, a saved
        ' width applies to a different column. The current width is passed as the fallback.
        For nIndex = 0 To oDataGridView.Columns.Count - 1
            oDataGridView.Columns(nIndex).Width = FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\RecipeData", "dgvRecipeData" & nIndex, oDataGridView.Columns(nIndex).Width, False)
        Next
    End Sub

    Private Sub LoadData()
        Dim sSQL As String
        Dim sValues As String
        Dim oSqlCommandBuilder As SqlClient.SqlCommandBuilder
        oSqlCommandBuilder = New SqlClient.SqlCommandBuilder(oSqlDataAdapter)

        sSQL = "Update SimpleRecipeData Set "
        Dim sFields As String
        sFields = ""
        For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
            If sFields <> "" Then
                sFields &= ","
            End If
            ' For fields D1 and D2 this gives "D1=@D1,D2=@D2".
            sFields &= pair.Value.ColumnName & "=@" & pair.Value.ColumnName
        Next
        sSQL &= sFields
        sSQL &= " Where Id=@Id"

        oSqlDataAdapter.UpdateCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
            ' Each parameter's source column has the parameter's own name, so the adapter takes
            ' the row's current value. All element values are sent as VarChar.
            oSqlDataAdapter.UpdateCommand.Parameters.Add("@" & pair.Value.ColumnName, SqlDbType.VarChar, 0, pair.Value.ColumnName)
        Next
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        sSQL = "Delete SimpleRecipeData Where Id=@Id"
        oSqlDataAdapter.DeleteCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' Because sFields and sValues start non-empty, a comma is placed before every element
        ' column.
        sFields = "ServerId"
        ' The VALUES list, e.g. "@ServerId,@D1,@D2" to match "ServerId,D1,D2".
        sValues = "@ServerId"
        For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
            If sFields <> "" Then
                sFields &= ","
            End If
            sFields &= pair.Value.ColumnName

            If sValues <> "" Then
                sValues &= ","
            End If
            sValues &= "@" & pair.Value.ColumnName
        Next


        sSQL = "Insert SimpleRecipeData ("
        sSQL &= sFields
        sSQL &= " ) Values ("
        sSQL &= sValues
        ' The new identity is returned through the output @Id, whose source column is Id. The
        ' adapter can copy it into the new row, so later updates and deletes by Id find that row.
        sSQL &= "); Select @Id=SCOPE_IDENTITY();"

        oSqlDataAdapter.InsertCommand = New SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@ServerId", SqlDbType.Int, 0, "ServerId")

        For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
            oSqlDataAdapter.InsertCommand.Parameters.Add("@" & pair.Value.ColumnName, SqlDbType.VarChar, 0, pair.Value.ColumnName)
        Next
        Dim oParameter As SqlClient.SqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oParameter.Direction = ParameterDirection.Output

        ' Fill runs only after all three commands are attached, so the first save already has
        ' them.
        oSqlDataAdapter.Fill(oDataSet, "RecipeData")
        oBindingSource.DataSource = oDataSet
        oBindingSource.DataMember = "RecipeData"

        oDataGridView.DataSource = oBindingSource

    End Sub

    Private Sub _HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        For nIndex = 0 To oDataGridView.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\RecipeData", "dgvRecipeData" & nIndex, oDataGridView.Columns(nIndex).Width)
        Next
    End Sub

    Private Sub _Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        SetupGrid()
        If bSetupFailed = False Then
            LoadData()
        Else
            oDataGridView.Enabled = False
        End If
    End Sub

    Private Sub _DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        ' A new row gets the current server id, so it stays inside this form's select filter.
        e.Row.Cells("ServerId").Value = gnServerId

        For Each pair As KeyValuePair(Of Integer, FieldInfo) In oFieldInfo
            ' The D1 column gets the literal "Recipe Name" in place of its configured default.
            If (pair.Value.ColumnName = "D1") Then
                e.Row.Cells(pair.Value.ColumnName).Value = "Recipe Name"
            Else
                e.Row.Cells(pair.Value.ColumnName).Value = pair.Value.DefaultValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set by ListChanged and cleared after each write, so RowValidated saves only when something
    ''' changed.
    ''' </summary>
    Private bUpdatePending As Boolean = False

    Private Sub oBS_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        ' The HasChanges check keeps list changes with no pending edit, such as those after
        ' AcceptChanges, from forcing a save.
        If oDataSet.HasChanges() = True Then
            bUpdatePending = True
        End If
    End Sub

    Private Sub _RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        If bUpdatePending = True Then
            Dim nFirstRow As Integer
            ' The scroll position is kept because Update and AcceptChanges can scroll the grid; it
            ' is restored below if it moved.
            nFirstRow = oDataGridView.FirstDisplayedScrollingRowIndex

            ' Update sends every pending insert, update and delete in the table, not only the row
            ' just validated.
            oSqlDataAdapter.Update(oDataSet, "RecipeData")
            oDataSet.AcceptChanges()
            bUpdatePending = False

            If oDataGridView.FirstDisplayedScrollingRowIndex <> nFirstRow Then
                oDataGridView.FirstDisplayedScrollingRowIndex = nFirstRow
            End If
        End If
    End Sub

    Private Sub _Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' This keeps the right margin equal to the left one, and leaves 10 pixels below the grid.
        oDataGridView.Width = Width - 2 * oDataGridView.Left
        oDataGridView.Height = Height - (oDataGridView.Top) - 10
    End Sub

    Private Sub _UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        ' A deletion is written at once rather than waiting for a row to be validated, and the
        ' pending flag is cleared because this Update also sent any other edits.
        oSqlDataAdapter.Update(oDataSet, "RecipeData")
        oDataSet.AcceptChanges()
        bUpdatePending = False
    End Sub
End Class
