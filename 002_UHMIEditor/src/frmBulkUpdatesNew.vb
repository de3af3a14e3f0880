' Gives a grid for bulk editing of tag rows (Type 0) in the Variables table for the current
' server, and for filtering those rows and writing back to the database. On load, the code first
' finds out which optional columns the Variables table has, then builds the grid columns and
' lookup tables, then loads the rows and derives an InputOutput column from Flags. Last, it copies
' the lookup tables into separate sets for the filter combos and the new-value combos. The filter
' controls build a SELECT into txtSQLQuery, and btnSetQuery_Click runs it to refill dsUHMITags.
' btnUpdate_Click writes one chosen value into every loaded row. Each save path goes through the
' shared oSqlDataAdapter and dsUHMITags pair. The bUpdatePending flag and the LightGreen colour of
' btnBuildAndSet carry state between event handlers.
Imports System.Data.SqlClient

Public Class frmBulkUpdatesNew

    'The oDS uses the core variable types to limit the result sets when building lookups.
    'The oDSNew set doesn't have the restriction applied.  The additional comboboxes that
    'end in _NewValue are the useful combos for those result sets.
    Dim oDSTrends As New DataSet
    Dim oDSDataTypes As New DataSet
    Dim oDSEventCategories As New DataSet
    Dim oDSMessages As New DataSet
    Dim oDSGroups As New DataSet
    ''' <summary>
    ''' The five Filter sets get their real contents only in _Load, as copies of the base lookups
    ''' that include the added &lt;None&gt; row. Their tables feed the filter combos that
    ''' btnBuildAndSet_Click reads.
    ''' </summary>
    Dim oDSTrendsFilter As New DataSet
    Dim oDSDataTypesFilter As New DataSet
    Dim oDSEventCategoriesFilter As New DataSet
    Dim oDSMessagesFilter As New DataSet
    Dim oDSGroupsFilter As New DataSet
    ''' <summary>
    ''' These sets are not created here because _Load assigns each one from Copy of the matching
    ''' base set. That happens after SetupUHMITagsGrid has added the &lt;None&gt; row, so until then
    ''' they are Nothing.
    ''' </summary>
    Dim oDSNewTrends As DataSet
    Dim oDSNewDataTypes As DataSet
    Dim oDSNewEventCategories As DataSet
    Dim oDSNewMessages As DataSet
    Dim oDSNewGroups As DataSet
    ''' <summary>
    ''' IncludesColumn() sets both flags before the grid and the adapter commands are built. They
    ''' decide which extra grid columns exist, which of the four UPDATE/INSERT text variants is
    ''' used, and which parameters are added.
    ''' </summary>
    Dim m_bIncludesEventClassMask As Boolean = False
    Dim m_bIncludesEventFlags As Boolean = False
    ''' <summary>
    ''' Holds the single "Variables" table. The grid reads it through oBSUHMITags, and every save
    ''' and refill path uses it. DataSet.Clear removes rows but keeps columns, so the InputOutput
    ''' column added once in LoadUHMITags stays in place for later refills.
    ''' </summary>
    Dim dsUHMITags As New DataSet
    ''' <summary>
    ''' Built once, when the form object is created, so the server id is captured at that moment.
    ''' The IsNot Nothing guard covers the case where the checkbox does not exist yet; the fallback
    ''' is ordering by Parent, Name. _Load copies this text into txtSQLQuery as the starting query.
    ''' </summary>
    Dim sDefaultSQL As String = "Select V.*, M.OutputSize As OutputSize From Variables V Left Join Messages M On M.Id = V.MessageId " &
                                "Where V.Type=0 And V.ServerId=" & gnServerId &
                                " Order By " & IIf(chkOrderByLocation IsNot Nothing AndAlso chkOrderByLocation.Checked, "V.MessageId, V.ByteOffset, V.BitOffset", "V.Parent, V.Name")
    ''' <summary>
    ''' The one adapter behind every read and write on this form. btnSetQuery_Click replaces its
    ''' select text. LoadUHMITags gives it explicit update, insert and delete commands on the select
    ''' command's connection.
    ''' </summary>
    Dim oSqlDataAdapter As New SqlDataAdapter(sDefaultSQL, gsConnectionString)
    ''' <summary>
    ''' Set by the ListChanged handler only when the dataset has real changes. The row-leave,
    ''' user-delete and grid-refill paths clear it after they push changes, so RowValidated saves
    ''' only when something is outstanding.
    ''' </summary>
    Dim bUpdatePending As Boolean = False

    ''' <summary>
    ''' Looks up a stored procedure by name in sysobjects; type 'P' means procedure. Returns True
    ''' when at least one row comes back. If the query throws, the empty Catch lets the function
    ''' fall through and return the default False. The Finally block closes the reader in both
    ''' cases.
    ''' </summary>
    Private Function RoutineExists(sRoutineName As String) As Boolean
        Dim oSqlDataReader As SqlDataReader = Nothing
        Try
            oSqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Name From sysobjects Where Name = '" & sRoutineName & "' And Type = 'P'", gsConnectionString, 30)
            If oSqlDataReader.Read Then Return True Else Return False
        Catch ex As Exception
        Finally
            If oSqlDataReader IsNot Nothing AndAlso Not oSqlDataReader.IsClosed Then oSqlDataReader.Close()
        End Try
    End Function

    Private Sub btnUpdateTrend_Click(sender As Object, e As EventArgs) Handles btnUpdateTrend.Click
        Dim sSQL As String = ""
        ' Prefers the server-scoped procedure and passes gnServerId to it. If that procedure is
        ' absent, it runs the unscoped one with no arguments.
        If RoutineExists("spUpdateTrendByServer") Then
            sSQL = "spUpdateTrendByServer " & gnServerId
        Else
            sSQL = "spUpdateTrend"
        End If
        Dim oSqlDataReader As SqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
        ' The procedure's first result row, first column, is read as the count of changed records.
        ' If no row comes back, no message is shown.
        If oSqlDataReader.Read Then
            MsgBox(FendaToCommon.ADOSupport.GetCleanIntegerValue(oSqlDataReader(0)) & " records updated.")
        End If
        ' Re-runs whatever query text is current so that the grid shows the values the procedure
        ' changed. Passing Nothing is enough because the handler never reads its arguments.
        btnSetQuery_Click(Nothing, Nothing)
    End Sub
    Private Sub btnUpdateEvents_Click(sender As Object, e As EventArgs) Handles btnUpdateEvents.Click
        Dim sSQL As String = ""
        ' Same selection rule as the trend update: the server-scoped routine with gnServerId if it
        ' exists, otherwise the plain one. The grid is then refreshed the same way.
        If RoutineExists("spUpdateEventsByServer") Then
            sSQL = "spUpdateEventsByServer " & gnServerId
        Else
            sSQL = "spUpdateEvents"
        End If
        Dim oSqlDataReader As SqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn(sSQL, gsConnectionString, 30)
        If oSqlDataReader.Read Then
            MsgBox(FendaToCommon.ADOSupport.GetCleanIntegerValue(oSqlDataReader(0)) & " records updated.")
        End If
        btnSetQuery_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns a recursive query that lists every group row (Type 1) with its full path as Name.
    ''' The SetupUHMITagsGrid group lookup and, through copies, the group filter and new-value
    ''' combos are built from it.
    ''' </summary>
    Private Function GetGroupsSQL() As String

        Dim sSQL As String = "Select * From Variables Where Type=1 And ServerId = " & gnServerId

        Dim sSQL_Hierarchy As String = ""
        sSQL_Hierarchy &= "WITH Groups_CTE AS "
        sSQL_Hierarchy &= "( "
        ' Both halves of a recursive CTE must produce identical column types, so the anchor and
        ' the recursive Name are cast to the same Varchar(8000). The anchor takes top-level
        ' groups, those whose Parent is 0, at Level 0.
        sSQL_Hierarchy &= "SELECT Id, Cast(Name As Varchar(8000)) As Name, Parent, 0 As Level "
        sSQL_Hierarchy &= "FROM Variables "
        sSQL_Hierarchy &= "WHERE Parent = 0 And Type = 1 "

        sSQL_Hierarchy &= "UNION ALL "

        ' Each step joins a child group to an already-found parent and prefixes the parent's path.
        ' For example, a root group "Area1" containing group "Pumps" yields "Area1\Pumps" at Level
        ' 1, and a group inside that yields a three-part path at Level 2.
        sSQL_Hierarchy &= "SELECT e.Id, Cast(m.Name + '\' + e.Name as Varchar(8000)), e.Parent, Level + 1 "
        sSQL_Hierarchy &= "FROM Variables e "
        sSQL_Hierarchy &= "INNER JOIN Groups_CTE m "
        sSQL_Hierarchy &= "ON e.Parent = m.Id "
        sSQL_Hierarchy &= "Where(e.Type = 1) "

        sSQL_Hierarchy &= ") "

        ' Ordering by the full path puts each parent directly before its children, since "Area1"
        ' sorts ahead of "Area1\Pumps".
        sSQL_Hierarchy &= "Select * From Groups_CTE Order By Name"

        sSQL = sSQL_Hierarchy

        Console.WriteLine(sSQL)
        Return sSQL

    End Function


    ''' <summary>
    ''' Defines every grid column by hand and builds the lookup tables behind the combo columns. It
    ''' must run before LoadUHMITags binds the data, and before _Load copies the lookup sets, so
    ''' that the copies contain the added &lt;None&gt; rows. Column Name values matter because other
    ''' handlers address cells by name.
    ''' </summary>
    Private Sub SetupUHMITagsGrid()
        ' With auto-generation off, only the columns added below appear. Other data columns, such
        ' as Flags, Alias, UserItem1 and OutputSize, stay in the table and in the save commands
        ' but are not shown.
        dgvUHMITags.AutoGenerateColumns = False

        '-- Group
        oDSGroups = GetDataSet(GetGroupsSQL(), "Groups", gsConnectionString)
        'Add empty row for none selected
        Dim oDRGroup As DataRow = oDSGroups.Tables("Groups").NewRow
        oDRGroup("Name") = "<None>"
        ' The group placeholder uses Id 0 rather than DBNull because top-level tags store Parent =
        ' 0. The same 0 is what DefaultValuesNeeded gives new rows and what the group filter turns
        ' into "V.Parent = 0".
        oDRGroup("Id") = 0
        oDSGroups.Tables("Groups").Rows.Add(oDRGroup)
        Dim oDataGridViewComboBoxColumn As DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSGroups.Tables("Groups")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "Parent"
        oDataGridViewComboBoxColumn.HeaderText = "Group"
        oDataGridViewComboBoxColumn.DataPropertyName = "Parent"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)

        Dim oDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "Name"
        oDataGridViewTextBoxColumn.HeaderText = "Name"
        oDataGridViewTextBoxColumn.DataPropertyName = "Name"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "BaseTag"
        oDataGridViewTextBoxColumn.HeaderText = "Base Tag"
        oDataGridViewTextBoxColumn.DataPropertyName = "BaseTag"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "Scope"
        oDataGridViewTextBoxColumn.HeaderText = "Scope"
        oDataGridViewTextBoxColumn.DataPropertyName = "Scope"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        '-- Trend
        oDSTrends = GetDataSet("Select * From Trends Where ServerId = " & gnServerId, "Trends", gsConnectionString)
        'Add empty row for none selected
        Dim oDRTrend As DataRow = oDSTrends.Tables("Trends").NewRow
        oDRTrend("Name") = "<None>"
        ' Trend, event category, data type and message placeholders use DBNull as their Id. A tag
        ' whose foreign key is NULL therefore shows the placeholder text, and choosing it in a
        ' combo writes NULL back.
        oDRTrend("Id") = DBNull.Value
        oDSTrends.Tables("Trends").Rows.Add(oDRTrend)
        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSTrends.Tables("Trends")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "TrendId"
        oDataGridViewComboBoxColumn.HeaderText = "Trend"
        oDataGridViewComboBoxColumn.DataPropertyName = "TrendId"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)


        'Event Category
        oDSEventCategories = GetDataSet("Select * From EventCategories Where ServerId = " & gnServerId, "EventCategories", gsConnectionString)
        'Add empty row for none selected
        Dim oDREventCategory As DataRow = oDSEventCategories.Tables("EventCategories").NewRow
        oDREventCategory("Name") = "<None>"
        oDREventCategory("Id") = DBNull.Value
        oDSEventCategories.Tables("EventCategories").Rows.Add(oDREventCategory)
        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSEventCategories.Tables("EventCategories")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "EventCategoryId"
        oDataGridViewComboBoxColumn.HeaderText = "Event"
        oDataGridViewComboBoxColumn.DataPropertyName = "EventCategoryId"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)

        'Data Type
        oDSDataTypes = GetDataSet("Select * From DataTypes", "DataTypes", gsConnectionString)
        'Add empty row for none selected
        Dim oDRDataType As DataRow = oDSDataTypes.Tables("DataTypes").NewRow
        ' Data types are read without a server filter. Their placeholder reads <Unknown> rather
        ' than <None>, and this column is not given automatic sorting.
        oDRDataType("Name") = "<Unknown>"
        oDRDataType("Id") = DBNull.Value
        oDSDataTypes.Tables("DataTypes").Rows.Add(oDRDataType)
        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSDataTypes.Tables("DataTypes")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "DataTypeId"
        oDataGridViewComboBoxColumn.HeaderText = "Data Type"
        oDataGridViewComboBoxColumn.DataPropertyName = "DataTypeId"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)

        'Message
        oDSMessages = GetDataSet("Select M.Id, IsNull(M.Name, '<Unknown>') As Name, M.Description, M.InputSize, M.OutputSize, M.RecordType, M.Info " & _
                "From Messages M Where M.ServerId=" & gnServerId, "Messages", gsConnectionString)

        'Add empty row for none selected
        Dim oDRMessage As DataRow = oDSMessages.Tables("Messages").NewRow
        ' The query already maps a NULL message name to '<Unknown>'. This extra row with a DBNull
        ' Id is what a NULL MessageId on a tag binds to.
        oDRMessage("Name") = "<None>"
        oDRMessage("Id") = DBNull.Value
        oDSMessages.Tables("Messages").Rows.Add(oDRMessage)
        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSMessages.Tables("Messages")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "MessageId"
        oDataGridViewComboBoxColumn.HeaderText = "Message"
        oDataGridViewComboBoxColumn.DataPropertyName = "MessageId"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)

        'Input/Output
        Dim oDSInputOutput As New DataSet
        ' A local two-row table (Input = 0, Output = 1) backs the InputOutput combo column. Its
        ' values match the 0/1 that LoadUHMITags and btnSetQuery_Click derive from the output bit
        ' in Flags.
        Dim oDTInputOutput As New DataTable("InputOutput")
        Dim oDC As DataColumn

        oDC = New DataColumn("Name", GetType(System.String))
        oDTInputOutput.Columns.Add(oDC)
        oDC = New DataColumn("Id", GetType(System.Int32))
        oDTInputOutput.Columns.Add(oDC)

        oDSInputOutput.Tables.Add(oDTInputOutput)

        Dim oDR As DataRow = oDSInputOutput.Tables("InputOutput").NewRow
        oDR("Name") = "Input"
        oDR("Id") = 0
        oDSInputOutput.Tables("InputOutput").Rows.Add(oDR)

        oDR = oDSInputOutput.Tables("InputOutput").NewRow
        oDR("Name") = "Output"
        oDR("Id") = 1
        oDSInputOutput.Tables("InputOutput").Rows.Add(oDR)

        oDataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
        oDataGridViewComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oDataGridViewComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDataGridViewComboBoxColumn.DataSource = oDSInputOutput.Tables("InputOutput")
        oDataGridViewComboBoxColumn.DisplayMember = "Name"
        oDataGridViewComboBoxColumn.ValueMember = "Id"
        oDataGridViewComboBoxColumn.Name = "InputOutput"
        oDataGridViewComboBoxColumn.HeaderText = "Input/Output"
        oDataGridViewComboBoxColumn.DataPropertyName = "InputOutput"
        dgvUHMITags.Columns.Add(oDataGridViewComboBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "ByteOffset"
        oDataGridViewTextBoxColumn.HeaderText = "Byte Offset"
        oDataGridViewTextBoxColumn.DataPropertyName = "ByteOffset"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "BitOffset"
        oDataGridViewTextBoxColumn.HeaderText = "Bit Offset"
        oDataGridViewTextBoxColumn.DataPropertyName = "BitOffset"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "Description"
        oDataGridViewTextBoxColumn.HeaderText = "Description"
        oDataGridViewTextBoxColumn.DataPropertyName = "Description"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        'Event Text
        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "EventText"
        oDataGridViewTextBoxColumn.HeaderText = "Event Text"
        oDataGridViewTextBoxColumn.DataPropertyName = "EventText"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        ' A second, hidden column named Parent is bound to the same field as the visible Group
        ' combo. Lookups of Cells("Parent") by name resolve to whichever of the two the grid finds
        ' first.
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "Parent"
        oDataGridViewTextBoxColumn.HeaderText = "Parent"
        oDataGridViewTextBoxColumn.DataPropertyName = "Parent"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = False
        ' Type, Unresolved and ServerId are hidden but still needed. DefaultValuesNeeded writes
        ' these cells by column name, and a missing column name would throw there.
        oDataGridViewTextBoxColumn.Name = "Type"
        oDataGridViewTextBoxColumn.HeaderText = "Type"
        oDataGridViewTextBoxColumn.DataPropertyName = "Type"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "Units"
        oDataGridViewTextBoxColumn.HeaderText = "Units"
        oDataGridViewTextBoxColumn.DataPropertyName = "Units"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "ScaleFactor"
        oDataGridViewTextBoxColumn.HeaderText = "ScaleFactor"
        oDataGridViewTextBoxColumn.DataPropertyName = "ScaleFactor"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Name = "ScaleOffset"
        oDataGridViewTextBoxColumn.HeaderText = "ScaleOffset"
        oDataGridViewTextBoxColumn.DataPropertyName = "ScaleOffset"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = True
        oDataGridViewTextBoxColumn.Name = "RawMin"
        oDataGridViewTextBoxColumn.HeaderText = "Raw Min"
        oDataGridViewTextBoxColumn.DataPropertyName = "RawMin"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = True
        oDataGridViewTextBoxColumn.Name = "RawMax"
        oDataGridViewTextBoxColumn.HeaderText = "Raw Max"
        oDataGridViewTextBoxColumn.DataPropertyName = "RawMax"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "Unresolved"
        oDataGridViewTextBoxColumn.HeaderText = "Unresolved"
        oDataGridViewTextBoxColumn.DataPropertyName = "Unresolved"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)

        oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
        oDataGridViewTextBoxColumn.Visible = False
        oDataGridViewTextBoxColumn.Name = "ServerId"
        oDataGridViewTextBoxColumn.HeaderText = "ServerId"
        oDataGridViewTextBoxColumn.DataPropertyName = "ServerId"
        dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)


        ' Optional columns are added only when the schema check found them in Variables. The
        ' EventFlags column exists only under the same flag that DefaultValuesNeeded tests before
        ' writing to it.
        If m_bIncludesEventClassMask Then
            oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
            oDataGridViewTextBoxColumn.Name = "EventClassMask"
            oDataGridViewTextBoxColumn.HeaderText = "Event Class Mask"
            oDataGridViewTextBoxColumn.DataPropertyName = "EventClassMask"
            dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)
        End If

        If m_bIncludesEventFlags Then
            oDataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
            oDataGridViewTextBoxColumn.Visible = False
            oDataGridViewTextBoxColumn.Name = "EventFlags"
            oDataGridViewTextBoxColumn.HeaderText = "Event Flags"
            oDataGridViewTextBoxColumn.DataPropertyName = "EventFlags"
            dgvUHMITags.Columns.Add(oDataGridViewTextBoxColumn)
        End If

        ' Widths are stored per column index under "dgvUHMITags" plus the index, and the current
        ' width is the default. When the optional columns differ between databases, saved widths
        ' line up by position, not by column name.
        For nCol As Integer = 0 To dgvUHMITags.Columns.Count - 1
            dgvUHMITags.Columns(nCol).Width = FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\BulkUpdates", "dgvUHMITags" & nCol, dgvUHMITags.Columns(nCol).Width, False)
        Next

    End Sub

    ''' <summary>
    ''' Scans a schema table from GetSchemaTable, where the first field of each row is the column
    ''' name. The match ignores case, so "eventflags" matches "EventFlags". Any exception during the
    ''' scan ends in False.
    ''' </summary>
    Private Function IncludesColumn(oDT As DataTable, sColumnName As String) As Boolean
        Try
            For Each oDR As DataRow In oDT.Rows
                If LCase(oDR(0)) = LCase(sColumnName) Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads the schema of a one-row select on Variables to set the two optional-column flags. If
    ''' the query fails, both flags keep their False initial values, and the grid and commands are
    ''' built without those columns.
    ''' </summary>
    Private Sub IncludesColumn()
        Try
            Dim oSqlDataReader As SqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Variables", gsConnectionString, 30)
            Dim oDT As DataTable = oSqlDataReader.GetSchemaTable
            m_bIncludesEventFlags = IncludesColumn(oDT, "EventFlags")
            m_bIncludesEventClassMask = IncludesColumn(oDT, "EventClassMask")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the adapter's write commands to match the detected schema, fills dsUHMITags, adds and
    ''' computes InputOutput, saves any Flags values it had to fill in, and then binds the grid.
    ''' _Load must have run IncludesColumn() and SetupUHMITagsGrid first.
    ''' </summary>
    Private Sub LoadUHMITags()

        dsUHMITags.Clear()

        Dim oSqlParameter As SqlParameter
        Dim oSqlCommandBuilder As New SqlClient.SqlCommandBuilder(oSqlDataAdapter)
        Dim sSQL As String
        ' This code inspired by
        ' http://msdn.microsoft.com/en-us/library/ms171924(VS.80).aspx
        ' to create the update command.
        If m_bIncludesEventClassMask Then
            If m_bIncludesEventFlags Then
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventFlags=@p26, EventClassMask=@p27 Where Id = @Id"
            Else
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventClassMask=@p27 Where Id = @Id"
            End If
        Else
            If m_bIncludesEventFlags Then
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventFlags=@p26 Where Id = @Id"
            Else
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25 Where Id = @Id"
            End If
        End If
        ' All three write commands use the select command's connection, so they act on the same
        ' database as the query that filled the grid.
        oSqlDataAdapter.UpdateCommand = New System.Data.SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)

        ' Add the parameters for the UpdateCommand.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        ' Each parameter's source column links it to the DataRow field of that name. During
        ' Update, the adapter copies each row's current value into the parameter. A size of 0
        ' leaves the size to be taken from the value.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "Type")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "Parent")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "MessageId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p5", SqlDbType.Int, 0, "EventCategoryId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p6", SqlDbType.Int, 0, "TrendId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p7", SqlDbType.Int, 0, "DataTypeId")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "BaseTag")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p10", SqlDbType.VarChar, 0, "Scope")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p12", SqlDbType.VarChar, 0, "EventText")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p13", SqlDbType.Float, 0, "ScaleFactor")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p14", SqlDbType.Float, 0, "ScaleOffset")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p15", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p16", SqlDbType.VarChar, 0, "UserItem1")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p17", SqlDbType.VarChar, 0, "UserItem2")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p18", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p19", SqlDbType.VarChar, 0, "Alias")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p20", SqlDbType.Int, 0, "Unresolved")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p21", SqlDbType.Int, 0, "BitOffset")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p22", SqlDbType.Int, 0, "ByteOffset")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p23", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p24", SqlDbType.Float, 0, "RawMin")
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p25", SqlDbType.Float, 0, "RawMax")
        ' These parameters are added only under the same flags that chose the SQL text above. The
        ' parameter list therefore never names a column the table lacks.
        If m_bIncludesEventFlags Then oSqlDataAdapter.UpdateCommand.Parameters.Add("@p26", SqlDbType.Int, 0, "EventFlags")
        If m_bIncludesEventClassMask Then oSqlDataAdapter.UpdateCommand.Parameters.Add("@p27", SqlDbType.Int, 0, "EventClassMask")

        ' @Id comes from the row's Id field and is the only key in the WHERE clause. Every other
        ' column is overwritten without any check against the values originally read.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' Deletes also match on Id alone. Rows marked deleted in dsUHMITags become these
        ' statements when Update runs.
        sSQL = "Delete Variables Where Id = @Id"
        oSqlDataAdapter.DeleteCommand = New System.Data.SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.DeleteCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        '' Build insert command.
        If m_bIncludesEventClassMask Then
            ' The insert variants follow the same four-way choice as the update. Each ends by
            ' selecting SCOPE_IDENTITY into @Id so that the new identity comes back to the client.
            If m_bIncludesEventFlags Then
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventFlags], [EventClassMask]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26, @p27); Select @Id=SCOPE_IDENTITY();"
            Else
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventClassMask]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p27); Select @Id=SCOPE_IDENTITY();"
            End If
        Else
            If m_bIncludesEventFlags Then
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventFlags]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26); Select @Id=SCOPE_IDENTITY();"
            Else
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25); Select @Id=SCOPE_IDENTITY();"
            End If
        End If

        ' The same columns are mapped again, because each command needs its own parameter
        ' collection.
        oSqlDataAdapter.InsertCommand = New System.Data.SqlClient.SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p2", SqlDbType.Int, 0, "Type")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p3", SqlDbType.Int, 0, "Parent")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p4", SqlDbType.Int, 0, "MessageId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p5", SqlDbType.Int, 0, "EventCategoryId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p6", SqlDbType.Int, 0, "TrendId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p7", SqlDbType.Int, 0, "DataTypeId")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p8", SqlDbType.VarChar, 0, "Name")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p9", SqlDbType.VarChar, 0, "BaseTag")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p10", SqlDbType.VarChar, 0, "Scope")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p11", SqlDbType.VarChar, 0, "Description")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p12", SqlDbType.VarChar, 0, "EventText")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p13", SqlDbType.Float, 0, "ScaleFactor")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p14", SqlDbType.Float, 0, "ScaleOffset")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p15", SqlDbType.VarChar, 0, "Units")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p16", SqlDbType.VarChar, 0, "UserItem1")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p17", SqlDbType.VarChar, 0, "UserItem2")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p18", SqlDbType.Int, 0, "Flags")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p19", SqlDbType.VarChar, 0, "Alias")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p20", SqlDbType.Int, 0, "Unresolved")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p21", SqlDbType.Int, 0, "BitOffset")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p22", SqlDbType.Int, 0, "ByteOffset")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p23", SqlDbType.Float, 0, "SortOrder")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p24", SqlDbType.Float, 0, "RawMin")
        oSqlDataAdapter.InsertCommand.Parameters.Add("@p25", SqlDbType.Float, 0, "RawMax")
        If m_bIncludesEventFlags Then oSqlDataAdapter.InsertCommand.Parameters.Add("@p26", SqlDbType.Int, 0, "EventFlags")
        If m_bIncludesEventClassMask Then oSqlDataAdapter.InsertCommand.Parameters.Add("@p27", SqlDbType.Int, 0, "EventClassMask")

        ' Marking @Id as an output parameter mapped to the Id column makes the adapter copy the
        ' identity from SCOPE_IDENTITY into the new DataRow after the insert. Later edits to that
        ' row then update by the right key.
        oSqlParameter = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
        oSqlParameter.Direction = ParameterDirection.Output

        ' The default select always joins Messages for OutputSize. Both the InputOutput derivation
        ' below and any refill through btnSetQuery_Click read that column, so replacement queries
        ' must return OutputSize as well as Flags.
        oSqlDataAdapter.Fill(dsUHMITags, "Variables")

        'The datasource doesn't support using the field name InputOutput but it does the
        'Flags field so we need to set an actual field, InputOutput, on the dataset and
        'then set it based on the flags field.

        'Add column to dataset
        Dim oDC As New DataColumn
        ' The column is added after the first Fill and is not mapped in any command, so it lives
        ' only in memory. Because Clear keeps columns, later refills in btnSetQuery_Click find it
        ' already present.
        oDC = New DataColumn
        oDC.ColumnName = "InputOutput"
        oDC.DataType = GetType(System.Int32)
        dsUHMITags.Tables("Variables").Columns.Add(oDC)

        Dim bUpdateNeeded As Boolean = False
        ' Rows with NULL Flags are given a starting value from their message. For example, with
        ' output bit number 3 and OutputSize 8, Flags becomes 8 and InputOutput becomes 1; with
        ' OutputSize 0 or no message, both become 0. Rows that already have Flags just read the
        ' bit: Flags 9 with bit 3 gives 9 And 8 = 8, so InputOutput is 1.
        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
            If IsDBNull(oDR("Flags")) Then
                bUpdateNeeded = True
                Dim nOutputSize As Integer = FendaToCommon.ADOSupport.GetCleanIntegerValue(oDR("OutputSize"))
                If nOutputSize > 0 Then
                    oDR("Flags") = 2 ^ nOutputBitNumber
                    oDR("InputOutput") = 1
                Else
                    oDR("Flags") = 0
                    oDR("InputOutput") = 0
                End If
            Else
                If (oDR("Flags") And 2 ^ nOutputBitNumber) > 0 Then
                    oDR("InputOutput") = 1
                Else
                    oDR("InputOutput") = 0
                End If
            End If
        Next
        ' Only the Flags values filled in above are changed columns here, and the update command
        ' writes them back. When no row had NULL Flags, no database round trip is made.
        If bUpdateNeeded Then oSqlDataAdapter.Update(dsUHMITags, "Variables")
        ' Accepting after the optional save leaves every row unchanged, so the computed
        ' InputOutput values do not make the dataset report changes or set bUpdatePending.
        dsUHMITags.AcceptChanges()

        ' The grid is bound through the binding source, whose ListChanged event feeds
        ' bUpdatePending, rather than directly to the table.
        oBSUHMITags.DataSource = dsUHMITags
        oBSUHMITags.DataMember = "Variables"

        dgvUHMITags.DataSource = oBSUHMITags
        lblRecordCount.Text = dsUHMITags.Tables("Variables").Rows.Count

    End Sub

    ''' <summary>
    ''' Fills both event-class checklists with the same items from EventClasses for this server.
    ''' Each item's Id is the class BitNumber, which the mask code later turns into 2 raised to that
    ''' number.
    ''' </summary>
    Private Sub FillEventClassCheckbox()
        Dim oSqlDataReader As SqlDataReader = Nothing
        Try
            oSqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("Select * From EventClasses Where ServerId=" & gnServerId, gsConnectionString, 30)
            While oSqlDataReader.Read
                ' Two separate item objects are created per row, so the filter list and the
                ' new-value list keep their own check states.
                chkEventClass.Items.Add(New FendaToCommon.CommonGlobal.ValueIdComboBoxItem(FendaToCommon.ADOSupport.GetCleanIDValue(oSqlDataReader("BitNumber")), FendaToCommon.ADOSupport.GetCleanValue(oSqlDataReader("Name"))))
                chkEventClassNewValue.Items.Add(New FendaToCommon.CommonGlobal.ValueIdComboBoxItem(FendaToCommon.ADOSupport.GetCleanIDValue(oSqlDataReader("BitNumber")), FendaToCommon.ADOSupport.GetCleanValue(oSqlDataReader("Name"))))
            End While
        Catch ex As Exception
        Finally
            If oSqlDataReader IsNot Nothing AndAlso Not oSqlDataReader.IsClosed Then oSqlDataReader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the startup order the rest of the form depends on. First the schema flags, then the
    ''' grid columns and lookups, then the data, then copies of the lookups for the filter and
    ''' new-value combos. Last come the change-field choices and the default query text.
    ''' </summary>
    Private Sub _Load(sender As Object, e As EventArgs) Handles Me.Load
        btnUpdate.Enabled = True
        ' The registry setting is treated as on only when it equals 1, and each custom parameter
        ' only when it is exactly "true". Either source enables the matching button.
        Dim bIncludeOldUpdateEvents As Boolean = (FendaToCommon.mUHMISetting.GetSystemRegistryValue("UHMI", "EditorIncudeOldUpdateButtons", 0, False) = 1)
        Dim bUpdateEventsEnabled As Boolean = False
        Dim bUpdateTrendEnabled As Boolean = False
        If CustomParametersAvailable() Then
            bUpdateEventsEnabled = GetCustomParameter("UpdateEventsEnabled", "false") = "true"
            bUpdateTrendEnabled = GetCustomParameter("UpdateTrendEnabled", "false") = "true"
        End If
        btnUpdateEvents.Enabled = bIncludeOldUpdateEvents Or bUpdateEventsEnabled
        btnUpdateTrend.Enabled = bIncludeOldUpdateEvents Or bUpdateTrendEnabled
        ' The strip-characters button is usable only on databases where its server-scoped stored
        ' procedure exists.
        btnStripLogixSpecialCharacters.Enabled = RoutineExists("StripDollarNTQByServer")

        ' Visibility follows enablement, so a disabled update button is hidden rather than shown
        ' greyed out.
        btnUpdateTrend.Visible = btnUpdateTrend.Enabled
        btnUpdateEvents.Visible = btnUpdateEvents.Enabled

        ' Without event classes, both checklists and the mask filter checkbox stay disabled and
        ' empty. The mask filter and the mask bulk change then have no classes to choose from.
        If EventClassesAvailable() Then
            FillEventClassCheckbox()
            chkEventClass.Enabled = True
            chkEventClassNewValue.Enabled = True
            chkEventClassMask.Enabled = True
        End If

        ' Must run before SetupUHMITagsGrid and LoadUHMITags, because both read the two flags it
        ' sets.
        IncludesColumn()

        SetupUHMITagsGrid()
        LoadUHMITags()
        ' Copying after SetupUHMITagsGrid means each copy includes the <None> or <Unknown>
        ' placeholder row and the same Ids as the grid's lookup columns.
        oDSNewGroups = oDSGroups.Copy
        oDSNewTrends = oDSTrends.Copy
        oDSNewEventCategories = oDSEventCategories.Copy
        oDSNewMessages = oDSMessages.Copy
        oDSNewDataTypes = oDSDataTypes.Copy

        'Copy the datasets to filter dataset so the IDs will be identical to the full dataset
        'but the filter dataset can have items (like ones on the other server) removed without
        'impacting the rest of the selected criteria.
        oDSGroupsFilter = oDSGroups.Copy
        oDSTrendsFilter = oDSTrends.Copy
        oDSEventCategoriesFilter = oDSEventCategories.Copy
        oDSMessagesFilter = oDSMessages.Copy
        oDSDataTypesFilter = oDSDataTypes.Copy

        ' Each combo gets a table from its own copy. In WinForms, controls bound to the same data
        ' source share a position, so binding a filter combo and its new-value combo to one table
        ' would make them change selection together.
        cboGroup.DataSource = oDSGroupsFilter.Tables("Groups")
        cboGroup.DisplayMember = "Name"
        cboGroup.ValueMember = "Id"

        cboGroupNewValue.DataSource = oDSNewGroups.Tables("Groups")
        cboGroupNewValue.DisplayMember = "Name"
        cboGroupNewValue.ValueMember = "Id"

        cboTrend.DataSource = oDSTrendsFilter.Tables("Trends")
        cboTrend.DisplayMember = "Name"
        cboTrend.ValueMember = "Id"

        cboTrendNewValue.DataSource = oDSNewTrends.Tables("Trends")
        cboTrendNewValue.DisplayMember = "Name"
        cboTrendNewValue.ValueMember = "Id"

        cboEventCategory.DataSource = oDSEventCategoriesFilter.Tables("EventCategories")
        cboEventCategory.DisplayMember = "Name"
        cboEventCategory.ValueMember = "Id"

        cboEventCategoryNewValue.DataSource = oDSNewEventCategories.Tables("EventCategories")
        cboEventCategoryNewValue.DisplayMember = "Name"
        cboEventCategoryNewValue.ValueMember = "Id"

        cboMessage.DataSource = oDSMessagesFilter.Tables("Messages")
        cboMessage.DisplayMember = "Name"
        cboMessage.ValueMember = "Id"

        cboMessageNewValue.DataSource = oDSNewMessages.Tables("Messages")
        cboMessageNewValue.DisplayMember = "Name"
        cboMessageNewValue.ValueMember = "Id"

        cboDataType.DataSource = oDSDataTypesFilter.Tables("DataTypes")
        cboDataType.DisplayMember = "Name"
        cboDataType.ValueMember = "Id"

        cboDataTypeNewValue.DataSource = oDSNewDataTypes.Tables("DataTypes")
        cboDataTypeNewValue.DisplayMember = "Name"
        cboDataTypeNewValue.ValueMember = "Id"

        cboChangeField.Items.Add("Name")
        cboChangeField.Items.Add("Description")
        cboChangeField.Items.Add("Event Text")
        cboChangeField.Items.Add("Trend")
        cboChangeField.Items.Add("Event Category")
        cboChangeField.Items.Add("Data Type")
        cboChangeField.Items.Add("Message")
        cboChangeField.Items.Add("Event Class Mask")
        cboChangeField.Items.Add("Group")

        ' Setting the index raises SelectedIndexChanged, which shows the text box and the %Field%
        ' hint for the Name choice.
        cboChangeField.SelectedIndex = 0

        txtSQLQuery.Text = sDefaultSQL
        ' Binding the combos above fires their SelectedIndexChanged handlers, which turn the
        ' button LightGreen. Resetting the colour last clears that false "filter changed" signal.
        btnBuildAndSet.BackColor = btnUpdate.BackColor
    End Sub

    ''' <summary>
    ''' Saves each column width under its index, matching the keys SetupUHMITagsGrid reads at the
    ''' next start.
    ''' </summary>
    Private Sub _HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        For nCol As Integer = 0 To dgvUHMITags.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\BulkUpdates", "dgvUHMITags" & nCol, dgvUHMITags.Columns(nCol).Width)
        Next
    End Sub
    ''' <summary>
    ''' The flag set here is what makes RowValidated push changes when the user leaves a row.
    ''' Without it, edits made in the grid would not be saved by that path.
    ''' </summary>
    Private Sub oBS_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles oBSUHMITags.ListChanged
        'This ListChanged event gets fired a lot.  For example, everytime a record is selected.
        'To avoid killing performance, only update when there was actually a change.
        If dsUHMITags.HasChanges Then bUpdatePending = True
    End Sub

    ''' <summary>
    ''' Gives a new grid row its starting values. Parent 0 shows the &lt;None&gt; group, and
    ''' InputOutput 0 shows Input. ServerId ties the row to the current server so it appears under
    ''' the default server filter.
    ''' </summary>
    Private Sub dgvUHMITags_DefaultValuesNeeded(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvUHMITags.DefaultValuesNeeded
        e.Row.Cells("ServerId").Value = gnServerId
        e.Row.Cells("Type").Value = CInt(Consts.VariableType.Tag) 'When adding a new tag, it is defaulted to a variable
        e.Row.Cells("Parent").Value = 0 'When adding a new tag, Default is set to the 0 tag.
        e.Row.Cells("ScaleFactor").Value = 1
        e.Row.Cells("ScaleOffset").Value = 0
        e.Row.Cells("Unresolved").Value = 0
        If m_bIncludesEventFlags Then e.Row.Cells("EventFlags").Value = 0
        e.Row.Cells("InputOutput").Value = 0 'Input
        e.Row.Cells("DataTypeId").Value = 3 'Default for a new record
    End Sub
    Private Sub dgvUHMITags_RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUHMITags.RowValidated
        'This event gets hit repeatedly as you move from row to row.  Perhaps it would be better to test
        'for the RowState of the DataRow and just update on those.  Just change the DB when a record has
        'been deleted inserted or updated.
        Dim oDataRow As DataRow
        Dim oDataGridViewRowCurrent As DataGridViewRow
        Dim oDataRowView As DataRowView

        ' RowValidated can fire for the new-row placeholder or for rows with no bound DataRowView,
        ' and those exit here before any field access.
        oDataGridViewRowCurrent = dgvUHMITags.Rows(e.RowIndex)
        oDataRowView = oDataGridViewRowCurrent.DataBoundItem
        If oDataRowView Is Nothing Then Exit Sub
        oDataRow = oDataRowView.Row
        If oDataRow Is Nothing Then Exit Sub

        ' A new row whose data type was cleared gets DataTypeId 2 here. This is a different
        ' default from the 3 that DefaultValuesNeeded puts in the cell.
        If oDataRow.RowState = DataRowState.Added Then 'New Row defaults that stick
            If IsDBNull(oDataRow("DataTypeId")) Then
                oDataRow("DataTypeId") = 2 'Default for a DI/O
            End If
        End If

        ' Flags is set to 0 before the bit is applied, so the bit helpers never receive DBNull.
        If IsDBNull(oDataRow("Flags")) Then
            oDataRow("Flags") = 0
        End If
        ' The InputOutput combo choice is passed into Flags through the bit helpers using the
        ' output bit number. The edit is saved through the mapped Flags column, since InputOutput
        ' itself is never written to the database.
        If Not IsDBNull(oDataRow("InputOutput")) Then
            If oDataRow("InputOutput") = 1 Then
                oDataRow("Flags") = FendaToCommon.CommonGlobal.SetBit(oDataRow("Flags"), nOutputBitNumber)
            Else
                oDataRow("Flags") = FendaToCommon.CommonGlobal.ClearBit(oDataRow("Flags"), nOutputBitNumber)
            End If
        End If
        Try
            ' Update can scroll the grid, so the first visible row is remembered and restored
            ' after the save. Any exception from the save is caught and the handler ends quietly.
            Dim nCurrentScrollingRowindex As Integer = dgvUHMITags.FirstDisplayedScrollingRowIndex
            If bUpdatePending Then
                oSqlDataAdapter.Update(dsUHMITags, "Variables")
                dsUHMITags.AcceptChanges()
                bUpdatePending = False
                If dgvUHMITags.FirstDisplayedScrollingRowIndex <> nCurrentScrollingRowindex Then dgvUHMITags.FirstDisplayedScrollingRowIndex = nCurrentScrollingRowindex
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dgvUHMITags_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles dgvUHMITags.UserDeletedRow
        'When a group is deleted an event is firing to handle things, but that refires the ListChanged
        'event which sets bUpdatePending.  This causes DB updates to not work as the row has already been deleted.
        'Using this event to add a handler to this specific event does the trick.  The databind is then successful.
        oSqlDataAdapter.Update(dsUHMITags, "Variables")
        ' Accepting right after the delete is sent, and clearing the flag, stops the following
        ' RowValidated from trying to send the same deleted row again.
        dsUHMITags.AcceptChanges()
        bUpdatePending = False
    End Sub
    ''' <summary>
    ''' Because this handler exists, the grid shows no built-in error dialog. A MessageId with no
    ''' matching lookup row is ignored, a FormatException in any other column shows a short message,
    ''' and other errors pass with no message.
    ''' </summary>
    Private Sub dgvUHMITags_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvUHMITags.DataError
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        Dim colName As String = dgv.Columns(e.ColumnIndex).Name

        ' A MessageId with no match in the message lookup raises this error when the cell is
        ' drawn, so it is skipped silently.
        If colName = "MessageId" Then
            'Ignore the display error as it just means there isn't a foreign key match.
        Else
            If TypeOf e.Exception Is FormatException Then
                MsgBox("Data is not in the correct format.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refills dsUHMITags from whatever SQL is in txtSQLQuery. It reapplies the same Flags and
    ''' InputOutput derivation as LoadUHMITags and updates the record count. The bulk update,
    ''' delete-all and stored-procedure buttons also call it to refresh the grid.
    ''' </summary>
    Private Sub btnSetQuery_Click(sender As Object, e As EventArgs) Handles btnSetQuery.Click
        Try
            dsUHMITags.Clear()
            ' The query text comes straight from the text box. A query that omits Flags or
            ' OutputSize throws in the loop below, and the exception text is shown in the Catch.
            oSqlDataAdapter.SelectCommand.CommandText = txtSQLQuery.Text
            oSqlDataAdapter.Fill(dsUHMITags, "Variables")
            Dim bUpdateNeeded As Boolean = False
            ' The InputOutput column already exists here, because LoadUHMITags added it and Clear
            ' keeps columns. This handler therefore relies on LoadUHMITags having run first.
            For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                If IsDBNull(oDR("Flags")) Then
                    bUpdateNeeded = True
                    Dim nOutputSize As Integer = FendaToCommon.ADOSupport.GetCleanIntegerValue(oDR("OutputSize"))
                    If nOutputSize > 0 Then
                        oDR("Flags") = 2 ^ nOutputBitNumber
                        oDR("InputOutput") = 1
                    Else
                        oDR("Flags") = 0
                        oDR("InputOutput") = 0
                    End If
                Else
                    If (oDR("Flags") And 2 ^ nOutputBitNumber) > 0 Then
                        oDR("InputOutput") = 1
                    Else
                        oDR("InputOutput") = 0
                    End If
                End If
            Next
            If bUpdateNeeded Then oSqlDataAdapter.Update(dsUHMITags, "Variables")
            dsUHMITags.AcceptChanges()
            lblRecordCount.Text = dsUHMITags.Tables("Variables").Rows.Count
        Catch x As Exception
            MsgBox(x.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Places the query button at the right edge and stretches the query box up to it. For example,
    ''' with form width 1000, lblQuery.Left 10 and a button width of 100, the button's Left is 890,
    ''' and the text box width is 885 minus its own Left.
    ''' </summary>
    Private Sub frmBulkUpdates_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        btnSetQuery.Left = Me.Width - lblQuery.Left - btnSetQuery.Width
        txtSQLQuery.Width = btnSetQuery.Left - txtSQLQuery.Left - 5
        lblRecordCount.Left = Me.Width - 5 - 50
        lblRecordCountLiteral.Left = Me.Width - 5 - lblRecordCountLiteral.Width
        btnBuildAndSet.Left = btnSetQuery.Left
        btnUpdate.Left = btnSetQuery.Left
        cboGroupNewValue.Width = Me.Width - cboGroupNewValue.Left - 5 - btnUpdate.Width - 5
    End Sub
    ''' <summary>
    ''' Joins the checked filters with And into a WHERE fragment, wraps it in either the normal or
    ''' the duplicate-name query, puts the result in txtSQLQuery and runs it. Afterwards the button
    ''' colour is reset, clearing the stale-filter signal that btnUpdate_Click checks.
    ''' </summary>
    Private Sub btnBuildAndSet_Click(sender As Object, e As EventArgs) Handles btnBuildAndSet.Click
        Dim sSQL As String = ""
        If chkName.Checked Then
            Dim sFilter As String = txtName.Text
            ' Text filters become LIKE patterns. An empty box matches everything, and text without
            ' % is wrapped, so "Pump" becomes '%Pump%'. Text that already contains %, such as
            ' "Pump%", is used as given for a prefix match. Single quotes are doubled.
            If sFilter = "" Then sFilter = "%"
            If InStr(sFilter, "%") = 0 Then sFilter = "%" & sFilter & "%"
            sSQL &= "V.Name Like '" & Replace(sFilter, "'", "''") & "'"
        End If
        ' In duplicate mode, every filter except Name is unchecked. Each uncheck raises its
        ' CheckedChanged handler and turns the button green, which the reset at the end undoes.
        If chkDuplicates.Checked Then
            If chkDescription.Checked Then chkDescription.Checked = False
            If chkEventText.Checked Then chkEventText.Checked = False
            If chkTrend.Checked Then chkTrend.Checked = False
            If chkEventCategory.Checked Then chkEventCategory.Checked = False
            If chkDataType.Checked Then chkDataType.Checked = False
            If chkMessage.Checked Then chkMessage.Checked = False
            If chkEventClassMask.Checked Then chkEventClassMask.Checked = False
            If chkGroup.Checked Then chkGroup.Checked = False
        End If
        If chkDescription.Checked Then
            Dim sFilter As String = txtDescription.Text
            If sFilter = "" Then sFilter = "%"
            If InStr(sFilter, "%") = 0 Then sFilter = "%" & sFilter & "%"
            If sSQL <> "" Then sSQL &= " And "
            sSQL &= "V.Description Like '" & Replace(sFilter, "'", "''") & "'"
        End If
        If chkEventText.Checked Then
            Dim sFilter As String = txtEventText.Text
            If sFilter = "" Then sFilter = "%"
            If InStr(sFilter, "%") = 0 Then sFilter = "%" & sFilter & "%"
            If sSQL <> "" Then sSQL &= " And "
            sSQL &= "V.EventText Like '" & Replace(sFilter, "'", "''") & "'"
        End If
        If chkEventCategory.Checked Then
            If sSQL <> "" Then sSQL &= " And "
            If IsDBNull(cboEventCategory.SelectedValue) Then
                sSQL &= "V.EventCategoryId Is Null"
            Else
                Dim nEventId As Integer = cboEventCategory.SelectedValue
                sSQL &= "V.EventCategoryId = " & nEventId
            End If
        End If
        ' The group filter has no NULL branch. The <None> group has Id 0, so choosing it gives
        ' "V.Parent = 0", which matches top-level tags.
        If chkGroup.Checked Then
            If sSQL <> "" Then sSQL &= " And "
            Dim nGroupId As Integer = cboGroup.SelectedValue
            sSQL &= "V.Parent = " & nGroupId
        End If
        If chkTrend.Checked Then
            If sSQL <> "" Then sSQL &= " And "
            If IsDBNull(cboTrend.SelectedValue) Then
                sSQL &= "V.TrendId Is Null"
            Else
                Dim nTrendId As Integer = cboTrend.SelectedValue
                sSQL &= "V.TrendId = " & nTrendId
            End If
        End If
        If chkDataType.Checked Then
            If sSQL <> "" Then sSQL &= " And "
            If IsDBNull(cboDataType.SelectedValue) Then
                sSQL &= "V.DataTypeId Is Null"
            Else
                Dim nDataTypeId As Integer = cboDataType.SelectedValue
                sSQL &= "V.DataTypeId = " & nDataTypeId
            End If
        End If
        If chkMessage.Checked Then
            If sSQL <> "" Then sSQL &= " And "
            If IsDBNull(cboMessage.SelectedValue) Then
                sSQL &= "V.MessageId Is Null"
            Else
                Dim nMessageId As Integer = cboMessage.SelectedValue
                sSQL &= "V.MessageId = " & nMessageId
            End If
        End If
        ' Adds 2 raised to the BitNumber for each checked class. For example, classes with bits 0
        ' and 2 give 1 + 4 = 5, and the condition (EventClassMask & 5) > 0 keeps rows with either
        ' bit set. With nothing checked the value is 0, and no row passes.
        If chkEventClassMask.Checked Then
            Dim nEventClassMaskValue As Integer = 0
            For Each oValueIdComboBoxItem As FendaToCommon.CommonGlobal.ValueIdComboBoxItem In chkEventClass.CheckedItems
                nEventClassMaskValue += 2 ^ oValueIdComboBoxItem.Id
            Next
            If sSQL <> "" Then sSQL &= " And "
            sSQL &= "(V.EventClassMask & " & nEventClassMaskValue & ") > 0"
        End If

        'If Duplicates then we are looking for groups (likely) with the same name.
        If chkDuplicates.Checked Then
            ' Removing the "V." prefixes lets the same conditions run inside the subquery against
            ' the unaliased Variables table. The subquery keeps names that occur more than once,
            ' and the outer join returns every Variables row with one of those names.
            sSQL = Replace(sSQL, "V.", "")
            sSQL = "Select V.*, M.OutputSize As OutputSize From Variables V Inner Join (Select Name From Variables Where Type=0 And ServerId=" & gnServerId & IIf(sSQL <> "", " And " & sSQL, "") & " Group By Name Having COUNT(*) > 1) V2 On V.Name = V2.Name " &
                   "Left Join Messages M On M.Id = V.MessageId " &
                   "Order By " & IIf(chkOrderByLocation.Checked, "V.Name, V.MessageId, V.ByteOffset, V.BitOffset", "V.Name, V.MessageId, V.Parent")
        Else
            ' The normal query matches the default text: tag rows of this server, left-joined to
            ' Messages for OutputSize. It is ordered by location (message, byte, bit) when
            ' chkOrderByLocation is checked, otherwise by parent and name.
            sSQL = "Select V.*, M.OutputSize As OutputSize From Variables V Left Join Messages M On M.Id = V.MessageId " &
                    "Where V.Type=0 And V.ServerId=" & gnServerId & IIf(sSQL <> "", " And " & sSQL, "") & " Order By " & IIf(chkOrderByLocation.Checked, "V.MessageId, V.ByteOffset, V.BitOffset", "V.Parent, V.Name")
        End If


        txtSQLQuery.Text = sSQL
        btnSetQuery_Click(Nothing, Nothing)
        btnBuildAndSet.BackColor = btnUpdate.BackColor

    End Sub
    ''' <summary>
    ''' Shows only the editor that suits the chosen field. Free text is used for Name, Description
    ''' and Event Text, where %Field% tokens are expanded by GetNextText. A lookup combo is used for
    ''' the key fields, and the checklist for Event Class Mask.
    ''' </summary>
    Private Sub cboChangeField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboChangeField.SelectedIndexChanged

        Select Case cboChangeField.Text
            Case "Name"
                txtChangeText.Visible = True
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To: (use %<Field>%, e.g. %Description% to use a column name and not a literal.)"
            Case "Description"
                txtChangeText.Visible = True
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To: (use %<Field>%, e.g. %Description% to use a column name and not a literal.)"
            Case "Event Text"
                txtChangeText.Visible = True
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To: (use %<Field>%, e.g. %Description% to use a column name and not a literal.)"
            Case "Group"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = True
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To"
            Case "Trend"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = True
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To"
            Case "Event Category"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = True
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To"
            Case "Data Type"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = True
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To"
            Case "Message"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = False
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = True
                lblChangeTo.Text = "To"
            Case "Event Class Mask"
                txtChangeText.Visible = False
                chkEventClassNewValue.Visible = True
                cboGroupNewValue.Visible = False
                cboTrendNewValue.Visible = False
                cboEventCategoryNewValue.Visible = False
                cboDataTypeNewValue.Visible = False
                cboMessageNewValue.Visible = False
                lblChangeTo.Text = "To"
        End Select
    End Sub

    ''' <summary>
    ''' Expands %Field% tokens in txtChangeText against one row, with token matching that ignores
    ''' case. It returns plain text unchanged when no tokens are present.
    ''' </summary>
    Private Function GetNextText(oDataRow As DataRow) As String

        Dim sReturn As String = txtChangeText.Text
        Dim sLcase As String
        Dim nPos As Integer

        Dim sFindFields() As String = {"%name%", "%description%", "%eventtext%", "%eventclassmask%", "%byteoffset%", "%bitoffset%", "%alias%",
                                      "%flags%", "%useritem1%", "%useritem2%", "%units%", "%scalefactor%", "%scaleoffset%"}

        Dim sDataRowFields() As String = {"Name", "Description", "EventText", "EventClassMask", "ByteOffset", "BitOffset", "Alias",
                                          "Flags", "UserItem1", "UserItem2", "Units", "ScaleFactor", "ScaleOffset"}

        ' Each token is looked for in a lowercased copy, and the actually-cased text at that
        ' position is cut from the original. Replace then swaps every occurrence of that exact
        ' casing. For example, "Copy %Name%" on a row named "P1" gives "Copy P1". If "%NAME%" and
        ' "%name%" both appear, only the casing found first is replaced.
        For nField As Integer = LBound(sFindFields) To UBound(sFindFields)
            sLcase = LCase(sReturn)
            nPos = InStr(sLcase, sFindFields(nField))
            If nPos > 0 Then
                ' Because the loop works through the array in order on the growing result, a field
                ' value that itself contains a later token, such as a Name holding "%units%", is
                ' expanded too.
                Dim sSegment As String = Mid(sReturn, nPos, Len(sFindFields(nField)))
                sReturn = Replace(sReturn, sSegment, FendaToCommon.ADOSupport.GetCleanValue(oDataRow(sDataRowFields(nField))))
            End If
        Next

        Return sReturn
    End Function
    ''' <summary>
    ''' Writes one new value into the chosen field of every row now in dsUHMITags, which means every
    ''' row the last query loaded and not just the selected ones. It then saves through the adapter
    ''' and re-runs the query.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click

        ' LightGreen means a filter control changed after the last Build and Set, so the grid may
        ' not hold the rows the user expects.
        If btnBuildAndSet.BackColor = Color.LightGreen Then
            If MsgBox("It appears you may have tried to change the filter but did not click the 'Auto Set Filter' to update the grid. " &
                      " Do you want to continue (OK) and run the update against the current selected records in the grid or abort to apply the filter (Cancel)?", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Sub
        End If
        If MsgBox("You are about to make changes to the database that could make your system unusable.  There is no undo.  Are you sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If MsgBox("Seriously, you're about to do something that might be really BAD, are you sure?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            ' Lets the form repaint after the confirmation dialogs close, before the row loop and
            ' the save begin.
            Application.DoEvents()
            Try
                Cursor = Cursors.WaitCursor
                ' The Select uses the combo's display text, so these Case labels must stay
                ' identical to the strings added to cboChangeField in _Load.
                Select Case cboChangeField.Text
                    Case "Name"
                        'txtChangeText: String, includes %token%
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            oDR("Name") = GetNextText(oDR)
                        Next
                    Case "Description"
                        'txtChangeText: String, includes %token%
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            oDR("Description") = GetNextText(oDR)
                        Next
                    Case "Event Text"
                        'txtChangeText: String, includes %token%
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            oDR("EventText") = GetNextText(oDR)
                        Next
                    Case "Group"
                        'cboGroupNewValue.ValueMember = Group Id
                        If cboGroupNewValue.SelectedValue Is Nothing Then
                            ' SelectedValue is Nothing when no item is selected. The <None>
                            ' entries still pass this check: DBNull for the key lookups and 0 for
                            ' groups.
                            MsgBox("You must select a new value.")
                            Exit Sub
                        End If

                        ' The <None> group writes Parent 0 instead of NULL, which moves the tags
                        ' to the top level.
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            oDR("Parent") = cboGroupNewValue.SelectedValue
                        Next

                    Case "Trend"
                        'cboTrendNewValue.ValueMember = Trend Id
                        If cboTrendNewValue.SelectedValue Is Nothing Then
                            MsgBox("You must select a new value.")
                            Exit Sub
                        End If

                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            ' Choosing <None> gives DBNull, which is written as NULL. Event
                            ' Category, Data Type and Message use the same rule below.
                            If IsDBNull(cboTrendNewValue.SelectedValue) Then
                                oDR("TrendId") = DBNull.Value
                            Else
                                oDR("TrendId") = cboTrendNewValue.SelectedValue
                            End If
                        Next
                    Case "Event Category"
                        'cboEventCategoryNewValue.ValueMember = Event Id
                        If cboEventCategoryNewValue.SelectedValue Is Nothing Then
                            MsgBox("You must select a new value.")
                            Exit Sub
                        End If
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            If IsDBNull(cboEventCategoryNewValue.SelectedValue) Then
                                oDR("EventCategoryId") = DBNull.Value
                            Else
                                oDR("EventCategoryId") = cboEventCategoryNewValue.SelectedValue
                            End If
                        Next

                    Case "Data Type"
                        'cboDataTypeNewValue.ValueMember = DataType Id
                        If cboDataTypeNewValue.SelectedValue Is Nothing Then
                            MsgBox("You must select a new value.")
                            Exit Sub
                        End If
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            If IsDBNull(cboDataTypeNewValue.SelectedValue) Then
                                oDR("DataTypeId") = DBNull.Value
                            Else
                                oDR("DataTypeId") = cboDataTypeNewValue.SelectedValue
                            End If
                        Next
                    Case "Message"
                        'cboMessageNewValue.ValueMember = MessageId
                        If cboMessageNewValue.SelectedValue Is Nothing Then
                            MsgBox("You must select a new value.")
                            Exit Sub
                        End If
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            If IsDBNull(cboMessageNewValue.SelectedValue) Then
                                oDR("MessageId") = DBNull.Value
                            Else
                                oDR("MessageId") = cboMessageNewValue.SelectedValue
                            End If
                        Next
                    Case "Event Class Mask"
                        'chkEventClassNewValue.Items(x).Id = Event Class BitNumber
                        Dim nEventClassMaskValue As Integer = 0
                        ' Builds the mask the same way the filter does. For example, classes at
                        ' bits 1 and 3 give 2 + 8 = 10. Every loaded row's mask is replaced
                        ' outright, and with nothing checked it becomes 0.
                        For Each oValueIdComboBoxItem As FendaToCommon.CommonGlobal.ValueIdComboBoxItem In chkEventClassNewValue.CheckedItems
                            nEventClassMaskValue += 2 ^ oValueIdComboBoxItem.Id
                        Next
                        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows
                            oDR("EventClassMask") = nEventClassMaskValue
                        Next
                    ' An unrecognised choice leaves before any save. The Finally block still
                    ' restores the cursor.
                    Case Else
                        Exit Sub
                End Select

                ' One Update sends an UPDATE per modified row. Re-running the query afterwards
                ' drops rows that no longer match the filter, for example after a rename that
                ' fails the Name pattern.
                oSqlDataAdapter.Update(dsUHMITags, "Variables")
                dsUHMITags.AcceptChanges()
                btnSetQuery_Click(Nothing, Nothing)
            Catch x As Exception
                MsgBox(x.ToString)
            Finally
                Cursor = Cursors.Arrow
            End Try
        End If

    End Sub
    Private Sub btnBackup_Click(sender As Object, e As EventArgs) Handles btnBackup.Click
        BackupRoutine("")
    End Sub


    'These change notification events set up the background color to set the button color to green to
    'provide feedback to the user that the update button will realize changes in the grid.
    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
        ' The LightGreen colour is the flag that btnUpdate_Click compares against.
        ' btnBuildAndSet_Click and _Load clear it by copying btnUpdate's colour back.
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub txtDescription_TextChanged(sender As Object, e As EventArgs) Handles txtDescription.TextChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub txtEventText_TextChanged(sender As Object, e As EventArgs) Handles txtEventText.TextChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub cboTrend_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTrend.SelectedIndexChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub cboEventCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEventCategory.SelectedIndexChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub cboDataType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDataType.SelectedIndexChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub cboMessage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMessage.SelectedIndexChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkEventClass_Click(sender As Object, e As EventArgs) Handles chkEventClass.Click
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub cboGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboGroup.SelectedIndexChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkName_CheckedChanged(sender As Object, e As EventArgs) Handles chkName.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkDescription_CheckedChanged(sender As Object, e As EventArgs) Handles chkDescription.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkEventText_CheckedChanged(sender As Object, e As EventArgs) Handles chkEventText.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkTrend_CheckedChanged(sender As Object, e As EventArgs) Handles chkTrend.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkEventCategory_CheckedChanged(sender As Object, e As EventArgs) Handles chkEventCategory.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkDataType_CheckedChanged(sender As Object, e As EventArgs) Handles chkDataType.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkMessage_CheckedChanged(sender As Object, e As EventArgs) Handles chkMessage.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkEventClassMask_CheckedChanged(sender As Object, e As EventArgs) Handles chkEventClassMask.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub
    Private Sub chkGroup_CheckedChanged(sender As Object, e As EventArgs) Handles chkGroup.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
    End Sub

    Private Sub btnStripLogixSpecialCharacters_Click(sender As Object, e As EventArgs) Handles btnStripLogixSpecialCharacters.Click
        ' Runs the server-scoped character-stripping procedure. The handler then rebuilds the
        ' filter and re-runs it, so the grid shows the changed names.
        Dim oSqlDataReader As SqlDataReader = FendaToCommon.ADOSupport.ExecuteSQLWithReturn("exec StripDollarNTQByServer " & gnServerId, gsConnectionString, 30)
        btnBuildAndSet_Click(Nothing, Nothing)
    End Sub


    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click
        Dim sDataSource As String = ExtractFromConnectionString(gsConnectionString, "Data Source")
        If sDataSource = "" Then MsgBox("You must be connected to a database in order to restore.  Use File, Select Database to connect.") : Exit Sub
        ' A data source of the form ".\INSTANCE" is local and gives no warning. Something like
        ' "SERVER1\INSTANCE" reminds the user that the backup file path must be reachable by the
        ' SQL Server itself. A data source without a backslash skips the check.
        If InStr(sDataSource, "\") > 0 Then
            Dim oArray = Split(sDataSource, "\")
            If oArray(0) <> "." Then MsgBox("Remember that the file you select to restore must be accessible to the SQL Server.  If you are not running the editor locally on the same machine as SQL Server this may be a problem.  If you continue to have problems remotely, try to run the editor on the same machine as SQL Server.")
        End If
        goNonMdiMain.OnRestore(Nothing, Nothing)
    End Sub


    Private Sub chkDuplicates_CheckedChanged(sender As Object, e As EventArgs) Handles chkDuplicates.CheckedChanged
        btnBuildAndSet.BackColor = Color.LightGreen
        ' The message matches the Build and Set behaviour, which unchecks every filter except Name
        ' while duplicates are shown.
        If chkDuplicates.Checked Then MsgBox("With Display Duplicates, only the Name Filter can be used.")
    End Sub
    Private Sub btnDeleteAllInGrid_Click(sender As Object, e As EventArgs) Handles btnDeleteAllInGrid.Click
        ' The count in the prompt is the label text set at the last refill. It counts the rows now
        ' in dsUHMITags, the same rows the loop marks for deletion.
        If MsgBox("You are about to delete " & lblRecordCount.Text & " tags.  There is no undo.  Are you sure?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        If MsgBox("Seriously, are you sure?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        Application.DoEvents()
        ' After the last refill's AcceptChanges the rows are unchanged, so Delete only marks each
        ' one. The rows stay in the collection while it is enumerated, and Update then sends one
        ' DELETE by Id per row.
        For Each oDR As DataRow In dsUHMITags.Tables("Variables").Rows

            oDR.Delete()

        Next

        oSqlDataAdapter.Update(dsUHMITags, "Variables")
        dsUHMITags.AcceptChanges()
        ' Refreshing with the current query shows what, if anything, still matches after the
        ' deletes.
        btnSetQuery_Click(Nothing, Nothing)

    End Sub
End Class
