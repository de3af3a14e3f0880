' Edits three linked database tables for one server in three stacked grids: screens, the sections
' on each screen, and the columns on each screen. On load, the form reads the OverviewColumns
' schema to see whether the optional RollCalibration and SPAD fields exist, then builds each
' grid's columns and its adapter's insert command to match before filling and binding. Choosing a
' screen filters the section and column binding sources to that screen's Id, and new child rows
' take that Id as their ScreenId. An edit sets a pending flag through ListChanged, and leaving the
' row writes the table back through its adapter. Grid column widths are saved per user in the
' registry and restored on the next open.
Imports FendaToCommon.ADOSupport

Public Class frmOverviews
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in the Load handler rather than here, so it exists only after UpdateScreenSortOrder
    ''' has been called. LoadScreens needs it to be set, because the command builder and the insert
    ''' command both use it.
    ''' </summary>
    Private oSqlDataAdapterScreens As System.Data.SqlClient.SqlDataAdapter
    Private dsScreens As New DataSet

    ''' <summary>
    ''' Field initializers run when the form is constructed, so gnServerId and gsConnectionString
    ''' must already hold their values by then. Every section for the server is loaded, across all
    ''' screens; only the binding-source filter narrows the grid to one screen.
    ''' </summary>
    Private oSqlDataAdapterSections As System.Data.SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter _
            ("Select * From OverviewSections Where ServerId=" & gnServerId & " Order By SortOrder", gsConnectionString)
    Private dsSections As New DataSet

    ''' <summary>
    ''' Built the same way as the sections adapter. It loads every column row for the server, sorted
    ''' by SortOrder, and the view is narrowed later by the ScreenId filter on oBSColumns.
    ''' </summary>
    Private oSqlDataAdapterColumns As System.Data.SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter _
            ("Select * From OverviewColumns Where ServerId=" & gnServerId & " Order By SortOrder", gsConnectionString)
    Private dsColumns As New DataSet

    ''' <summary>
    ''' Id of the screen last entered or selected. It stays -1 until a saved screen row is chosen,
    ''' so a section or column row added before that gets ScreenId -1 from DefaultValuesNeeded.
    ''' </summary>
    Private nCurrentScreen As Integer = -1
    ''' <summary>
    ''' Both flags are set only from the OverviewColumns schema in GetOverviewColumnFlags, and they
    ''' stay False if that probe fails. The RollCalibration flag also decides whether the screens
    ''' grid gets a Setpoint Rights column and the sections grid gets a Roll Calibration column.
    ''' </summary>
    Private m_bIncludesSPAD As Boolean = False
    Private m_bIncludesRollCalibration As Boolean = False
    ''' <summary>
    ''' Kept as a string because the screens adapter is built from it in the Load handler rather
    ''' than at construction.
    ''' </summary>
    Private sScreenQuery As String = "Select * From OverviewScreens Where ServerId=" & gnServerId & " Order By SortOrder"

    ''' <summary>
    ''' Each flag is set by its binding source's ListChanged while the dataset holds unsaved
    ''' changes. It is cleared once RowValidated has written the table back, so the database write
    ''' waits until the user leaves the row.
    ''' </summary>
    Private bScreensUpdatePending As Boolean = False
    Private bSectionsUpdatePending As Boolean = False
    Private bColumnsUpdatePending As Boolean = False

    ''' <summary>
    ''' Counts calls to the columns grid's RowValidated handler. It is used only in the console
    ''' trace line.
    ''' </summary>
    Private nCounter As Integer = 0

    ''' <summary>
    ''' Each row of a schema table describes one result column, and item 0 holds that column's name.
    ''' The match ignores case, so "spad" matches "SPAD". Any exception inside the loop, such as a
    ''' null table, is swallowed and the result is False.
    ''' </summary>
    Private Function IncludesColumn(oDT As DataTable, sColumnName As String) As Boolean

        Try
            For Each dr As DataRow In oDT.Rows
                If LCase(dr(0)) = LCase(sColumnName) Then
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
        Return False

    End Function

    ''' <summary>
    ''' With AutoGenerateColumns off, only the columns added here appear in the grid. Id and
    ''' ServerId are hidden and read-only: the database supplies Id, and DefaultValuesNeeded
    ''' supplies ServerId.
    ''' </summary>
    Private Sub SetupScreensGrid()
        Dim dgvcol As DataGridViewTextBoxColumn

        dgvScreens.AutoGenerateColumns = False

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "Id"
        dgvcol.HeaderText = "Id"
        dgvcol.DataPropertyName = "Id"
        dgvScreens.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "ServerId"
        dgvcol.HeaderText = "ServerId"
        dgvcol.DataPropertyName = "ServerId"
        dgvScreens.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Name"
        dgvcol.HeaderText = "Name"
        dgvcol.DataPropertyName = "Name"
        dgvScreens.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        ' Double matches the Float parameter that LoadScreens binds to SortOrder.
        dgvcol.ValueType = GetType(Double)
        dgvcol.Name = "SortOrder"
        dgvcol.HeaderText = "SortOrder"
        dgvcol.DataPropertyName = "SortOrder"
        dgvScreens.Columns.Add(dgvcol)

        If m_bIncludesRollCalibration Then
            'Setpoint Access
            Dim oDS As DataSet = GetDataSet("Select * From UserRights Where ServerId = " & gnServerId, "Rights", gsConnectionString)
            ' Adds a local "<None>" choice with a DBNull Id so that a screen can have no rights
            ' entry. This form never saves the Rights table, so the row exists only in the
            ' dropdown list.
            Dim oDataRow As DataRow = oDS.Tables("Rights").NewRow
            oDataRow("Name") = "<None>"
            oDataRow("Id") = DBNull.Value
            oDS.Tables("Rights").Rows.Add(oDataRow)

            Dim oComboBoxCol As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn()
            oComboBoxCol.SortMode = DataGridViewColumnSortMode.Automatic
            oComboBoxCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
            oComboBoxCol.DataSource = oDS.Tables("Rights")
            oComboBoxCol.DisplayMember = "Name"
            oComboBoxCol.ValueMember = "Id"
            oComboBoxCol.Name = "UserRightsId"
            oComboBoxCol.HeaderText = "Setpoint Rights"
            oComboBoxCol.DataPropertyName = "UserRightsId"
            dgvScreens.Columns.Add(oComboBoxCol)
        End If

        ' Widths are keyed by column position, for example "dgvScreens3" for the fourth column.
        ' The current width is passed as the default. Because the Setpoint Rights column is added
        ' only when the flag is set, the set of keys depends on the flag.
        For n As Integer = 0 To dgvScreens.Columns.Count - 1
            dgvScreens.Columns(n).Width = FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\Overviews", "dgvScreens" & n, dgvScreens.Columns(n).Width, False)
        Next
    End Sub

    ''' <summary>
    ''' The command builder derives UPDATE and DELETE from the adapter's SELECT. INSERT is written
    ''' by hand so that SCOPE_IDENTITY can hand the new Id back into the row. The section and column
    ''' filters, and their ScreenId defaults, depend on that Id.
    ''' </summary>
    Private Sub LoadScreens()
        Dim oParam As SqlClient.SqlParameter

        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(Me.oSqlDataAdapterScreens)
        oSqlDataAdapterScreens.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
        oSqlDataAdapterScreens.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()

        ' The UserRightsId field and parameter are included only when the grid has the matching
        ' Setpoint Rights column.
        If m_bIncludesRollCalibration Then
            oSqlDataAdapterScreens.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewScreens] ([Name], [ServerId], [SortOrder], [UserRightsId]) VALUES (@p1, @p2, @p3, @p4); Select @Id=SCOPE_IDENTITY();",
                                oSqlDataAdapterScreens.SelectCommand.Connection)

            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.Float, 0, "SortOrder")
            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "UserRightsId")

            ' An output parameter mapped to source column Id lets the adapter copy the new
            ' identity into the DataRow after the insert, replacing its DBNull Id.
            oParam = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oParam.Direction = ParameterDirection.Output
        Else
            oSqlDataAdapterScreens.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewScreens] ([Name], [ServerId], [SortOrder]) VALUES (@p1, @p2, @p3); Select @Id=SCOPE_IDENTITY();", oSqlDataAdapterScreens.SelectCommand.Connection)

            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p1", SqlDbType.VarChar, 0, "Name")
            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@p3", SqlDbType.Float, 0, "SortOrder")

            oParam = oSqlDataAdapterScreens.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oParam.Direction = ParameterDirection.Output
        End If

        ' Fills the "Screens" table and binds it through oBSScreens. oBSScreens is the source
        ' whose ListChanged sets the pending flag.
        oSqlDataAdapterScreens.Fill(dsScreens, "Screens")
        oBSScreens.DataSource = dsScreens
        oBSScreens.DataMember = "Screens"

        dgvScreens.DataSource = oBSScreens

    End Sub

    ''' <summary>
    ''' Uses the same pattern as the screens grid. ScreenId is hidden here because
    ''' DefaultValuesNeeded fills it from nCurrentScreen rather than letting the user type it.
    ''' </summary>
    Private Sub SetupSectionsGrid()
        'NOTE:
        'If I remove the addition of dgvcol.ValueType, then when I click the add-row line at the bottom 
        'of the grid, the value for SortOrder appears as DBNull

        Dim dgvcol As DataGridViewTextBoxColumn

        dgvSections.AutoGenerateColumns = False

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "Id"
        dgvcol.HeaderText = "Id"
        dgvcol.DataPropertyName = "Id"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "ScreenId"
        dgvcol.HeaderText = "ScreenId"
        dgvcol.DataPropertyName = "ScreenId"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "ServerId"
        dgvcol.HeaderText = "ServerId"
        dgvcol.DataPropertyName = "ServerId"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Name"
        dgvcol.HeaderText = "Name"
        dgvcol.DataPropertyName = "Name"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ValueType = GetType(Double)
        dgvcol.Name = "SortOrder"
        dgvcol.HeaderText = "SortOrder"
        dgvcol.DataPropertyName = "SortOrder"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Prefix"
        dgvcol.HeaderText = "Prefix"
        dgvcol.DataPropertyName = "Prefix"
        dgvSections.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Suffix"
        dgvcol.HeaderText = "Suffix"
        dgvcol.DataPropertyName = "Suffix"
        dgvSections.Columns.Add(dgvcol)

        ' The value is stored as 0 or 1, and a DBNull shows as the indeterminate state. The column
        ' is present only when the same flag also adds RollCalibration to the sections insert.
        If m_bIncludesRollCalibration Then
            Dim dgvChkCol As New DataGridViewCheckBoxColumn()
            dgvChkCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvChkCol.FalseValue = 0
            dgvChkCol.TrueValue = 1
            dgvChkCol.IndeterminateValue = Convert.DBNull
            dgvChkCol.HeaderText = "Roll Calibration"
            dgvChkCol.Name = "RollCalibration"
            dgvChkCol.DataPropertyName = "RollCalibration"
            dgvSections.Columns.Add(dgvChkCol)
        End If

        For n As Integer = 0 To dgvSections.Columns.Count - 1
            dgvSections.Columns(n).Width = FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\Overviews", "dgvSections" & n, dgvSections.Columns(n).Width, False)
        Next

    End Sub

    ''' <summary>
    ''' UPDATE and DELETE come from the command builder, and INSERT is hand-built with an identity
    ''' output. The INSERT sends ShowStatus, which has no grid column, so its value comes only from
    ''' what the DataRow already holds.
    ''' </summary>
    Private Sub LoadSections()
        Dim oParam As SqlClient.SqlParameter
        Dim oSqlCommandBuilder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(Me.oSqlDataAdapterSections)

        oSqlDataAdapterSections.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
        oSqlDataAdapterSections.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()

        ' The two variants differ only in the trailing RollCalibration field, which is @p8. They
        ' must stay in step with the optional check column in SetupSectionsGrid.
        If m_bIncludesRollCalibration Then
            oSqlDataAdapterSections.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewSections] ([ScreenId], [ServerId], [Name], [SortOrder], [Prefix], [Suffix], [ShowStatus], [RollCalibration]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8); Select @Id=SCOPE_IDENTITY();",
                oSqlDataAdapterSections.SelectCommand.Connection)

            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Name")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p4", SqlDbType.Float, 0, "SortOrder")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Prefix")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "Suffix")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p7", SqlDbType.Bit, 0, "ShowStatus")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p8", SqlDbType.Bit, 0, "RollCalibration")

            oParam = oSqlDataAdapterSections.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oParam.Direction = ParameterDirection.Output
        Else
            oSqlDataAdapterSections.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewSections] ([ScreenId], [ServerId], [Name], [SortOrder], [Prefix], [Suffix], [ShowStatus]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7); Select @Id=SCOPE_IDENTITY();",
                oSqlDataAdapterSections.SelectCommand.Connection)

            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "ServerId")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p3", SqlDbType.VarChar, 0, "Name")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p4", SqlDbType.Float, 0, "SortOrder")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Prefix")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "Suffix")
            oSqlDataAdapterSections.InsertCommand.Parameters.Add("@p7", SqlDbType.Bit, 0, "ShowStatus")

            oParam = oSqlDataAdapterSections.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            oParam.Direction = ParameterDirection.Output
        End If

        ' Loads all sections for the server. Which screen's sections are shown is decided later by
        ' oBSSections.Filter.
        oSqlDataAdapterSections.Fill(dsSections, "Sections")
        oBSSections.DataSource = dsSections
        oBSSections.DataMember = "Sections"
        dgvSections.DataSource = oBSSections

    End Sub

    ''' <summary>
    ''' Builds the column grid by hand. It includes a column-type dropdown backed by a local lookup
    ''' table, two color-string columns, bargraph settings, and the optional RollCalibration and
    ''' SPAD check columns.
    ''' </summary>
    Private Sub SetupColumnsGrid()
        Dim dgvcol As DataGridViewTextBoxColumn

        dgvColumns.AutoGenerateColumns = False

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "Id"
        dgvcol.HeaderText = "Id"
        dgvcol.DataPropertyName = "Id"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "ScreenId"
        dgvcol.HeaderText = "ScreenId"
        dgvcol.DataPropertyName = "ScreenId"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ReadOnly = True
        dgvcol.Visible = False
        dgvcol.Name = "ServerId"
        dgvcol.HeaderText = "ServerId"
        dgvcol.DataPropertyName = "ServerId"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Title"
        dgvcol.HeaderText = "Title"
        dgvcol.DataPropertyName = "Title"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "Units"
        dgvcol.HeaderText = "Units"
        dgvcol.DataPropertyName = "Units"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.Name = "FormatString"
        dgvcol.HeaderText = "Format String"
        dgvcol.DataPropertyName = "FormatString"
        dgvColumns.Columns.Add(dgvcol)

        Dim dcColumn As DataColumn

        ' An in-memory lookup with five entries. Each display name is paired with the integer
        ' value of an e_OverviewColumnTypes member, so the grid stores that integer in
        ' OverviewColumnTypeId while showing the name.
        Dim dsColumnTypes = New DataSet()

        Dim dtColumnTypes As New DataTable("OverviewColumnTypes")
        dcColumn = New DataColumn()
        dcColumn.DataType = System.Type.GetType("System.String")
        dcColumn.ColumnName = "Name"
        dtColumnTypes.Columns.Add(dcColumn)

        dcColumn = New DataColumn()
        dcColumn.DataType = System.Type.GetType("System.Int32")
        dcColumn.ColumnName = "Id"
        dtColumnTypes.Columns.Add(dcColumn)
        dsColumnTypes.Tables.Add(dtColumnTypes)

        Dim drColumnType As DataRow
        drColumnType = dsColumnTypes.Tables("OverviewColumnTypes").NewRow
        drColumnType("Name") = "Caption Feedback"
        drColumnType("Id") = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionFeedback)
        dsColumnTypes.Tables("OverviewColumnTypes").Rows.Add(drColumnType)

        drColumnType = dsColumnTypes.Tables("OverviewColumnTypes").NewRow
        drColumnType("Name") = "Value Feedback"
        drColumnType("Id") = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.ValueFeedback)
        dsColumnTypes.Tables("OverviewColumnTypes").Rows.Add(drColumnType)


        drColumnType = dsColumnTypes.Tables("OverviewColumnTypes").NewRow
        drColumnType("Name") = "Caption PB Feedback"
        drColumnType("Id") = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.CaptionPushbutton)
        dsColumnTypes.Tables("OverviewColumnTypes").Rows.Add(drColumnType)


        drColumnType = dsColumnTypes.Tables("OverviewColumnTypes").NewRow
        drColumnType("Name") = "Setpoint"
        drColumnType("Id") = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.Setpoint)
        dsColumnTypes.Tables("OverviewColumnTypes").Rows.Add(drColumnType)

        drColumnType = dsColumnTypes.Tables("OverviewColumnTypes").NewRow
        drColumnType("Name") = "Sectional Control"
        drColumnType("Id") = CInt(FendaTo.UHMIControls.e_OverviewColumnTypes.SectionControl)
        dsColumnTypes.Tables("OverviewColumnTypes").Rows.Add(drColumnType)

        Dim dgvccolOverviewColumnTypeId = New DataGridViewComboBoxColumn()
        dgvccolOverviewColumnTypeId.SortMode = DataGridViewColumnSortMode.Automatic
        dgvccolOverviewColumnTypeId.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        dgvccolOverviewColumnTypeId.DataSource = dsColumnTypes.Tables("OverviewColumnTypes")
        dgvccolOverviewColumnTypeId.DisplayMember = "Name"
        dgvccolOverviewColumnTypeId.ValueMember = "Id"
        ' Shows a blank cell when OverviewColumnTypeId is DBNull, as on a new row, instead of a
        ' value with no matching dropdown entry.
        dgvccolOverviewColumnTypeId.DefaultCellStyle.NullValue = ""
        dgvccolOverviewColumnTypeId.Name = "OverviewColumnTypeId"
        dgvccolOverviewColumnTypeId.HeaderText = "Column Type"
        dgvccolOverviewColumnTypeId.DataPropertyName = "OverviewColumnTypeId"
        dgvColumns.Columns.Add(dgvccolOverviewColumnTypeId)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ValueType = GetType(Double)
        dgvcol.Name = "SortOrder"
        dgvcol.HeaderText = "SortOrder"
        dgvcol.DataPropertyName = "SortOrder"
        dgvColumns.Columns.Add(dgvcol)

        ' Colors are stored as strings. New rows start with "ControlText" and "Control" from
        ' DefaultValuesNeeded.
        Dim dgvcolfore As New DataGridViewColorStringColumn()
        dgvcolfore.ValueType = GetType(String)
        dgvcolfore.Name = "ForegroundColor"
        dgvcolfore.HeaderText = "Default Foreground Color"
        dgvcolfore.DataPropertyName = "ForegroundColor"
        dgvColumns.Columns.Add(dgvcolfore)

        Dim dgvcolback As New DataGridViewColorStringColumn()
        dgvcolback.ValueType = GetType(String)
        dgvcolback.Name = "BackgroundColor"
        dgvcolback.HeaderText = "Default Background Color"
        dgvcolback.DataPropertyName = "BackgroundColor"

        dgvColumns.Columns.Add(dgvcolback)

        ' Stored as 0 or 1 so that it fits the Bit parameter @p9 in the insert command.
        Dim dgvChkCol As New DataGridViewCheckBoxColumn()
        dgvChkCol.SortMode = DataGridViewColumnSortMode.Automatic
        dgvChkCol.FalseValue = 0
        dgvChkCol.TrueValue = 1
        dgvChkCol.IndeterminateValue = Convert.DBNull
        dgvChkCol.HeaderText = "Use Bargraph"
        dgvChkCol.Name = "BargraphEnabled"
        dgvChkCol.DataPropertyName = "BargraphEnabled"
        dgvColumns.Columns.Add(dgvChkCol)

        ' Min and Max are typed Double to match the Float parameters @p10 and @p11.
        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ValueType = GetType(Double)
        dgvcol.Name = "BargraphMin"
        dgvcol.HeaderText = "Min"
        dgvcol.DataPropertyName = "BargraphMin"
        dgvColumns.Columns.Add(dgvcol)

        dgvcol = New DataGridViewTextBoxColumn()
        dgvcol.ValueType = GetType(Double)
        dgvcol.Name = "BargraphMax"
        dgvcol.HeaderText = "Max"
        dgvcol.DataPropertyName = "BargraphMax"
        dgvColumns.Columns.Add(dgvcol)

        ' The optional columns are added last, RollCalibration before SPAD. Their positions, and
        ' so their registry width keys, change with which flags are set.
        If m_bIncludesRollCalibration Then
            dgvChkCol = New DataGridViewCheckBoxColumn()
            dgvChkCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvChkCol.FalseValue = 0
            dgvChkCol.TrueValue = 1
            dgvChkCol.IndeterminateValue = Convert.DBNull
            dgvChkCol.HeaderText = "Roll Calibration"
            dgvChkCol.Name = "RollCalibration"
            dgvChkCol.DataPropertyName = "RollCalibration"
            dgvColumns.Columns.Add(dgvChkCol)
        End If

        If m_bIncludesSPAD Then
            dgvChkCol = New DataGridViewCheckBoxColumn()
            dgvChkCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvChkCol.FalseValue = 0
            dgvChkCol.TrueValue = 1
            dgvChkCol.IndeterminateValue = Convert.DBNull
            dgvChkCol.HeaderText = "SPAD"
            dgvChkCol.Name = "SPAD"
            dgvChkCol.DataPropertyName = "SPAD"
            dgvColumns.Columns.Add(dgvChkCol)
        End If

        For n As Integer = 0 To dgvColumns.Columns.Count - 1
            dgvColumns.Columns(n).Width = FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\Overviews", "dgvColumns" & n, dgvColumns.Columns(n).Width, False)
        Next

    End Sub

    Private Sub LoadColumns()
        Dim oParam As SqlClient.SqlParameter

        Dim oSqlCommandBuilder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(Me.oSqlDataAdapterColumns)

        oSqlDataAdapterColumns.UpdateCommand = oSqlCommandBuilder.GetUpdateCommand()
        oSqlDataAdapterColumns.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand()

        ' The nesting must match the optional check columns in SetupColumnsGrid, so that each
        ' field sent on insert has a matching grid column and DataRow column.
        If m_bIncludesRollCalibration Then
            If m_bIncludesSPAD Then
                oSqlDataAdapterColumns.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewColumns] ([ScreenId], [OverviewColumnTypeId], [ServerId], [Title], [Units], [FormatString], [ForegroundColor], [BackgroundColor], [BargraphEnabled], [BargraphMin], [BargraphMax], [SortOrder], [RollCalibration], [SPAD]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14); Select @Id=SCOPE_IDENTITY();",
                  oSqlDataAdapterColumns.SelectCommand.Connection)

                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "OverviewColumnTypeId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "ServerId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Title")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Units")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "FormatString")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "ForegroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "BackgroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p9", SqlDbType.Bit, 0, "BargraphEnabled")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p10", SqlDbType.Float, 0, "BargraphMin")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p11", SqlDbType.Float, 0, "BargraphMax")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p12", SqlDbType.Float, 0, "SortOrder")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p13", SqlDbType.Bit, 0, "RollCalibration")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p14", SqlDbType.Bit, 0, "SPAD")

                oParam = oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                oParam.Direction = ParameterDirection.Output
            Else
                oSqlDataAdapterColumns.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewColumns] ([ScreenId], [OverviewColumnTypeId], [ServerId], [Title], [Units], [FormatString], [ForegroundColor], [BackgroundColor], [BargraphEnabled], [BargraphMin], [BargraphMax], [SortOrder], [RollCalibration]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13); Select @Id=SCOPE_IDENTITY();",
                      oSqlDataAdapterColumns.SelectCommand.Connection)

                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "OverviewColumnTypeId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "ServerId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Title")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Units")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "FormatString")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "ForegroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "BackgroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p9", SqlDbType.Bit, 0, "BargraphEnabled")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p10", SqlDbType.Float, 0, "BargraphMin")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p11", SqlDbType.Float, 0, "BargraphMax")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p12", SqlDbType.Float, 0, "SortOrder")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p13", SqlDbType.Bit, 0, "RollCalibration")

                oParam = oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                oParam.Direction = ParameterDirection.Output
            End If
        Else
            If m_bIncludesSPAD Then
                oSqlDataAdapterColumns.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewColumns] ([ScreenId], [OverviewColumnTypeId], [ServerId], [Title], [Units], [FormatString], [ForegroundColor], [BackgroundColor], [BargraphEnabled], [BargraphMin], [BargraphMax], [SortOrder], [SPAD]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13); Select @Id=SCOPE_IDENTITY();",
                  oSqlDataAdapterColumns.SelectCommand.Connection)

                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "OverviewColumnTypeId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "ServerId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Title")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Units")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "FormatString")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "ForegroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "BackgroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p9", SqlDbType.Bit, 0, "BargraphEnabled")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p10", SqlDbType.Float, 0, "BargraphMin")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p11", SqlDbType.Float, 0, "BargraphMax")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p12", SqlDbType.Float, 0, "SortOrder")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p13", SqlDbType.Bit, 0, "SPAD")

                oParam = oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                oParam.Direction = ParameterDirection.Output
            Else
                oSqlDataAdapterColumns.InsertCommand = New SqlClient.SqlCommand("INSERT INTO [OverviewColumns] ([ScreenId], [OverviewColumnTypeId], [ServerId], [Title], [Units], [FormatString], [ForegroundColor], [BackgroundColor], [BargraphEnabled], [BargraphMin], [BargraphMax], [SortOrder]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12); Select @Id=SCOPE_IDENTITY();",
                      oSqlDataAdapterColumns.SelectCommand.Connection)

                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ScreenId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "OverviewColumnTypeId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "ServerId")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p4", SqlDbType.VarChar, 0, "Title")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p5", SqlDbType.VarChar, 0, "Units")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p6", SqlDbType.VarChar, 0, "FormatString")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p7", SqlDbType.VarChar, 0, "ForegroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "BackgroundColor")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p9", SqlDbType.Bit, 0, "BargraphEnabled")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p10", SqlDbType.Float, 0, "BargraphMin")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p11", SqlDbType.Float, 0, "BargraphMax")
                oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@p12", SqlDbType.Float, 0, "SortOrder")

                oParam = oSqlDataAdapterColumns.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
                oParam.Direction = ParameterDirection.Output
            End If
        End If

        ' Loads every column row for the server. The per-screen view comes from the filter that
        ' the screen handlers place on oBSColumns.
        oSqlDataAdapterColumns.Fill(dsColumns, "Columns")
        oBSColumns.DataSource = dsColumns
        oBSColumns.DataMember = "Columns"
        dgvColumns.DataSource = oBSColumns
    End Sub

    ''' <summary>
    ''' Saves widths under the same index-based keys that the Setup methods read. A saved width is
    ''' applied to the column at the same position on the next open.
    ''' </summary>
    Private Sub frmOverviews_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        For n = 0 To dgvScreens.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\Overviews", "dgvScreens" & n, dgvScreens.Columns(n).Width)
        Next

        For n = 0 To dgvSections.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\Overviews", "dgvSections" & n, dgvSections.Columns(n).Width)
        Next

        For n = 0 To dgvColumns.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\Overviews", "dgvColumns" & n, dgvColumns.Columns(n).Width)
        Next
    End Sub

    ''' <summary>
    ''' A reader over a one-row query returns the table's column schema even when the table has no
    ''' rows. Any failure is swallowed and both flags keep their current values, which are False on
    ''' first use, so the grids and inserts leave out the optional fields.
    ''' </summary>
    Private Sub GetOverviewColumnFlags()

        Try
            Using oReader As SqlClient.SqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From OverviewColumns", gsConnectionString, 30)
                Dim dt = oReader.GetSchemaTable()

                m_bIncludesRollCalibration = IncludesColumn(dt, "RollCalibration")
                m_bIncludesSPAD = IncludesColumn(dt, "SPAD")
            End Using

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' GetOverviewColumnFlags must run before any Setup or Load step, because the flags it sets
    ''' decide which grid columns and INSERT variants are built. Each Setup runs before its Load so
    ''' the columns exist before the grid is bound with AutoGenerateColumns off.
    ''' </summary>
    Private Sub frmOverviews_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Called before any screen data is read, so the screens fill below sees whatever it has
        ' written.
        UpdateScreenSortOrder()
        ' Built here instead of at declaration, after the UpdateScreenSortOrder call.
        oSqlDataAdapterScreens = New System.Data.SqlClient.SqlDataAdapter(sScreenQuery, gsConnectionString)

        GetOverviewColumnFlags()

        SetupScreensGrid()
        LoadScreens()

        SetupSectionsGrid()
        LoadSections()

        SetupColumnsGrid()
        LoadColumns()

    End Sub

    ''' <summary>
    ''' Entering any cell of a saved screen row records its Id and filters both child grids. For
    ''' example, Id 7 gives "[screenid]=7". A new, unsaved row has a DBNull Id, so the previous
    ''' filter and nCurrentScreen stay in place.
    ''' </summary>
    Private Sub dgvScreens_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvScreens.CellEnter

        Dim sFilter As String

        If Not IsDBNull(dgvScreens.Rows(e.RowIndex).Cells("Id").Value) Then
            nCurrentScreen = dgvScreens.Rows(e.RowIndex).Cells("Id").Value
            sFilter = "[screenid]=" & nCurrentScreen
            oBSSections.Filter = sFilter
            oBSColumns.Filter = sFilter
        End If

    End Sub

    Private Sub dgvSections_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSections.CellEnter


    End Sub

    ''' <summary>
    ''' Opening the editor as soon as a color cell is entered means one click starts a color edit.
    ''' BeginEdit(True) also selects the cell's current text.
    ''' </summary>
    Private Sub dgvColumns_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvColumns.CellEnter

        If dgvColumns.Columns(e.ColumnIndex).Name = "ForegroundColor" OrElse dgvColumns.Columns(e.ColumnIndex).Name = "BackgroundColor" Then
            dgvColumns.BeginEdit(True)
        End If

    End Sub

    ''' <summary>
    ''' ServerId is hidden and read-only, so new screen rows get it only from this default.
    ''' </summary>
    Private Sub dgvScreens_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvScreens.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    ''' <summary>
    ''' New sections join the screen currently chosen. If no saved screen has been chosen yet,
    ''' nCurrentScreen is -1.
    ''' </summary>
    Private Sub dgvSections_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvSections.DefaultValuesNeeded
        e.Row.Cells("ScreenId").Value = nCurrentScreen
        e.Row.Cells("ServerId").Value = gnServerId
    End Sub

    ''' <summary>
    ''' Does the same filtering as CellEnter when the row selection changes. SelectedRows holds only
    ''' fully selected rows, so a nonzero count is treated as True, and a zero count leaves the
    ''' filter unchanged.
    ''' </summary>
    Private Sub dgvScreens_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvScreens.SelectionChanged

        Dim sFilter As String

        If dgvScreens.SelectedRows.Count Then
            If Not IsDBNull(dgvScreens.SelectedRows(0).Cells("Id").Value) Then
                nCurrentScreen = dgvScreens.SelectedRows(0).Cells("Id").Value
                sFilter = "[screenid]=" & nCurrentScreen
                oBSSections.Filter = sFilter
                oBSColumns.Filter = sFilter
            End If
        End If

    End Sub

    ' Code added on 3/13/09 to handle update transactions 

    Private Sub oBSScreens_ListChanged(sender As Object, e As ComponentModel.ListChangedEventArgs) Handles oBSScreens.ListChanged

        ' ListChanged also fires for resets and filter changes. The flag is set only when the
        ' dataset really holds unsaved edits.
        If dsScreens.HasChanges Then bScreensUpdatePending = True

    End Sub

    ''' <summary>
    ''' Update sends an INSERT, UPDATE or DELETE for each changed row in "Screens", and
    ''' AcceptChanges then marks every row unchanged. If Update throws, the flag stays True, so the
    ''' write is tried again on the next validated row.
    ''' </summary>
    Private Sub dgvScreens_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvScreens.RowValidated

        If bScreensUpdatePending Then
            oSqlDataAdapterScreens.Update(dsScreens, "Screens")
            dsScreens.AcceptChanges()
            bScreensUpdatePending = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the sections flag only while dsSections holds unsaved edits, for the same reason as the
    ''' screens handler.
    ''' </summary>
    Private Sub oBSSections_ListChanged(sender As Object, e As ComponentModel.ListChangedEventArgs) Handles oBSSections.ListChanged

        If dsSections.HasChanges Then bSectionsUpdatePending = True

    End Sub

    Private Sub dgvSections_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvSections.RowValidated

        If bSectionsUpdatePending Then
            oSqlDataAdapterSections.Update(dsSections, "Sections")
            dsSections.AcceptChanges()
            bSectionsUpdatePending = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the columns flag only while dsColumns holds unsaved edits.
    ''' </summary>
    Private Sub oBSColumns_ListChanged(sender As Object, e As ComponentModel.ListChangedEventArgs) Handles oBSColumns.ListChanged

        If dsColumns.HasChanges Then bColumnsUpdatePending = True

    End Sub


    ''' <summary>
    ''' With a handler attached, the grid does not show its default data-error dialog. The arguments
    ''' are left as they are.
    ''' </summary>
    Private Sub dgvColumns_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvColumns.DataError
    End Sub

    Private Sub dgvScreens_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvScreens.DataError
    End Sub

    Private Sub dgvSections_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvSections.DataError
    End Sub

    ''' <summary>
    ''' New column rows take the current screen and server, plus default color names matching the
    ''' system colors ControlText and Control.
    ''' </summary>
    Private Sub dgvColumns_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvColumns.DefaultValuesNeeded
        e.Row.Cells("ScreenId").Value = nCurrentScreen
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("ForegroundColor").Value = "ControlText"
        e.Row.Cells("BackgroundColor").Value = "Control"

    End Sub

    ''' <summary>
    ''' Added this because when this routine was called, the pagedown command behaved badly
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvColumns_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvColumns.RowValidated

        ' Keeps the first visible row index from before the write. If Update or AcceptChanges
        ' scrolls the grid, the same position can then be restored.
        Dim nSavedRow As Integer = dgvColumns.FirstDisplayedScrollingRowIndex
        ' Trace output that numbers each call to this handler.
        Console.WriteLine("dgvColumns_RowValidated," & nCounter)
        nCounter += 1

        If bColumnsUpdatePending Then
            oSqlDataAdapterColumns.Update(dsColumns, "Columns")
            dsColumns.AcceptChanges()
            bColumnsUpdatePending = False
            ' Scrolls back only when the position has moved, so an unchanged view is left alone.
            If dgvColumns.FirstDisplayedScrollingRowIndex <> nSavedRow Then dgvColumns.FirstDisplayedScrollingRowIndex = nSavedRow
        End If

    End Sub

    ''' <summary>
    ''' Screens take 20% and sections 40% of the form height left after the screens label and two
    ''' 10-pixel gaps. The columns grid fills the remaining space. For example, a height of 600 with
    ''' a 20-pixel label leaves 570, giving 114 for screens and 228 for sections. Each grid's left
    ''' offset is used as the margin on both sides of the form width.
    ''' </summary>
    Private Sub frmOverviews_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        dgvScreens.Height = 0.2 * (Me.Height - 10 - lblScreens.Height - 10)

        lblSections.Top = dgvScreens.Top + dgvScreens.Height + 10
        dgvSections.Top = lblSections.Top + lblSections.Height + 10
        dgvScreens.Width = Me.Width - 2 * dgvScreens.Left

        dgvSections.Height = 0.4 * (Me.Height - 10 - lblScreens.Height - 10)
        dgvSections.Width = Me.Width - 2 * dgvSections.Left

        lblColumns.Top = dgvSections.Top + dgvSections.Height + 10
        dgvColumns.Top = lblColumns.Top + lblColumns.Height + 10
        dgvColumns.Width = Me.Width - 2 * dgvColumns.Left
        dgvColumns.Height = Me.Height - dgvColumns.Top - 10

    End Sub

End Class
