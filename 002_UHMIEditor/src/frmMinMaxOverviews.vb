' Provides an editor for two linked SQL Server tables: overview screens and the items shown on
' each screen, limited to the current server. Each table is filled by its own SqlDataAdapter into
' a DataSet and shown through a BindingSource in a grid. _Load must create both adapters before
' LoadScreens and LoadItems, because those build their commands from each adapter's select command
' and connection. Choosing a screen row filters the items grid to that screen's Id. Edits raise
' ListChanged, which sets a pending flag, and RowValidated writes the pending changes back. Column
' widths and the splitter position are restored from the user registry on load and saved when the
' window handle is destroyed.
#Region " Imports "

Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports FendaToCommon.RegistryFunctions

#End Region

Public Class frmMinMaxOverviews

#Region " Private Variables "

    ''' <summary>
    ''' The query text is built once, when the form is created, from the value gnServerId has at
    ''' that moment. Ordering by SortOrder sets only the initial row order of the filled table.
    ''' </summary>
    Private sScreenQuery As String = "Select * From MinMaxOverviewScreens Where ServerId=" & gnServerId & " Order By SortOrder"
    ''' <summary>
    ''' Left as Nothing until _Load creates it with the connection string, so nothing may use it
    ''' before the form loads.
    ''' </summary>
    Private oSqlDataAdapterScreens As SqlDataAdapter
    Private dsScreens As New DataSet

    Private sItemsQuery As String = "Select * From MinMaxOverviewScreenItems Where ServerId=" & gnServerId & " Order By SortOrder"
    ''' <summary>
    ''' _Load replaces this instance with one built from sItemsQuery, so this initial empty adapter
    ''' is never used for data.
    ''' </summary>
    Private oSqlDataAdapterItems As New SqlDataAdapter
    Private dsItems As New DataSet

    ''' <summary>
    ''' Id of the screen whose items are shown. It keeps -1 until a saved screen row is entered or
    ''' selected. It is both the items filter value and the MinMaxOverviewScreenId given to new item
    ''' rows, so an item added before any screen is chosen gets -1.
    ''' </summary>
    Private nCurrentScreen As Integer = -1

    ''' <summary>
    ''' The ListChanged handlers set these flags only when their DataSet really holds changes, and
    ''' the RowValidated handlers clear them after writing. Edits are therefore saved once per
    ''' validated row, not once per cell.
    ''' </summary>
    Private bScreensUpdatePending As Boolean = False
    Private bItemsUpdatePending As Boolean = False

#End Region

#Region " Form Overrides "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each width is stored under the grid name plus the column index, for example "dgvItems3".
    ''' Adding, removing or reordering columns in the Setup routines therefore shifts which saved
    ''' width each column gets.
    ''' </summary>
    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed

        Dim nIndex As Integer

        For nIndex = 0 To dgvScreens.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "dgvScreens" & nIndex, dgvScreens.Columns(nIndex).Width)
        Next nIndex

        For nIndex = 0 To dgvItems.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "dgvItems" & nIndex, dgvItems.Columns(nIndex).Width)
        Next nIndex

        ' The splitter is saved as a fraction of the container height, so it scales when the form
        ' opens at a different size. For example, distance 150 with height 600 stores 0.25. The
        ' guard skips the save when the height is zero and the division would give no usable
        ' value.
        If SplitContainer1.Height > 0 Then
            SetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "SplitterDistance", CDbl(SplitContainer1.SplitterDistance) / CDbl(SplitContainer1.Height))
        End If

    End Sub

    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs before any adapter is built or filled.
        UpdateMinMaxOverviewDatabase()

        ' Turns the saved fraction back into pixels. For example, 0.25 with a height of 800 gives
        ' 200. If nothing is saved, the default is the designer's own ratio, so the splitter stays
        ' where it is.
        SplitContainer1.SplitterDistance = CInt(SplitContainer1.Height * GetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "SplitterDistance", CDbl(SplitContainer1.SplitterDistance) / CDbl(SplitContainer1.Height), False))

        oSqlDataAdapterScreens = New SqlDataAdapter(sScreenQuery, gsConnectionString)
        oSqlDataAdapterItems = New SqlDataAdapter(sItemsQuery, gsConnectionString)

        ' Each grid's columns are added before it is bound, and AutoGenerateColumns is off, so the
        ' grid shows only the columns defined here.
        SetupScreensGrid()
        LoadScreens()

        SetupItemsGrid()
        LoadItems()

    End Sub

#End Region

#Region " dgvScreens "

#Region " Screens Helper Routines "

    Private Sub SetupScreensGrid()

        ' With automatic columns off, only the four columns below are shown. Data columns outside
        ' this set still exist in the table but are not displayed.
        dgvScreens.AutoGenerateColumns = False

        Dim tbTextBoxColumn As DataGridViewTextBoxColumn

        'Add the Id field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        ' Id and ServerId are hidden and read-only but still bound. The selection handlers read
        ' Cells("Id"), and DefaultValuesNeeded writes Cells("ServerId").
        With tbTextBoxColumn
            .ReadOnly = True
            .Visible = False
            .Name = "Id"
            .HeaderText = "Id"
            .DataPropertyName = "Id"
        End With
        dgvScreens.Columns.Add(tbTextBoxColumn)

        'Add the ServerId field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .ReadOnly = True
            .Visible = False
            .Name = "ServerId"
            .HeaderText = "ServerId"
            .DataPropertyName = "ServerId"
        End With
        dgvScreens.Columns.Add(tbTextBoxColumn)

        'Add the Name field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "Name"
            .HeaderText = "Name"
            .DataPropertyName = "Name"
        End With
        dgvScreens.Columns.Add(tbTextBoxColumn)

        'Add the SortOrder field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            ' A Double value type matches the Float parameter used when this column is inserted,
            ' so the grid parses typed text as a number.
            .ValueType = GetType(System.Double)
            .Name = "SortOrder"
            .HeaderText = "SortOrder"
            .DataPropertyName = "SortOrder"
        End With
        dgvScreens.Columns.Add(tbTextBoxColumn)

        For nIndex As Integer = 0 To dgvScreens.Columns.Count - 1
            ' The current width is passed as the default, so a column with no saved entry keeps
            ' its designer width.
            dgvScreens.Columns(nIndex).Width = CInt(GetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "dgvScreens" & nIndex, dgvScreens.Columns(nIndex).Width, False))
        Next nIndex

    End Sub

    Private Sub LoadScreens()

        ' The command builder derives the UPDATE and DELETE statements from the select query. The
        ' INSERT is replaced with a hand-written one that also returns the new identity value.
        Dim oSqlCommandBuilder As New SqlCommandBuilder(oSqlDataAdapterScreens)
        oSqlDataAdapterScreens.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand
        oSqlDataAdapterScreens.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand
        ' SCOPE_IDENTITY is read into the output parameter @Id, which maps to the Id column. After
        ' Update, a newly added screen row therefore holds its database Id. The selection handlers
        ' and new items need that Id as the screen key.
        oSqlDataAdapterScreens.InsertCommand = New SqlCommand("INSERT INTO [MinMaxOverviewScreens] ([Name], [ServerId], [SortOrder]) VALUES (@p1, @p2, @p3); " & _
                                                    "Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterScreens.SelectCommand.Connection)

        ' Each parameter takes its value from the named DataTable column of the row being
        ' inserted. Size 0 lets the provider size it from the value.
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.Float, 0, "SortOrder")
        Dim parm As SqlParameter = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        parm.Direction = ParameterDirection.Output

        ' Fill creates the "Screens" table inside dsScreens. The BindingSource below refers to it
        ' by that name.
        oSqlDataAdapterScreens.Fill(dsScreens, "Screens")

        oBSScreens.DataSource = dsScreens
        oBSScreens.DataMember = "Screens"

        dgvScreens.DataSource = oBSScreens

    End Sub

#End Region

    Private Sub dgvScreens_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.CellEnter

        ' A row added but not yet written has a DBNull Id. Entering it leaves both the current
        ' screen and the items filter as they were. Otherwise, for example, Id 7 gives the filter
        ' "[MinMaxOverviewScreenId]=7".
        If Not IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) Then
            nCurrentScreen = CInt(dgvScreens.Rows(e.RowIndex).Cells("Id").Value)
            oBSItems.Filter = "[MinMaxOverviewScreenId]=" & nCurrentScreen
        End If

    End Sub

    Private Sub dgvItems_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvItems.CellEnter

    End Sub

    Private Sub dgvScreens_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded

        ' Stamps the current server on new screens. The INSERT then stores it as @p2, and the row
        ' matches the ServerId filter of sScreenQuery on the next load.
        e.Row.Cells("ServerId").Value = gnServerId

    End Sub

    Private Sub dgvItems_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvItems.DefaultValuesNeeded

        ' Links the new item to the screen currently used as the items filter, so it stays visible
        ' after entry.
        e.Row.Cells("MinMaxOverviewScreenId").Value = nCurrentScreen
        e.Row.Cells("ServerId").Value = gnServerId

    End Sub

    Private Sub dgvScreens_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvScreens.SelectionChanged

        ' A nonzero count converts to True, so this runs only when at least one row is selected.
        ' The same rule as CellEnter then applies to the first selected row.
        If dgvScreens.SelectedRows.Count Then

            If Not IsDBNull(dgvScreens.SelectedRows(0).Cells("Id").Value) Then
                nCurrentScreen = CInt(dgvScreens.SelectedRows(0).Cells("Id").Value)
                oBSItems.Filter = "[MinMaxOverviewScreenId]=" & nCurrentScreen
            End If

        End If

    End Sub

    Private Sub oBSScreens_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged

        ' ListChanged also fires for navigation, sorting and filter changes. HasChanges limits the
        ' flag to real inserts, edits or deletes.
        If dsScreens.HasChanges Then bScreensUpdatePending = True

    End Sub

    Private Sub dgvScreens_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.RowValidated

        If bScreensUpdatePending Then

            ' Update sends every added, modified and deleted row in the table in one call.
            ' AcceptChanges then marks all rows unchanged, so later calls do not send them again.
            oSqlDataAdapterScreens.Update(dsScreens, "Screens")
            dsScreens.AcceptChanges()
            bScreensUpdatePending = False

        End If

    End Sub

    Private Sub dgvScreens_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError

    End Sub

    ''' <summary>
    ''' Marks this screen's items deleted in dsItems as well and writes them to the database before
    ''' the screen row is removed.
    ''' </summary>
    Private Sub dgvScreens_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles dgvScreens.UserDeletingRow

        Try

            ' CInt throws on a DBNull Id, for example a screen that was never saved. The Catch
            ' below then ends the method without touching any items.
            Dim nId As Integer = CInt(e.Row.Cells("Id").Value)

            ' The whole Items table is scanned, not the filtered BindingSource, so items hidden by
            ' the filter are found too. CurrentRows skips rows already marked deleted, which
            ' cannot be deleted again.
            For Each oDataRow As DataRow In dsItems.Tables("Items").Select("", "", DataViewRowState.CurrentRows)
                ' The column is looked up as "MinMaxOverviewScreenID". DataRow column lookup
                ' accepts this different letter case because no other column name differs only by
                ' case.
                If Not IsDBNull(oDataRow("MinMaxOverviewScreenID")) AndAlso oDataRow("MinMaxOverviewScreenID") = nId Then
                    oDataRow.Delete()
                End If
            Next oDataRow
            ' The items are written before the screen row is removed. The screen deletion itself
            ' is saved later, through RowValidated.
            oSqlDataAdapterItems.Update(dsItems, "Items")
            dsItems.AcceptChanges()
            bItemsUpdatePending = False

        Catch exc As Exception

        End Try

    End Sub

#End Region

#Region " dgvItems "

#Region " Items Helper Routines "

    Private Sub SetupItemsGrid()

        ' As with the screens grid, only the columns added below are displayed.
        dgvItems.AutoGenerateColumns = False

        Dim tbTextBoxColumn As DataGridViewTextBoxColumn
        Dim tbCheckboxColumn As DataGridViewCheckBoxColumn
        Dim tbColorStringColumn As DataGridViewColorStringColumn

        'Add the Id field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        ' The hidden Id, MinMaxOverviewScreenId and ServerId columns stay bound. The CellEnter
        ' filter works on the MinMaxOverviewScreenId data field, and DefaultValuesNeeded fills the
        ' two key cells by column name.
        With tbTextBoxColumn
            .ReadOnly = True
            .Visible = False
            .Name = "Id"
            .HeaderText = "Id"
            .DataPropertyName = "Id"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MinMaxOverviewScreenId field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .ReadOnly = True
            .Visible = False
            .Name = "MinMaxOverviewScreenId"
            .HeaderText = "MinMaxOverviewScreenId"
            .DataPropertyName = "MinMaxOverviewScreenId"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the ServerId field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .ReadOnly = True
            .Visible = False
            .Name = "ServerId"
            .HeaderText = "ServerId"
            .DataPropertyName = "ServerId"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the Title field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "Title"
            .HeaderText = "Title"
            .DataPropertyName = "Title"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MinValue field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        ' The limit values use plain text columns, and the INSERT sends them as VarChar, so the
        ' grid applies no numeric parsing to them.
        With tbTextBoxColumn
            .Name = "MinValue"
            .HeaderText = "MinValue"
            .DataPropertyName = "MinValue"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MinLabel field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "MinLabel"
            .HeaderText = "MinLabel"
            .DataPropertyName = "MinLabel"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the LowValue field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "LowValue"
            .HeaderText = "LowValue"
            .DataPropertyName = "LowValue"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the LowLabel field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "LowLabel"
            .HeaderText = "LowLabel"
            .DataPropertyName = "LowLabel"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the HighValue field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "HighValue"
            .HeaderText = "HighValue"
            .DataPropertyName = "HighValue"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the HighLabel field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "HighLabel"
            .HeaderText = "HighLabel"
            .DataPropertyName = "HighLabel"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MaxValue field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "MaxValue"
            .HeaderText = "MaxValue"
            .DataPropertyName = "MaxValue"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MaxLabel field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "MaxLabel"
            .HeaderText = "MaxLabel"
            .DataPropertyName = "MaxLabel"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the Expression field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "Expression"
            .HeaderText = "Expression"
            .DataPropertyName = "Expression"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the FormatString field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "FormatString"
            .HeaderText = "FormatString"
            .DataPropertyName = "FormatString"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the ShowCaption field
        tbCheckboxColumn = New DataGridViewCheckBoxColumn()
        ' The bound field is written as a Bit. Unchecked maps to 0 and checked to 1. The
        ' indeterminate state also maps to 1, so it is stored as checked.
        With tbCheckboxColumn
            .SortMode = DataGridViewColumnSortMode.Automatic
            .FalseValue = 0
            .TrueValue = 1
            .IndeterminateValue = 1
            .HeaderText = "ShowCaption"
            .Name = "ShowCaption"
            .DataPropertyName = "ShowCaption"
        End With
        dgvItems.Columns.Add(tbCheckboxColumn)

        'Add the InRangeCaption field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "InRangeCaption"
            .HeaderText = "InRangeCaption"
            .DataPropertyName = "InRangeCaption"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the InRangeForeColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        ' Color columns carry string values, matching the VarChar parameters they are inserted
        ' with.
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "InRangeForeColor"
            .HeaderText = "InRangeForeColor"
            .DataPropertyName = "InRangeForeColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the InRangeBackColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "InRangeBackColor"
            .HeaderText = "InRangeBackColor"
            .DataPropertyName = "InRangeBackColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the MidRangeCaption field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "MidRangeCaption"
            .HeaderText = "MidRangeCaption"
            .DataPropertyName = "MidRangeCaption"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the MidRangeForeColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "MidRangeForeColor"
            .HeaderText = "MidRangeForeColor"
            .DataPropertyName = "MidRangeForeColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the MidRangeBackColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "MidRangeBackColor"
            .HeaderText = "MidRangeBackColor"
            .DataPropertyName = "MidRangeBackColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the OutRangeCaption field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            .Name = "OutRangeCaption"
            .HeaderText = "OutRangeCaption"
            .DataPropertyName = "OutRangeCaption"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        'Add the OutRangeForeColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "OutRangeForeColor"
            .HeaderText = "OutRangeForeColor"
            .DataPropertyName = "OutRangeForeColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the OutRangeBackColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "OutRangeBackColor"
            .HeaderText = "OutRangeBackColor"
            .DataPropertyName = "OutRangeBackColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the MinMaxLowHighBackgroundColor field
        tbColorStringColumn = New DataGridViewColorStringColumn()
        With tbColorStringColumn
            .ValueType = GetType(System.String)
            .Name = "MinMaxLowHighBackgroundColor"
            .HeaderText = "MinMaxLowHighBackgroundColor"
            .DataPropertyName = "MinMaxLowHighBackgroundColor"
        End With
        dgvItems.Columns.Add(tbColorStringColumn)

        'Add the SortOrder field
        tbTextBoxColumn = New DataGridViewTextBoxColumn()
        With tbTextBoxColumn
            ' A Double value type matches the Float parameter @p17 used for SortOrder in the
            ' INSERT.
            .ValueType = GetType(System.Double)
            .Name = "SortOrder"
            .HeaderText = "SortOrder"
            .DataPropertyName = "SortOrder"
        End With
        dgvItems.Columns.Add(tbTextBoxColumn)

        ' Widths are keyed by column position, as in SetupScreensGrid, so the order of the Add
        ' calls above fixes which saved width each column gets.
        For nIndex As Integer = 0 To dgvItems.Columns.Count - 1
            dgvItems.Columns(nIndex).Width = CInt(GetUserRegistryValue("UHMI\Editor\MinMaxOverviews", "dgvItems" & nIndex, dgvItems.Columns(nIndex).Width, False))
        Next nIndex

    End Sub

    Private Sub LoadItems()

        Dim oSqlCommandBuilder As New SqlCommandBuilder(oSqlDataAdapterItems)
        oSqlDataAdapterItems.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand
        oSqlDataAdapterItems.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand
        ' The INSERT lists 25 columns but not Id, which SCOPE_IDENTITY returns through @Id. The
        ' parameters below are matched to this list by position, @p1 to the first column through
        ' @p25 to the last. A new field therefore needs a column name, a VALUES placeholder, a
        ' parameter and a grid column.
        oSqlDataAdapterItems.InsertCommand = New SqlCommand("INSERT INTO [MinMaxOverviewScreenItems] ([MinMaxOverviewScreenId], [ServerId], [Title], [MinValue], [MinLabel], [MaxValue], [MaxLabel], [Expression], [FormatString], [ShowCaption], [InRangeCaption], [InRangeForeColor], [InRangeBackColor], [OutRangeCaption], [OutRangeForeColor], [OutRangeBackColor], [SortOrder], [LowValue], [LowLabel], [HighValue], [HighLabel], [MidRangeCaption], [MidRangeForeColor], [MidRangeBackColor], [MinMaxLowHighBackgroundColor]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25); " & _
                                                   "Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterItems.SelectCommand.Connection)
        ' Each parameter reads the named column of the row being inserted. The SqlDbType sets how
        ' the value is sent, for example Int for the key fields and VarChar for text and colors.
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "MinMaxOverviewScreenId")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Title")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "MinValue")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "MinLabel")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "MaxValue")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "MaxLabel")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "Expression")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "FormatString")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p10", SqlDbType.Bit, 0, "ShowCaption")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "InRangeCaption")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p12", SqlDbType.VarChar, 0, "InRangeForeColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p13", SqlDbType.VarChar, 0, "InRangeBackColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p14", SqlDbType.VarChar, 0, "OutRangeCaption")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p15", SqlDbType.VarChar, 0, "OutRangeForeColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p16", SqlDbType.VarChar, 0, "OutRangeBackColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p17", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p18", SqlDbType.VarChar, 0, "LowValue")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p19", SqlDbType.VarChar, 0, "LowLabel")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p20", SqlDbType.VarChar, 0, "HighValue")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p21", SqlDbType.VarChar, 0, "HighLabel")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p22", SqlDbType.VarChar, 0, "MidRangeCaption")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p23", SqlDbType.VarChar, 0, "MidRangeForeColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p24", SqlDbType.VarChar, 0, "MidRangeBackColor")
        oSqlDataAdapterItems.InsertCommand.Parameters.Add("@p25", SqlDbType.VarChar, 0, "MinMaxLowHighBackgroundColor")
        ' The output parameter writes the new identity back into the row's Id. A newly added item
        ' can then be updated or deleted by key without reloading.
        Dim parm As SqlParameter = oSqlDataAdapterItems.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        parm.Direction = ParameterDirection.Output

        ' Fill creates the "Items" table in dsItems, and the items grid binds to it by that name.
        ' Items for all screens of this server are loaded, and the filter narrows what is shown.
        oSqlDataAdapterItems.Fill(dsItems, "Items")

        oBSItems.DataSource = dsItems
        oBSItems.DataMember = "Items"

        dgvItems.DataSource = oBSItems

    End Sub

#End Region

    Private Sub oBSItems_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSItems.ListChanged

        ' Also fires when a screen selection changes oBSItems.Filter. The HasChanges test keeps
        ' those resets from marking a save as pending.
        If dsItems.HasChanges Then bItemsUpdatePending = True

    End Sub

    Private Sub dgvItems_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvItems.RowValidated

        'Note: This code causes the FirstDisplayedScrollingRowIndex change. You must capture it before and check for a change and fix it after the action has been performed.
        Dim nFirstDisplayedScrollingRowIndex As Integer = dgvItems.FirstDisplayedScrollingRowIndex

        If bItemsUpdatePending Then

            ' Writes all pending item changes in one batch and then accepts them, the same way
            ' screens are saved.
            oSqlDataAdapterItems.Update(dsItems, "Items")
            dsItems.AcceptChanges()
            bItemsUpdatePending = False

            ' The scroll position is restored only when the save actually moved it.
            If dgvItems.FirstDisplayedScrollingRowIndex <> nFirstDisplayedScrollingRowIndex Then
                dgvItems.FirstDisplayedScrollingRowIndex = nFirstDisplayedScrollingRowIndex
            End If

        End If

    End Sub

    Private Sub dgvItems_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvItems.DataError

    End Sub

#End Region

End Class
