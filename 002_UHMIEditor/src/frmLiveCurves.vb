' Edits three linked SQL Server tables in three stacked grids: screens for the current server,
' live curves belonging to a screen, and references belonging to a live curve. On load it first
' creates any missing tables and later-added columns. Then, for each table in turn, it builds the
' grid's columns, fills a DataSet through its SqlDataAdapter and binds the grid through a
' BindingSource. Entering a row in an upper grid sets the Filter of the BindingSource below it, so
' each child grid shows only rows whose foreign key matches the selected parent Id. Edits are
' flagged by ListChanged and written to the database on RowValidated, and column widths are saved
' when the window handle is destroyed and restored on the next load.
Imports FendaToCommon
Imports FendaToCommon.RegistryFunctions
Imports FendaToCommon.ADOSupport
Imports System.Data.SqlClient
Public Class frmLiveCurves
    ''' <summary>
    ''' The ServerId value is concatenated into the query text when the form object is constructed,
    ''' so only screens of the server that gnServerId names at that moment are loaded. Rows added
    ''' later get ServerId from dgvScreens_DefaultValuesNeeded, so they match this filter on the
    ''' next load.
    ''' </summary>
    Dim oSqlDataAdapterScreens As New SqlDataAdapter("Select * From LiveCurveScreens Where ServerId=" & CStr(gnServerId) & " Order By SortOrder", gsConnectionString)
    Dim dsScreens As New DataSet
    ''' <summary>
    ''' All live curves are loaded regardless of screen. The per-screen view comes only from the
    ''' Filter that dgvScreens_CellEnter sets on oBSLiveCurves, so Update can write rows that are
    ''' currently filtered out of view.
    ''' </summary>
    Dim oSqlDataAdapterLiveCurves As New SqlDataAdapter("Select * From LiveCurves Order By SortOrder", gsConnectionString)
    Dim dsLiveCurves As New DataSet
    ''' <summary>
    ''' Like the live curves adapter, this loads every reference and relies on the
    ''' oBSLiveCurveReferences filter set in the two CellEnter handlers to show one curve's
    ''' references.
    ''' </summary>
    Dim oSqlDataAdapterLiveCurveReferences As New SqlDataAdapter("Select * From LiveCurveReferences Order By SortOrder", gsConnectionString)
    Dim dsLiveCurveReferences As New DataSet
    ''' <summary>
    ''' Holds the Id of the screen whose row was last entered, or -1 when the entered row has no Id
    ''' yet. New live curves copy this value into LiveCurveScreenId, so a curve added under a
    ''' selected screen stays visible under that screen's filter.
    ''' </summary>
    Dim nCurrentScreen As Integer = -1
    ''' <summary>
    ''' Holds the Id of the live curve whose references are shown, or -1, which also becomes the
    ''' LiveCurveId of new reference rows.
    ''' </summary>
    Dim nCurrentLiveCurve As Integer = -1
    Dim nCurrentReference As Integer = -1
    ''' <summary>
    ''' Drives the Visible flag of every Id and foreign-key column in all three grids; with True
    ''' those read-only key columns are shown.
    ''' </summary>
    Dim bTest As Boolean = True
    Dim sScreenName As String
    ''' <summary>
    ''' These three flags are set by the ListChanged handlers only when the DataSet reports changes,
    ''' and each is cleared after its adapter's Update in the matching RowValidated handler. This
    ''' batches a row's cell edits into one database write when the user leaves the row.
    ''' </summary>
    Dim bScreensUpdatePending As Boolean = False
    Dim bLiveCurvesUpdatePending As Boolean = False
    Dim bLiveCurveReferencesUpdatePending As Boolean = False
    ''' <summary>
    ''' Used only to number the console trace lines written by dgvLiveCurveReferences_RowValidated.
    ''' </summary>
    Dim nCounter As Integer = 0

    ''' <summary>
    ''' Columns are declared by hand with AutoGenerateColumns off, so only these columns appear,
    ''' each bound by DataPropertyName to the DataTable column of the same name. The order they are
    ''' added fixes their index, and that index is the registry key suffix for saved widths, so
    ''' inserting or reordering columns makes stored widths land on different columns.
    ''' </summary>
    Private Sub SetupScreensGrid()
        Dim oColumn As DataGridViewTextBoxColumn

        dgvScreens.AutoGenerateColumns = False

        ' Setup Id Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = bTest
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        dgvScreens.Columns.Add(oColumn)

        ' Setup ServerId Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = bTest
        oColumn.Name = "ServerId"
        oColumn.HeaderText = "ServerId"
        oColumn.DataPropertyName = "ServerId"
        dgvScreens.Columns.Add(oColumn)

        ' Setup Name Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Name"
        oColumn.HeaderText = "Name"
        oColumn.DataPropertyName = "Name"
        dgvScreens.Columns.Add(oColumn)

        ' Setup SortOrder Column
        oColumn = New DataGridViewTextBoxColumn
        ' A Double ValueType makes the grid parse typed text into a number matching the float
        ' SortOrder column. Text that does not parse raises DataError, which the empty
        ' dgvScreens_DataError handler receives.
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "SortOrder"
        oColumn.DataPropertyName = "SortOrder"
        dgvScreens.Columns.Add(oColumn)

        ' Setup feedback and overview columns
        For n As Integer = 1 To 8
            oColumn = New DataGridViewTextBoxColumn
            oColumn.Name = "Feedback" & n & "Title"
            oColumn.HeaderText = "Feedback" & n & "Title"
            oColumn.DataPropertyName = "Feedback" & n & "Title"
            dgvScreens.Columns.Add(oColumn)

            oColumn = New DataGridViewTextBoxColumn
            oColumn.Name = "Feedback" & n & "Expression"
            oColumn.HeaderText = "Feedback" & n & "Expression"
            oColumn.DataPropertyName = "Feedback" & n & "Expression"
            dgvScreens.Columns.Add(oColumn)

            oColumn = New DataGridViewTextBoxColumn
            oColumn.Name = "Feedback" & n & "FormatString"
            oColumn.HeaderText = "Feedback" & n & "FormatString"
            oColumn.DataPropertyName = "Feedback" & n & "FormatString"
            dgvScreens.Columns.Add(oColumn)

            oColumn = New DataGridViewTextBoxColumn
            oColumn.Name = "Feedback" & n & "Units"
            oColumn.HeaderText = "Feedback" & n & "Units"
            oColumn.DataPropertyName = "Feedback" & n & "Units"
            dgvScreens.Columns.Add(oColumn)
        Next

        ' Restore any saved column widths
        For n As Integer = 0 To dgvScreens.Columns.Count - 1
            ' The column's current width is passed as the default, so a column with no saved value
            ' keeps the width it was created with. The key is the grid name plus the column index,
            ' such as dgvScreens12, matching what _HandleDestroyed writes.
            dgvScreens.Columns(n).Width = CInt(GetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvScreens" & CStr(n), dgvScreens.Columns(n).Width, False))
        Next

    End Sub

    ''' <summary>
    ''' Must run after UpdateLiveCurvesDatabase, because the command builder and the insert text
    ''' depend on the columns that SELECT * returns. UPDATE and DELETE are generated from the select
    ''' query and need the table's primary key (Id). The INSERT is written by hand so that
    ''' SCOPE_IDENTITY can be returned through an output parameter.
    ''' </summary>
    Private Sub LoadScreens()
        Dim sqlParam As SqlParameter
        Dim sqlCB As New SqlCommandBuilder(oSqlDataAdapterScreens)
        ' Create command builders for data adapters
        oSqlDataAdapterScreens.UpdateCommand = sqlCB.GetUpdateCommand
        oSqlDataAdapterScreens.DeleteCommand = sqlCB.GetDeleteCommand
        ' Create Insert Command for Screens table
        oSqlDataAdapterScreens.InsertCommand = New SqlCommand("INSERT INTO [LiveCurveScreens] ([Name], [ServerId], " & _
         "[SortOrder], [Feedback1Title], [Feedback1Expression], [Feedback1Units], [Feedback2Title], [Feedback2Expression], " & _
         "[Feedback2Units], [Feedback3Title], [Feedback3Expression], [Feedback3Units], [Feedback4Title], [Feedback4Expression], " & _
         "[Feedback4Units], [Feedback5Title], [Feedback5Expression], [Feedback5Units], [Feedback6Title], [Feedback6Expression], " & _
         "[Feedback6Units], [Feedback7Title], [Feedback7Expression], [Feedback7Units], [Feedback8Title], [Feedback8Expression], " & _
         "[Feedback8Units], [Feedback1FormatString], [Feedback2FormatString], [Feedback3FormatString], [Feedback4FormatString], " & _
         "[Feedback5FormatString], [Feedback6FormatString], [Feedback7FormatString], [Feedback8FormatString]) VALUES " & _
         "(@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, " & _
         "@p21, @p22, @p23, @p24, @p25, @p26, @p27, @p28, @p29, @p30, @p31, @p32, @p33, @p34, @p35); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterScreens.SelectCommand.Connection)
        ' Add Parameters
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Feedback1Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Feedback1Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "Feedback1Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "Feedback2Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "Feedback2Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "Feedback2Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p10", SqlDbType.VarChar, 0, "Feedback3Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "Feedback3Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p12", SqlDbType.VarChar, 0, "Feedback3Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p13", SqlDbType.VarChar, 0, "Feedback4Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p14", SqlDbType.VarChar, 0, "Feedback4Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p15", SqlDbType.VarChar, 0, "Feedback4Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p16", SqlDbType.VarChar, 0, "Feedback5Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p17", SqlDbType.VarChar, 0, "Feedback5Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p18", SqlDbType.VarChar, 0, "Feedback5Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p19", SqlDbType.VarChar, 0, "Feedback6Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p20", SqlDbType.VarChar, 0, "Feedback6Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p21", SqlDbType.VarChar, 0, "Feedback6Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p22", SqlDbType.VarChar, 0, "Feedback7Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p23", SqlDbType.VarChar, 0, "Feedback7Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p24", SqlDbType.VarChar, 0, "Feedback7Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p25", SqlDbType.VarChar, 0, "Feedback8Title")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p26", SqlDbType.VarChar, 0, "Feedback8Expression")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p27", SqlDbType.VarChar, 0, "Feedback8Units")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p28", SqlDbType.VarChar, 0, "Feedback1FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p29", SqlDbType.VarChar, 0, "Feedback2FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p30", SqlDbType.VarChar, 0, "Feedback3FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p31", SqlDbType.VarChar, 0, "Feedback4FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p32", SqlDbType.VarChar, 0, "Feedback5FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p33", SqlDbType.VarChar, 0, "Feedback6FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p34", SqlDbType.VarChar, 0, "Feedback7FormatString")
        oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p35", SqlDbType.VarChar, 0, "Feedback8FormatString")
        ' @Id is an output parameter mapped to the Id column. Because a SqlCommand's
        ' UpdatedRowSource defaults to Both, Update writes the returned identity back into the new
        ' DataRow. That real Id is what dgvScreens_CellEnter uses to build the live curve filter,
        ' so without it a new screen would show no curves until reload.
        sqlParam = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        sqlParam.Direction = ParameterDirection.Output
        ' Fill opens and closes the connection itself and creates the Screens table inside
        ' dsScreens. The grid is bound only after its columns exist, so the bound columns are
        ' matched by DataPropertyName rather than generated.
        oSqlDataAdapterScreens.Fill(dsScreens, "Screens")
        oBSScreens.DataSource = dsScreens
        oBSScreens.DataMember = "Screens"
        dgvScreens.DataSource = oBSScreens
    End Sub

    ''' <summary>
    ''' Same pattern as SetupScreensGrid: the column order fixes the registry width keys
    ''' dgvLiveCurves0 and onward. The names must match the LiveCurves columns used by the insert
    ''' command and the DefaultValuesNeeded handler.
    ''' </summary>
    Private Sub SetupLiveCurvesGrid()
        Dim oColumn As DataGridViewTextBoxColumn

        dgvLiveCurves.AutoGenerateColumns = False

        ' Setup Id Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = bTest
        oColumn.Name = "Id"
        oColumn.HeaderText = "Id"
        oColumn.DataPropertyName = "Id"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup LiveCurveScreenId Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ReadOnly = True
        oColumn.Visible = bTest
        oColumn.Name = "LiveCurveScreenId"
        oColumn.HeaderText = "LiveCurveScreenId"
        oColumn.DataPropertyName = "LiveCurveScreenId"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup Name Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "Name"
        oColumn.HeaderText = "Name"
        oColumn.DataPropertyName = "Name"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup ClearTag Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "ClearTag"
        oColumn.HeaderText = "Clear Tag"
        oColumn.DataPropertyName = "ClearTag"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup EnableTag Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "EnableTag"
        oColumn.HeaderText = "Enable Tag"
        oColumn.DataPropertyName = "EnableTag"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup ReferenceLabel Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "ReferenceLabel"
        oColumn.HeaderText = "Reference Label"
        oColumn.DataPropertyName = "ReferenceLabel"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup FeedbackLabel Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "FeedbackLabel"
        oColumn.HeaderText = "Feedback Label"
        oColumn.DataPropertyName = "FeedbackLabel"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup XTag Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "XTag"
        oColumn.HeaderText = "X Tag"
        oColumn.DataPropertyName = "XTag"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup XLabel Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "XLabel"
        oColumn.HeaderText = "X Label"
        oColumn.DataPropertyName = "XLabel"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup XLabelShort Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "XLabelShort"
        oColumn.HeaderText = "X Label Short"
        oColumn.DataPropertyName = "XLabelShort"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup XMin Column
        oColumn = New DataGridViewTextBoxColumn
        ' The X and Y limits are Double-typed to match float columns. Interval and
        ' MaxHistoricalHours below are Integer-typed to match int columns.
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "XMin"
        oColumn.HeaderText = "X Min"
        oColumn.DataPropertyName = "XMin"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup XMax Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "XMax"
        oColumn.HeaderText = "X Max"
        oColumn.DataPropertyName = "XMax"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup YTag Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "YTag"
        oColumn.HeaderText = "Y Tag"
        oColumn.DataPropertyName = "YTag"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup YLabel Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "YLabel"
        oColumn.HeaderText = "Y Label"
        oColumn.DataPropertyName = "YLabel"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup YLabelShort Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.Name = "YLabelShort"
        oColumn.HeaderText = "Y Label Short"
        oColumn.DataPropertyName = "YLabelShort"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup YMin Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "YMin"
        oColumn.HeaderText = "Y Min"
        oColumn.DataPropertyName = "YMin"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup YMax Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "YMax"
        oColumn.HeaderText = "Y Max"
        oColumn.DataPropertyName = "YMax"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup Interval Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "Interval"
        oColumn.HeaderText = "Interval"
        oColumn.DataPropertyName = "Interval"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup MaxHistoricalHours Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Integer)
        oColumn.Name = "MaxHistoricalHours"
        oColumn.HeaderText = "Max Historical Hours"
        oColumn.DataPropertyName = "MaxHistoricalHours"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Setup Step Column
        Dim colCheckBox As New DataGridViewCheckBoxColumn
        With colCheckBox
            .SortMode = DataGridViewColumnSortMode.Automatic
            .FalseValue = 0
            .TrueValue = 1
            .IndeterminateValue = 1
            .HeaderText = "Step"
            .Name = "Step"
            .DataPropertyName = "Step"
        End With
        dgvLiveCurves.Columns.Add(colCheckBox)

        ' Setup SortOrder Column
        oColumn = New DataGridViewTextBoxColumn
        oColumn.ValueType = GetType(Double)
        oColumn.Name = "SortOrder"
        oColumn.HeaderText = "SortOrder"
        oColumn.DataPropertyName = "SortOrder"
        dgvLiveCurves.Columns.Add(oColumn)

        ' Restore any saved column widths
        For n As Integer = 0 To dgvLiveCurves.Columns.Count - 1
            dgvLiveCurves.Columns(n).Width = CInt(GetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvLiveCurves" & CStr(n), dgvLiveCurves.Columns(n).Width, False))
        Next

    End Sub

    Private Sub LoadLiveCurves()
        Dim sqlParam As SqlParameter
        Dim sqlCB As New SqlCommandBuilder(oSqlDataAdapterLiveCurves)
        ' Create command builders for data adapters
        oSqlDataAdapterLiveCurves.UpdateCommand = sqlCB.GetUpdateCommand
        oSqlDataAdapterLiveCurves.DeleteCommand = sqlCB.GetDeleteCommand
        ' Create Insert Command for LiveCurves table
        oSqlDataAdapterLiveCurves.InsertCommand = New SqlCommand("INSERT INTO [LiveCurves] ([LiveCurveScreenId], [Name], " & _
            "[ClearTag], [ReferenceLabel], [FeedbackLabel], [XTag], [XLabel], [XMin], [XMax], [YTag], [YLabel], [YMin], " & _
            "[YMax], [Interval], [MaxHistoricalHours], [Step], [SortOrder], [XLabelShort], [YLabelShort], [EnableTag]) " & _
            "VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20); " & _
            "Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterLiveCurves.SelectCommand.Connection)
        ' Add Parameters
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "LiveCurveScreenId")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "ClearTag")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "ReferenceLabel")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "FeedbackLabel")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "XTag")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "XLabel")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p8", SqlDbType.Float, 0, "XMin")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p9", SqlDbType.Float, 0, "XMax")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p10", SqlDbType.VarChar, 0, "YTag")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "YLabel")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p12", SqlDbType.Float, 0, "YMin")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p13", SqlDbType.Float, 0, "YMax")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p14", SqlDbType.Int, 0, "Interval")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p15", SqlDbType.Int, 0, "MaxHistoricalHours")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p16", SqlDbType.Bit, 0, "Step")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p17", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p18", SqlDbType.VarChar, 0, "XLabelShort")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p19", SqlDbType.VarChar, 0, "YLabelShort")
        oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@p20", SqlDbType.VarChar, 0, "EnableTag")
        sqlParam = oSqlDataAdapterLiveCurves.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        sqlParam.Direction = ParameterDirection.Output
        ' Fills the LiveCurves table with every row. Which rows the grid shows is decided later by
        ' oBSLiveCurves.Filter.
        oSqlDataAdapterLiveCurves.Fill(dsLiveCurves, "LiveCurves")
        oBSLiveCurves.DataSource = dsLiveCurves
        oBSLiveCurves.DataMember = "LiveCurves"
        dgvLiveCurves.DataSource = oBSLiveCurves
    End Sub

    ''' <summary>
    ''' Builds the references grid in the same way. Its six columns give width keys
    ''' dgvLiveCurveReferences0 to dgvLiveCurveReferences5.
    ''' </summary>
    Private Sub SetupLiveCurveReferencesGrid()
        Dim colTextBox As DataGridViewTextBoxColumn

        dgvLiveCurveReferences.AutoGenerateColumns = False

        ' Setup Id Column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.ReadOnly = True
        colTextBox.Visible = bTest
        colTextBox.Name = "Id"
        colTextBox.HeaderText = "Id"
        colTextBox.DataPropertyName = "Id"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Setup LiveCurveId Column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.ReadOnly = True
        colTextBox.Visible = bTest
        colTextBox.Name = "LiveCurveId"
        colTextBox.HeaderText = "LiveCurveId"
        colTextBox.DataPropertyName = "LiveCurveId"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Setup title column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.Name = "Title"
        colTextBox.HeaderText = "Title"
        colTextBox.DataPropertyName = "Title"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Setup XReference Column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.Name = "XReference"
        colTextBox.HeaderText = "X Reference Tag"
        colTextBox.DataPropertyName = "XReference"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Setup YReference Column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.Name = "YReference"
        colTextBox.HeaderText = "Y Reference Tag"
        colTextBox.DataPropertyName = "YReference"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Setup SortOrder Column
        colTextBox = New DataGridViewTextBoxColumn
        colTextBox.ValueType = GetType(Double)
        colTextBox.Name = "SortOrder"
        colTextBox.HeaderText = "SortOrder"
        colTextBox.DataPropertyName = "SortOrder"
        dgvLiveCurveReferences.Columns.Add(colTextBox)

        ' Restore any saved column widths
        For n As Integer = 0 To dgvLiveCurveReferences.Columns.Count - 1
            dgvLiveCurveReferences.Columns(n).Width = CInt(GetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvLiveCurveReferences" & CStr(n), dgvLiveCurveReferences.Columns(n).Width, False))
        Next

    End Sub

    Private Sub LoadLiveCurveReferences()
        Dim sqlParam As SqlParameter
        Dim sqlCB As New SqlCommandBuilder(oSqlDataAdapterLiveCurveReferences)
        ' Create command builders for data adapters
        oSqlDataAdapterLiveCurveReferences.UpdateCommand = sqlCB.GetUpdateCommand
        oSqlDataAdapterLiveCurveReferences.DeleteCommand = sqlCB.GetDeleteCommand
        ' Create Insert Command for LiveCurveReferences table
        oSqlDataAdapterLiveCurveReferences.InsertCommand = New SqlCommand("INSERT INTO [LiveCurveReferences] ([LiveCurveId], " & _
         "[XReference], [YReference], [SortOrder], [Title]) VALUES (@p1, @p2, @p3, @p4, @p5); " & _
         "Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterLiveCurveReferences.SelectCommand.Connection)
        ' Add Parameters
        oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "LiveCurveId")
        oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 0, "XReference")
        oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "YReference")
        oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@p4", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Title")
        sqlParam = oSqlDataAdapterLiveCurveReferences.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        sqlParam.Direction = ParameterDirection.Output
        oSqlDataAdapterLiveCurveReferences.Fill(dsLiveCurveReferences, "LiveCurveReferences")
        oBSLiveCurveReferences.DataSource = dsLiveCurveReferences
        oBSLiveCurveReferences.DataMember = "LiveCurveReferences"
        dgvLiveCurveReferences.DataSource = oBSLiveCurveReferences
    End Sub

    ''' <summary>
    ''' Saves every column width under the same grid-plus-index keys that the Setup grid methods
    ''' read. The handler runs when the window handle is destroyed, while the grids and their
    ''' columns still exist.
    ''' </summary>
    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        For n As Integer = 0 To dgvScreens.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvScreens" & CStr(n), dgvScreens.Columns(n).Width)
        Next
        For n As Integer = 0 To dgvLiveCurves.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvLiveCurves" & CStr(n), dgvLiveCurves.Columns(n).Width)
        Next
        For n As Integer = 0 To dgvLiveCurveReferences.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\LiveCurves", "dgvLiveCurveReferences" & CStr(n), dgvLiveCurveReferences.Columns(n).Width)
        Next
    End Sub

    ''' <summary>
    ''' Builds one SQL batch that can be run on every load. Each CREATE TABLE runs only if the table
    ''' is missing, and each ALTER runs only if a marker column is missing, so an existing database
    ''' gains only the parts it lacks.
    ''' </summary>
    Public Sub UpdateLiveCurvesDatabase()
        Dim sSqlCommand As String = ""

        ' Setup LiveCurveScreens table
        sSqlCommand = sSqlCommand & "IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[LiveCurveScreens]') " & _
                                              "AND type in (N'U')) CREATE TABLE [dbo].[LiveCurveScreens]([Id] [int] IDENTITY(1,1) NOT NULL, " & _
                                              "[ServerId] [int] NULL, [Name] [varchar](50) NULL, [SortOrder] [float] NULL, " & _
                                              "CONSTRAINT [PK_LiveCurveScreens] PRIMARY KEY CLUSTERED "
        sSqlCommand = sSqlCommand & "([ID] ASC)WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, " & _
                                              "ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY];"

        ' Setup LiveCurves table
        sSqlCommand = sSqlCommand & "IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[LiveCurves]') " & _
                                              "AND type in (N'U')) CREATE TABLE [dbo].[LiveCurves]([Id] [int] IDENTITY(1,1) NOT NULL, " & _
                                              "[ServerId] [int] NULL, [LiveCurveScreenId] [int] NULL, [Name] [varchar](50) NULL, " & _
                                              "[ClearTag] [varchar](50) NULL, [ReferenceLabel] [varchar](50) NULL, " & _
                                              "[FeedbackLabel] [varchar](50) NULL, [XTag] [varchar](50) NULL, [XLabel] [varchar](50) NULL, " & _
                                              "[XMin] [float] NULL, [XMax] [float] NULL, [YTag] [varchar](50) NULL, " & _
                                              "[YLabel] [varchar](50) NULL, [YMin] [float] NULL, [YMax] [float] NULL, " & _
                                              "[Interval] [int] NULL, [MaxHistoricalHours] [int] NULL, [SortOrder] [float] NULL, " & _
                                              "CONSTRAINT [PK_LiveCurves] PRIMARY KEY CLUSTERED "
        sSqlCommand = sSqlCommand & "([ID] ASC)WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, " & _
                                              "ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY];"

        ' Setup LiveCurveReferences table
        sSqlCommand = sSqlCommand & "IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[LiveCurveReferences]') " & _
                                              "AND type in (N'U')) CREATE TABLE [dbo].[LiveCurveReferences]( " & _
                                              "[Id] [int] IDENTITY(1,1) NOT NULL, [LiveCurveId] [int] NULL, " & _
                                              "[XReference] [varchar](50) NULL, [YReference] [varchar](50) NULL, [SortOrder] [float] NULL, " & _
                                              "CONSTRAINT [PK_LiveCurveReferences] PRIMARY KEY CLUSTERED "
        sSqlCommand = sSqlCommand & "([ID] ASC)WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, " & _
                                              "ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY];"

        ' Add Step column to LiveCurves table if it isn't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurves' And Column_Name = 'Step') " & _
                                    "Alter Table LiveCurves " & _
                                    "ADD Step bit NULL; "

        ' Add Feedback columns to LiveCurveScreens table if they aren't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurveScreens' And Column_Name = 'Feedback1Expression') " & _
                                    "Alter Table LiveCurveScreens " & _
                                    "ADD "
        Dim sFeedbackColumns As String
        sFeedbackColumns = ""
        ' Builds a comma-separated column list. For n = 1 it produces four definitions, the first
        ' three ending in a comma. For n = 2 onward, the check on the non-empty string first adds
        ' a comma before the new Expression definition, so no comma is left at the end.
        For n As Integer = 1 To 8
            If sFeedbackColumns <> "" Then sFeedbackColumns = sFeedbackColumns & ","
            sFeedbackColumns = sFeedbackColumns & "Feedback" & n & "Expression varchar(50) NULL,"
            sFeedbackColumns = sFeedbackColumns & "Feedback" & n & "FormatString varchar(50) NULL,"
            sFeedbackColumns = sFeedbackColumns & "Feedback" & n & "Title varchar(50) NULL,"
            sFeedbackColumns = sFeedbackColumns & "Feedback" & n & "Units varchar(50) NULL"
        Next
        sSqlCommand = sSqlCommand & sFeedbackColumns & ";"

        ' Add XLabelShort and YLabelShort columns to LiveCurves table if they aren't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurves' And Column_Name = 'XLabelShort') " & _
                                    "Alter Table LiveCurves " & _
                                    "ADD XLabelShort varchar(50) NULL, YLabelShort varchar(50) NULL; "

        ' Add XLabelShort and YLabelShort columns to LiveCurves table if they aren't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurves' And Column_Name = 'XLabelShort') " & _
                                    "Alter Table LiveCurves " & _
                                    "ADD XLabelShort varchar(50) NULL, YLabelShort varchar(50) NULL; "

        ' Add Title to the LiveCurveReferences table if it isn't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurveReferences' And Column_Name = 'Title') " & _
                                    "Alter Table LiveCurveReferences " & _
                                    "ADD Title varchar(50) NULL; "

        ' Add EnableTag column to LiveCurves table if it isn't present
        sSqlCommand = sSqlCommand & "If Not Exists " & _
                                    "(Select Column_Name From INFORMATION_SCHEMA.columns " & _
                                    "Where Table_Name = 'LiveCurves' And Column_Name = 'EnableTag') " & _
                                    "Alter Table LiveCurves " & _
                                    "ADD EnableTag varchar(50) NULL; "

        ' Any SQL error is shown in a message box instead of being raised. Form loading then goes
        ' on to the grid setup and Fill calls.
        Try
            ExecuteSQL(sSqlCommand, gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The schema must exist before any adapter builds commands or fills, and
    ''' each grid's columns are created before its Load method binds data, so generated columns
    ''' never appear.
    ''' </summary>
    Private Sub frmLiveCurves_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLiveCurvesDatabase()

        SetupScreensGrid()
        LoadScreens()
        SetupLiveCurvesGrid()
        LoadLiveCurves()
        SetupLiveCurveReferencesGrid()
        LoadLiveCurveReferences()
    End Sub

    ''' <summary>
    ''' Fires on every cell entry, not only on row changes. A new row not yet saved has a DBNull Id
    ''' and falls to the Else branch, which clears both child views.
    ''' </summary>
    Private Sub dgvScreens_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.CellEnter
        Dim sRowFilter As String

        sRowFilter = ""
        If Not IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) Then
            ' For example, Id 7 gives the filter [LiveCurveScreenId]=7, so oBSLiveCurves shows
            ' only that screen's curves.
            nCurrentScreen = dgvScreens.Rows(e.RowIndex).Cells("Id").Value
            sRowFilter = "[LiveCurveScreenId]=" & CStr(nCurrentScreen)

            ' Sort LiveCurves to show only those associated with new screen
            oBSLiveCurves.Filter = sRowFilter
            ' IIf evaluates both branches, which is harmless here because both only read the cell
            ' value. A missing name is shown as the text NULL.
            sScreenName = IIf(IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Name").Value), "NULL", dgvScreens.Rows(e.RowIndex).Cells("Name").Value)
            lblLiveCurves.Text = "Live Curves in " & sScreenName
            nCurrentLiveCurve = -1
            nCurrentReference = -1

            ' Sort LiveCurveReferences to show only those associated with current live curve
            sRowFilter = "[LiveCurveId]=" & CStr(nCurrentLiveCurve)
            oBSLiveCurveReferences.Filter = sRowFilter

            ' Move to first row in the live curves display
            If dgvLiveCurves.RowCount > 1 Then
                ' Moves the live curves grid to its first row. The filter and label below are set
                ' explicitly, so the result does not depend on whether this move raises
                ' dgvLiveCurves_CellEnter.
                dgvLiveCurves.CurrentCell = dgvLiveCurves.Rows(0).Cells(0)

                ' Get new current live curve
                If Not IsDBNull(dgvLiveCurves.Rows(0).Cells("Id").Value) Then
                    nCurrentLiveCurve = dgvLiveCurves.Rows(0).Cells("Id").Value

                    ' Sort LiveCurveReferences to show only those associated with current live curve
                    sRowFilter = "[LiveCurveId]=" & CStr(nCurrentLiveCurve)
                    oBSLiveCurveReferences.Filter = sRowFilter
                    lblLiveCurveReferences.Text = "References in " & IIf(IsDBNull(dgvLiveCurves.Rows(0).Cells("Name").Value), "NULL", dgvLiveCurves.Rows(0).Cells("Name").Value)
                Else
                    lblLiveCurveReferences.Text = "References in <Not Selected>"
                End If
            Else
                lblLiveCurveReferences.Text = "References in <Not Selected>"
            End If
        Else
            ' With no saved screen selected, both filters use -1, so the child grids show only
            ' rows whose foreign key is -1.
            nCurrentScreen = -1
            sRowFilter = "[LiveCurveScreenId]=" & CStr(nCurrentScreen)

            ' Sort LiveCurves to show only those associated with new screen
            oBSLiveCurves.Filter = sRowFilter
            lblLiveCurves.Text = "Live Curves in <Not Selected>"
            nCurrentLiveCurve = -1
            nCurrentReference = -1

            ' Sort LiveCurveReferences to show only those associated with current live curve
            sRowFilter = "[LiveCurveId]=" & CStr(nCurrentLiveCurve)
            oBSLiveCurveReferences.Filter = sRowFilter
            lblLiveCurveReferences.Text = "References in <Not Selected>"

        End If
    End Sub

    ''' <summary>
    ''' Like the screens handler, this runs on every cell entry. A row with a DBNull Id (not yet
    ''' saved) sets nCurrentLiveCurve to -1 and clears the references view.
    ''' </summary>
    Private Sub dgvLiveCurves_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLiveCurves.CellEnter
        Dim sRowFilter As String

        sRowFilter = ""
        If Not IsDBNull(dgvLiveCurves.Rows(e.RowIndex).Cells("Id").Value) Then
            ' For example, Id 15 makes the references filter [LiveCurveId]=15.
            nCurrentLiveCurve = dgvLiveCurves.Rows(e.RowIndex).Cells("Id").Value

            ' Sort LiveCurveReferences to show only those associated with current live curve
            sRowFilter = "[LiveCurveId]=" & CStr(nCurrentLiveCurve)
            oBSLiveCurveReferences.Filter = sRowFilter
            lblLiveCurveReferences.Text = "References in " & IIf(IsDBNull(dgvLiveCurves.Rows(e.RowIndex).Cells("Name").Value), "NULL", dgvLiveCurves.Rows(e.RowIndex).Cells("Name").Value)
        Else
            nCurrentLiveCurve = -1

            ' Sort LiveCurveReferences to show only those associated with current live curve
            sRowFilter = "[LiveCurveId]=" & CStr(nCurrentLiveCurve)
            oBSLiveCurveReferences.Filter = sRowFilter
            lblLiveCurveReferences.Text = "References in <Not Selected>"
        End If
    End Sub

    ''' <summary>
    ''' New screens get the current server's Id so they match the ServerId condition of the load
    ''' query.
    ''' </summary>
    Private Sub dgvScreens_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    ''' <summary>
    ''' A new curve is linked to the selected screen, so it stays visible under the active
    ''' [LiveCurveScreenId] filter. Interval starts at 1000 and MaxHistoricalHours at 10.
    ''' </summary>
    Private Sub dgvLiveCurves_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvLiveCurves.DefaultValuesNeeded
        e.Row.Cells("LiveCurveScreenId").Value = nCurrentScreen
        e.Row.Cells("Interval").Value = 1000
        e.Row.Cells("MaxHistoricalHours").Value = 10
    End Sub

    ''' <summary>
    ''' ListChanged also fires for filter and binding resets. Checking HasChanges means only real
    ''' data edits raise the pending flag.
    ''' </summary>
    Private Sub oBSScreens_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged
        If dsScreens.HasChanges Then bScreensUpdatePending = True
    End Sub

    ''' <summary>
    ''' Update writes every pending change in the Screens table, including rows hidden by no filter
    ''' here. If Update throws, the flag stays True, so the next validated row tries again.
    ''' </summary>
    Private Sub dgvScreens_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.RowValidated
        If bScreensUpdatePending Then
            oSqlDataAdapterScreens.Update(dsScreens, "Screens")
            ' Marks all rows as unchanged after the write, so HasChanges is False until the next
            ' edit.
            dsScreens.AcceptChanges()
            bScreensUpdatePending = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as for screens: ListChanged caused by the filter changes in the CellEnter handlers
    ''' does not set the flag unless dsLiveCurves holds real edits.
    ''' </summary>
    Private Sub oBSLiveCurves_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSLiveCurves.ListChanged
        If dsLiveCurves.HasChanges Then bLiveCurvesUpdatePending = True
    End Sub

    Private Sub dgvLiveCurves_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLiveCurves.RowValidated
        If bLiveCurvesUpdatePending Then
            oSqlDataAdapterLiveCurves.Update(dsLiveCurves, "LiveCurves")
            dsLiveCurves.AcceptChanges()
            bLiveCurvesUpdatePending = False
        End If
    End Sub

    Private Sub oBSLiveCurveReferences_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBSLiveCurveReferences.ListChanged
        ' Pending changes in the references DataSet set bLiveCurveReferencesUpdatePending.
        If dsLiveCurveReferences.HasChanges Then bLiveCurveReferencesUpdatePending = True
    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, keeps the grid from showing its default error
    ''' dialog when a cell value cannot be parsed or committed. The event arguments are left as the
    ''' grid set them.
    ''' </summary>
    Private Sub dgvLiveCurveReferences_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvLiveCurveReferences.DataError
    End Sub

    Private Sub dgvScreens_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError
    End Sub

    Private Sub dgvLiveCurves_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvLiveCurves.DataError
    End Sub

    ''' <summary>
    ''' A new reference takes the current live curve's Id, so it passes the active [LiveCurveId]
    ''' filter and is saved under that curve.
    ''' </summary>
    Private Sub dgvLiveCurveReferences_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles dgvLiveCurveReferences.DefaultValuesNeeded
        If nCurrentLiveCurve = -1 Then
            ' When no curve Id is known but the curves grid reports a selected row, this halts in
            ' the debugger, and only when one is attached. In all other cases it does nothing.
            If dgvLiveCurves.SelectedRows.Count <> 0 AndAlso System.Diagnostics.Debugger.IsAttached Then Stop
        End If
        e.Row.Cells("LiveCurveId").Value = nCurrentLiveCurve
    End Sub

    ''' <summary>
    ''' Records the top visible row before saving, because Update and AcceptChanges change the bound
    ''' list and the grid can scroll back to the top.
    ''' </summary>
    Private Sub dgvLiveCurveReferences_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvLiveCurveReferences.RowValidated
        Dim FirstDisplayedScrollingRowIndex As Integer

        FirstDisplayedScrollingRowIndex = dgvLiveCurveReferences.FirstDisplayedScrollingRowIndex
        Console.WriteLine("dgvLiveCurveReferences_RowValidated," & CStr(nCounter))
        nCounter += 1
        ' Writes all pending reference changes. As with the other tables, the flag is cleared only
        ' if Update returns without an exception.
        If bLiveCurveReferencesUpdatePending Then
            oSqlDataAdapterLiveCurveReferences.Update(dsLiveCurveReferences, "LiveCurveReferences")
            dsLiveCurveReferences.AcceptChanges()
            bLiveCurveReferencesUpdatePending = False

            ' Attempt to keep display from scrolling to top after update
            If dgvLiveCurveReferences.FirstDisplayedScrollingRowIndex <> FirstDisplayedScrollingRowIndex Then
                dgvLiveCurveReferences.FirstDisplayedScrollingRowIndex = FirstDisplayedScrollingRowIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out the three grids top to bottom. The screens grid gets 20% and the live curves grid
    ''' 40% of the form height minus the screens label and two 10-pixel gaps, and the references
    ''' grid fills the rest down to 10 pixels above the bottom edge.
    ''' </summary>
    Private Sub _Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' For example, Height 600 and a label 20 pixels high give 0.2 * 560 = 112 pixels. The
        ' Double result is converted implicitly to the Integer Height.
        dgvScreens.Height = 0.2 * (Me.Height - 10 - lblScreens.Height - 10)
        lblLiveCurves.Top = dgvScreens.Top + dgvScreens.Height + 10
        dgvLiveCurves.Top = lblLiveCurves.Top + lblLiveCurves.Height + 10
        ' The width is the form width minus twice the grid's Left, giving the same margin at the
        ' right edge as at the left.
        dgvScreens.Width = Me.Width - 2 * dgvScreens.Left
        dgvLiveCurves.Height = 0.4 * (Me.Height - 10 - lblScreens.Height - 10)
        dgvLiveCurves.Width = Me.Width - 2 * dgvLiveCurves.Left
        lblLiveCurveReferences.Top = dgvLiveCurves.Top + dgvLiveCurves.Height + 10
        dgvLiveCurveReferences.Top = lblLiveCurveReferences.Top + lblLiveCurveReferences.Height + 10
        dgvLiveCurveReferences.Width = Me.Width - 2 * dgvLiveCurveReferences.Left
        ' Set last because it depends on the Top just calculated from the label and the grid above
        ' it.
        dgvLiveCurveReferences.Height = Me.Height - dgvLiveCurveReferences.Top - 10
    End Sub
End Class
