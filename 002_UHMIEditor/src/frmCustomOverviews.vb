' Lets the user edit the custom overview screens stored for the current server in a data grid, and
' writes the changes back to the database. On load, the adapter is built from the filtered query,
' then the grid columns are defined and the table is filled and bound through the binding source.
' Edits only set a pending flag when the binding source reports changes. The actual database write
' happens when a row finishes validation. Column widths are read from the user registry at setup
' and written back when the form's handle is destroyed.
Imports FendaToCommon
Imports System.Data.SqlClient
Public Class frmCustomOverviews
    ''' <summary>
    ''' This is evaluated when the form is constructed, so the grid only shows rows for the server
    ''' id set at that moment, ordered by SortOrder.
    ''' </summary>
    Private sScreenQuery As String = "Select * From CustomOverviewScreens Where ServerId=" & UHMIEditorGlobal.gnServerId & " Order By SortOrder"
    Private oSqlDataAdapterScreens As SqlDataAdapter
    Private dsScreens As New DataSet
    ''' <summary>
    ''' Holds the Id of the last entered or selected saved row, and stays -1 until one has been
    ''' visited.
    ''' </summary>
    Private nCurrentScreen As Integer = -1
    Private bScreensUpdatePending As Boolean = False

    Private Sub SetupScreensGrid()

        dgvScreens.AutoGenerateColumns = False

        Dim IdColumn As New DataGridViewTextBoxColumn
        IdColumn.ReadOnly = True
        IdColumn.Visible = False
        IdColumn.Name = "Id"
        IdColumn.HeaderText = "Id"
        IdColumn.DataPropertyName = "Id"
        dgvScreens.Columns.Add(IdColumn)

        Dim ServerIdColumn As New DataGridViewTextBoxColumn
        ServerIdColumn.ReadOnly = True
        ServerIdColumn.Visible = False
        ServerIdColumn.Name = "ServerId"
        ServerIdColumn.HeaderText = "ServerId"
        ServerIdColumn.DataPropertyName = "ServerId"
        dgvScreens.Columns.Add(ServerIdColumn)

        Dim NameColumn As New DataGridViewTextBoxColumn
        NameColumn.Name = "Name"
        NameColumn.HeaderText = "Name"
        NameColumn.DataPropertyName = "Name"
        dgvScreens.Columns.Add(NameColumn)

        Dim AssemblyColumn As New DataGridViewTextBoxColumn
        AssemblyColumn.Name = "Assembly"
        AssemblyColumn.HeaderText = "Assembly"
        AssemblyColumn.DataPropertyName = "Assembly"
        dgvScreens.Columns.Add(AssemblyColumn)

        Dim ModuleColumn As New DataGridViewTextBoxColumn
        ModuleColumn.Name = "Module"
        ModuleColumn.HeaderText = "Module"
        ModuleColumn.DataPropertyName = "Module"
        dgvScreens.Columns.Add(ModuleColumn)

        Dim RoutineColumn As New DataGridViewTextBoxColumn
        RoutineColumn.Name = "Routine"
        RoutineColumn.HeaderText = "Routine"
        RoutineColumn.DataPropertyName = "Routine"
        dgvScreens.Columns.Add(RoutineColumn)

        Dim SortOrderColumn As New DataGridViewTextBoxColumn
        SortOrderColumn.ValueType = GetType(Double)
        SortOrderColumn.Name = "SortOrder"
        SortOrderColumn.HeaderText = "SortOrder"
        SortOrderColumn.DataPropertyName = "SortOrder"
        dgvScreens.Columns.Add(SortOrderColumn)

        ' Restore the saved column widths
        For Index = 0 To dgvScreens.Columns.Count - 1
            ' The registry value name is the column's position, so it depends on the order in
            ' which the columns are added above. The current width is used as the default when
            ' nothing has been saved yet.
            dgvScreens.Columns(Index).Width = RegistryFunctions.GetUserRegistryValue("UHMI\Editor\CustomOverviewScreens", "dgvScreens" & Index, dgvScreens.Columns(Index).Width, False)
        Next

    End Sub
    Private Sub LoadScreens()

        ' The command builder derives the update and delete statements from the select command.
        ' The insert is written by hand so that SCOPE_IDENTITY comes back through the output @Id
        ' parameter into the row's Id column.
        Dim oSqlCommandBuilder As New SqlCommandBuilder(oSqlDataAdapterScreens)
        oSqlDataAdapterScreens.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
        oSqlDataAdapterScreens.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()

        oSqlDataAdapterScreens.InsertCommand = New SqlCommand("INSERT INTO [CustomOverviewScreens] ([Name], [ServerId], [Assembly], [Module], [Routine], [SortOrder]) VALUES (@p1,@p2,@p3,@p4,@p5,@p6); Select @Id=SCOPE_IDENTITY();",
                            oSqlDataAdapterScreens.SelectCommand.Connection)
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Assembly")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Module")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Routine")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p6", SqlDbType.Float, 0, "SortOrder")
        With oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            .Direction = ParameterDirection.Output
        End With
        ' Filling happens after all commands are set, and it names the table "Screens", which the
        ' binding and Update calls depend on.
        oSqlDataAdapterScreens.Fill(dsScreens, "Screens")

        oBSScreens.DataSource = dsScreens
        oBSScreens.DataMember = "Screens"
        dgvScreens.DataSource = oBSScreens

    End Sub

    Private Sub frmCustomOverviews_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

        For Index = 0 To dgvScreens.Columns.Count - 1
            ' Writes under the same key and index-based names that SetupScreensGrid reads, so the
            ' widths are restored the next time the form opens.
            RegistryFunctions.SetUserRegistryValue("UHMI\Editor\CustomOverviewScreens", "dgvScreens" & Index, dgvScreens.Columns(Index).Width)
        Next

    End Sub

    Private Sub frmCustomOverviews_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        UHMIEditorGlobal.UpdateCustomOverviewsDatabase()

        ' The adapter has to exist before LoadScreens, which builds its commands from this select
        ' command and its connection.
        oSqlDataAdapterScreens = New SqlDataAdapter(sScreenQuery, UHMIEditorGlobal.gsConnectionString)

        ' The columns are defined before binding, because AutoGenerateColumns is off and the grid
        ' would otherwise show no columns.
        SetupScreensGrid()
        LoadScreens()

    End Sub

    Private Sub dgvScreens_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.CellEnter

        ' A newly added row has a DBNull Id until it is saved, and in that case the previous
        ' nCurrentScreen is kept.
        If IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) = False Then
            nCurrentScreen = dgvScreens.Rows(e.RowIndex).Cells("Id").Value
        End If

    End Sub
    Private Sub dgvScreens_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded

        ' Pre-filling ServerId lets the insert store the current server, which the screen query
        ' later filters on.
        e.Row.Cells("ServerId").Value = UHMIEditorGlobal.gnServerId

    End Sub

    Private Sub dgvScreens_SelectionChanged(sender As Object, e As EventArgs) Handles dgvScreens.SelectionChanged

        If dgvScreens.SelectedRows.Count <> 0 Then
            If IsDBNull(dgvScreens.SelectedRows(0).Cells("Id").Value) = False Then
                nCurrentScreen = dgvScreens.SelectedRows(0).Cells("Id").Value
            End If
        End If

    End Sub

    Private Sub oBSScreens_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged

        ' Do not try to update the database here unless absolutely necessary, as not doing so will improve performance.

        If dsScreens.HasChanges Then
            ' The flag only defers the write, so several cell edits in one row go to the database
            ' in a single Update.
            bScreensUpdatePending = True
        End If

    End Sub

    Private Sub dgvScreens_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.RowValidated

        If bScreensUpdatePending Then
            ' Update sends the inserts, updates and deletes, then AcceptChanges marks the rows
            ' unchanged so they are not sent again.
            oSqlDataAdapterScreens.Update(dsScreens, "Screens")
            dsScreens.AcceptChanges()
            bScreensUpdatePending = False
        End If

    End Sub

    ''' <summary>
    ''' Handling this event with an empty body keeps the grid from showing its default error dialog,
    ''' for example when non-numeric text is typed into SortOrder.
    ''' </summary>
    Private Sub dgvScreens_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError

    End Sub

End Class
