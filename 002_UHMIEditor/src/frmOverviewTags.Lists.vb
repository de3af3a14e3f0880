' Loads the Statuses and Columns tables into the form's datasets and prepares their adapters to
' save edits. Statuses get generated update and delete commands and a hand-written insert whose
' column list depends on the sectional-control flag. They are then filled, bound through one
' binding source to two grids and sorted by Index. Columns get only a generated update command
' before filling. LoadStatuses reads the sectional-control flag, so that flag must be set before
' it runs.
Imports System.Data.SqlClient
Imports FendaTo.Common

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Statuses"

    Private Sub LoadStatuses()
        ' The builder derives its statements from the adapter's SelectCommand, so that query must
        ' return a key column.
        Dim oSqlCommandBuilder As SqlCommandBuilder = New SqlCommandBuilder(Me.oSqlDataAdapterStatuses)
        oSqlDataAdapterStatuses.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
        oSqlDataAdapterStatuses.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()
        If Me.m_bIncludesSectionalControl Then
            ' SCOPE_IDENTITY returns the new row's identity through the output parameter @Id, and
            ' the adapter copies it into the row's Id column after each insert. This branch also
            ' inserts OtherId, so every later placeholder shifts by one: Index is @p5 here but @p4
            ' in the other branch.
            oSqlDataAdapterStatuses.InsertCommand = New SqlCommand("INSERT INTO [OverviewStatuses] ([ServerId], [ColumnId], [SectionId], [OtherId], [Index], [Caption], [ForegroundColor], [BackgroundColor], [Expression], [Else]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10); Select @Id=SCOPE_IDENTITY();", Me.oSqlDataAdapterStatuses.SelectCommand.Connection)
            ' Size 0 with a source column name makes each parameter take its value from the
            ' same-named column of the row being inserted.
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ColumnId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "SectionId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "OtherId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p5", SqlDbType.Int, 0, "Index")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "Caption")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "ForegroundColor")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "BackgroundColor")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "Expression")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p10", SqlDbType.Bit, 0, "Else")
            With oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                .Direction = ParameterDirection.Output
            End With
        Else
            oSqlDataAdapterStatuses.InsertCommand = New SqlCommand("INSERT INTO [OverviewStatuses] ([ServerId], [ColumnId], [SectionId], [Index], [Caption], [ForegroundColor], [BackgroundColor], [Expression], [Else]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9); Select @Id=SCOPE_IDENTITY();", Me.oSqlDataAdapterStatuses.SelectCommand.Connection)
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ColumnId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "SectionId")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "Index")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Caption")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "ForegroundColor")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "BackgroundColor")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "Expression")
            oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@p9", SqlDbType.Bit, 0, "Else")
            With oSqlDataAdapterStatuses.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                .Direction = ParameterDirection.Output
            End With
        End If

        oSqlDataAdapterStatuses.Fill(dsStatuses, "Statuses")
        oBSStatuses.DataSource = dsStatuses
        oBSStatuses.DataMember = "Statuses"
        dgvStatuses.DataSource = oBSStatuses
        ' Both grids share one binding source, so they show the same rows and current position.
        ' The Sort set next reorders both grids: Index values 3, 1, 2 display as 1, 2, 3.
        dgvSCFeedbacks.DataSource = oBSStatuses
        oBSStatuses.Sort = "Index Asc"

    End Sub

#End Region

#Region "Columns"

    Private Sub LoadColumns()
        Dim oSqlCommandBuilder As SqlCommandBuilder = New SqlCommandBuilder(Me.oSqlDataAdapterColumns)
        ' This is the only command prepared for the Columns adapter before the Columns table of
        ' dsColumns is filled.
        oSqlDataAdapterColumns.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()

        oSqlDataAdapterColumns.Fill(dsColumns, "Columns")
    End Sub

#End Region

End Class
