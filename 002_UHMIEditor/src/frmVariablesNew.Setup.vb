' Builds the columns, lookup tables and tree for the variable editor grid from database queries,
' and tracks which bits of each message buffer are taken. SetupUHMITagsGrid adds the grid columns
' in a fixed order and binds each combo column to a table that gets a placeholder row with a
' DBNull Id. On the way it fills the data type and message lookups through StoreDataTypeInfo and
' GetAndStoreMessageData. BuildTagList walks the Variables table by parent link to fill a tree and
' a group list. GetMaskOfUsedBits then marks the bits that variables occupy in each message's
' input or output arrays.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports FendaToCommon


Partial Public Class frmVariablesNew
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Walks a schema table as returned by GetSchemaTable, whose first column holds each column
    ''' name, comparing without regard to case, so 'eventflags' matches 'EventFlags'. Any exception,
    ''' such as a null table, is swallowed and gives False.
    ''' </summary>
    Private Function IncludesColumn(oDT As DataTable, sColumnName As String) As Boolean
        Try
            For Each row As DataRow In oDT.Rows()
                If LCase(row(0)) = LCase(sColumnName) Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Reads only the schema of the Variables table to learn whether the EventFlags and
    ''' EventClassMask columns exist. If the query fails, the exception is swallowed and both flags
    ''' keep their earlier values.
    ''' </summary>
    Private Sub ProbeEventColumns()
        Try
            ' Top 1 limits the read to one row at most, since only the column schema is used.
            Using oReader As SqlDataReader = ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Variables", gsConnectionString, 30)
                Dim oDT As DataTable = oReader.GetSchemaTable()
                m_bIncludesEventFlags = IncludesColumn(oDT, "EventFlags")
                m_bIncludesEventClassMask = IncludesColumn(oDT, "EventClassMask")
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds oMessageInfoList keyed by message Id, with one Boolean per bit of each input and
    ''' output buffer, all starting False. Rows with a DBNull Id, such as the '&lt;None&gt;'
    ''' placeholder, are skipped. A size of 0 gives an upper bound of -1 and so an empty array, and
    ''' every offset into that buffer is then reported as out of range.
    ''' </summary>
    Private Sub StoreMessageInfo(dsMsg As DataSet)
        oMessageInfoList.Clear()
        For Each r As DataRow In dsMsg.Tables("Messages").Rows()
            If (Not IsDBNull(r("Id"))) Then
                Dim oMessageInfo As New MessageInfo
                oMessageInfo.InputSize = ADOSupport.GetCleanIntegerValue(r("InputSize"))
                oMessageInfo.OutputSize = ADOSupport.GetCleanIntegerValue(r("OutputSize"))
                ' ReDim takes an upper bound, so an InputSize of 4 gives 32 entries, indices 0 to
                ' 31.
                ReDim Preserve oMessageInfo.InputBitInUse(oMessageInfo.InputSize * 8 - 1)
                ReDim Preserve oMessageInfo.OutputBitInUse(oMessageInfo.OutputSize * 8 - 1)
                oMessageInfoList.Add(r("Id"), oMessageInfo)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Adds each data type row to oDataTypeInfoList keyed by Id, leaving out rows for which
    ''' GetCleanIDValue returns -1. The list is not cleared here, so entries from earlier calls
    ''' remain.
    ''' </summary>
    Private Sub StoreDataTypeInfo(dsDT As DataSet)
        For Each DTRow As DataRow In dsDT.Tables("DataTypes").Rows
            If Not ADOSupport.GetCleanIDValue(DTRow("Id")) = -1 Then
                Dim DataTypeInfo As New DataTypeInfo

                DataTypeInfo.Id = DTRow("Id")
                DataTypeInfo.Name = DTRow("Name")
                DataTypeInfo.PLCName = ADOSupport.GetCleanValue(DTRow("RemoteDataType"))
                DataTypeInfo.BitUsage = DTRow("BitSize")

                oDataTypeInfoList.Add(DTRow("Id"), DataTypeInfo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads this server's messages, appends a '&lt;None&gt;' row so a variable can have no
    ''' message, refreshes oMessageInfoList and binds the table to the message column.
    ''' oMessageComboBoxColumn must already exist, so SetupUHMITagsGrid creates it before calling
    ''' this.
    ''' </summary>
    Private Sub GetAndStoreMessageData()
        ' IsNull makes a message with no name appear as '<Unknown>' in the list.
        oDSMessages = GetDataSet("Select M.Id, IsNull(M.Name, '<Unknown>') As Name, M.Description, M.PLCDataTypeName, " &
                                 "M.InputSize, M.OutputSize, M.RecordType, M.Info From Messages M " &
                                 "Where M.ServerId=" & gnServerId, "Messages", gsConnectionString)


        Dim DTRow As DataRow = oDSMessages.Tables("Messages").NewRow()
        DTRow("Name") = "<None>"
        DTRow("Id") = DBNull.Value
        oDSMessages.Tables("Messages").Rows.Add(DTRow)

        ' Runs after the placeholder is added, and StoreMessageInfo skips that row by its DBNull
        ' Id.
        StoreMessageInfo(oDSMessages)

        oMessageComboBoxColumn.DataSource = oDSMessages.Tables("Messages")

    End Sub


    ''' <summary>
    ''' Column order matters: saved widths are keyed by column index, so inserting or moving a
    ''' column moves every saved width onto a different column.
    ''' </summary>
    Private Sub SetupUHMITagsGrid()

        Dim col As New DataGridViewTextBoxColumn()

        col.Name = "Name"
        col.HeaderText = "Name"
        col.DataPropertyName = "Name"
        dgvUHMITags.Columns.Add(col)

        ' -1 remains the default when the server has no trends; otherwise the row with the
        ' smallest RawSampleRateMS is used.
        nAddVariableDefaultTrendId = -1
        oDSTrends = GetDataSet("Select * From Trends Where ServerId = " & gnServerId & " Order By RawSampleRateMS", "Trends",
                               gsConnectionString)
        If oDSTrends.Tables("Trends").Rows.Count() > 0 Then
            nAddVariableDefaultTrendId = oDSTrends.Tables("Trends").Rows(0).Item("Id")
        End If

        ' Appended after the default is read, so the placeholder is never picked as the default
        ' trend.
        Dim drTrendNone As DataRow = oDSTrends.Tables("Trends").NewRow()
        drTrendNone.Item("Name") = "<None>"
        drTrendNone.Item("Id") = DBNull.Value
        oDSTrends.Tables("Trends").Rows.Add(drTrendNone)

        Dim TrendComboBoxColumn As New DataGridViewComboBoxColumn()
        TrendComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        TrendComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        TrendComboBoxColumn.DataSource = oDSTrends.Tables("Trends")
        TrendComboBoxColumn.DisplayMember = "Name"
        TrendComboBoxColumn.ValueMember = "Id"
        TrendComboBoxColumn.Name = "TrendId"
        TrendComboBoxColumn.HeaderText = "Trend"
        TrendComboBoxColumn.DataPropertyName = "TrendId"
        dgvUHMITags.Columns.Add(TrendComboBoxColumn)


        Dim dsEVENT As New DataSet

        dsEVENT = GetDataSet("Select * From EventCategories Where ServerId = " & gnServerId, "EventCategories",
                               gsConnectionString)

        Dim drEventNone As DataRow = dsEVENT.Tables("EventCategories").NewRow()
        drEventNone.Item("Name") = "<None>"
        drEventNone.Item("Id") = DBNull.Value
        dsEVENT.Tables("EventCategories").Rows.Add(drEventNone)


        Dim EventComboBoxColumn As New DataGridViewComboBoxColumn()
        EventComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        EventComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        EventComboBoxColumn.DataSource = dsEVENT.Tables("EventCategories")
        EventComboBoxColumn.DisplayMember = "Name"
        EventComboBoxColumn.ValueMember = "Id"
        EventComboBoxColumn.Name = "EventCategoryId"
        EventComboBoxColumn.HeaderText = "Event"
        EventComboBoxColumn.DataPropertyName = "EventCategoryId"
        dgvUHMITags.Columns.Add(EventComboBoxColumn)


        Dim dsDataType As New DataSet
        ' Unlike the other lookups, data types are not filtered by server.
        dsDataType = GetDataSet("Select * From DataTypes", "DataTypes", gsConnectionString)

        Dim drNewDT As DataRow = dsDataType.Tables("DataTypes").NewRow()
        drNewDT.Item("Name") = "<Unknown>"
        drNewDT.Item("Id") = DBNull.Value
        dsDataType.Tables("DataTypes").Rows.Add(drNewDT)

        Dim DataTypeComboBoxColumn As New DataGridViewComboBoxColumn()

        DataTypeComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        DataTypeComboBoxColumn.DataSource = dsDataType.Tables("DataTypes")
        DataTypeComboBoxColumn.DisplayMember = "Name"
        DataTypeComboBoxColumn.ValueMember = "Id"
        DataTypeComboBoxColumn.Name = "DataTypeId"
        DataTypeComboBoxColumn.HeaderText = "Data Type"
        DataTypeComboBoxColumn.DataPropertyName = "DataTypeId"
        dgvUHMITags.Columns.Add(DataTypeComboBoxColumn)

        StoreDataTypeInfo(dsDataType)

        ' Kept in a field because GetAndStoreMessageData sets its DataSource later; none is set
        ' here.
        oMessageComboBoxColumn = New DataGridViewComboBoxColumn()

        oMessageComboBoxColumn.SortMode = DataGridViewColumnSortMode.Automatic
        oMessageComboBoxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oMessageComboBoxColumn.DisplayMember = "Name"
        oMessageComboBoxColumn.ValueMember = "Id"
        oMessageComboBoxColumn.Name = "MessageId"
        oMessageComboBoxColumn.HeaderText = "Message"
        oMessageComboBoxColumn.DataPropertyName = "MessageId"
        dgvUHMITags.Columns.Add(oMessageComboBoxColumn)

        GetAndStoreMessageData()

        ' A fixed two-row table where 0 is Input and 1 is Output; GetMaskOfUsedBits treats 1 as
        ' output and any other value as input.
        Dim dsInputOutputData As DataSet = New DataSet
        Dim dtInputOutput As DataTable = New DataTable("InputOutput")
        dtInputOutput.Columns.Add("Name", GetType(String))
        dtInputOutput.Columns.Add("Id", GetType(Integer))
        dsInputOutputData.Tables.Add(dtInputOutput)

        Dim drInput As DataRow = dsInputOutputData.Tables("InputOutput").NewRow()
        drInput("Name") = "Input"
        drInput("Id") = 0
        dsInputOutputData.Tables("InputOutput").Rows.Add(drInput)
        Dim drOutput As DataRow = dsInputOutputData.Tables("InputOutput").NewRow()
        drOutput("Name") = "Output"
        drOutput("Id") = 1
        dsInputOutputData.Tables("InputOutput").Rows.Add(drOutput)

        Dim InputOutputColumn As New DataGridViewComboBoxColumn()

        InputOutputColumn.SortMode = DataGridViewColumnSortMode.Automatic
        InputOutputColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        InputOutputColumn.DataSource = dsInputOutputData.Tables("InputOutput")
        InputOutputColumn.DisplayMember = "Name"
        InputOutputColumn.ValueMember = "Id"
        InputOutputColumn.Name = "InputOutput"
        InputOutputColumn.HeaderText = "Input/Output"
        InputOutputColumn.DataPropertyName = "InputOutput"
        dgvUHMITags.Columns.Add(InputOutputColumn)

        Dim ivcol As New DataGridViewTextBoxColumn()

        ivcol.Name = "ByteOffset"
        ivcol.HeaderText = "Byte Offset"
        ivcol.DataPropertyName = "ByteOffset"
        dgvUHMITags.Columns.Add(ivcol)

        ivcol = New DataGridViewTextBoxColumn()

        ivcol.Name = "BitOffset"
        ivcol.HeaderText = "Bit Offset"
        ivcol.DataPropertyName = "BitOffset"
        dgvUHMITags.Columns.Add(ivcol)

        col = New DataGridViewTextBoxColumn()

        col.Name = "Description"
        col.HeaderText = "Description"
        col.DataPropertyName = "Description"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()
        ' Hidden columns like this one keep their fields bound to the grid rows without showing
        ' them.
        col.Visible = False
        col.Name = "Parent"
        col.HeaderText = "Parent"
        col.DataPropertyName = "Parent"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()
        col.Visible = False
        col.Name = "Type"
        col.HeaderText = "Type"
        col.DataPropertyName = "Type"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()

        col.Name = "ScaleFactor"
        col.HeaderText = "ScaleFactor"
        col.DataPropertyName = "ScaleFactor"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()

        col.Name = "ScaleOffset"
        col.HeaderText = "ScaleOffset"
        col.DataPropertyName = "ScaleOffset"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()

        col.Name = "RawMin"
        col.HeaderText = "Raw Min"
        col.DataPropertyName = "RawMin"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()

        col.Name = "RawMax"
        col.HeaderText = "Raw Max"
        col.DataPropertyName = "RawMax"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()
        col.Visible = False
        col.Name = "Unresolved"
        col.HeaderText = "Unresolved"
        col.DataPropertyName = "Unresolved"
        dgvUHMITags.Columns.Add(col)

        col = New DataGridViewTextBoxColumn()
        col.Visible = False
        col.Name = "ServerId"
        col.HeaderText = "ServerId"
        col.DataPropertyName = "ServerId"
        dgvUHMITags.Columns.Add(col)

        ' Each width is read back by column index, falling back to the current width. The splitter
        ' is stored as a fraction of the container width, so a saved 0.3 on a 1000-pixel container
        ' gives 300. The Try swallows failures in setting it, such as an out-of-range distance.
        For i As Integer = 0 To dgvUHMITags.Columns.Count - 1
            dgvUHMITags.Columns(i).Width = GetUserRegistryValue("UHMI\Editor\Variables", "dgvUHMITags" & i, dgvUHMITags.Columns(i).Width, False)
            Try

                SplitContainer1.SplitterDistance = SplitContainer1.Width * GetUserRegistryValue("UHMI\Editor\Variables", "SplitterDistance", SplitContainer1.SplitterDistance / SplitContainer1.Width, False)
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Saves each width by column index and the splitter as a fraction of the container width,
    ''' under the same keys that SetupUHMITagsGrid reads.
    ''' </summary>
    Private Sub frmVariables_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

        For i As Integer = 0 To dgvUHMITags.Columns.Count - 1
            SetUserRegistryValue("UHMI\Editor\Variables", "dgvUHMITags" & i, dgvUHMITags.Columns(i).Width)
        Next
        SetUserRegistryValue("UHMI\Editor\Variables", "SplitterDistance", SplitContainer1.SplitterDistance / SplitContainer1.Width)


    End Sub


    ''' <summary>
    ''' Adds the variables whose Parent equals nParent to the node collection, records each group in
    ''' oGroupList and recurses so a group's children become its child nodes. Parent links must not
    ''' form a cycle, or the recursion never ends. Rows that are not reached from the starting
    ''' parent are never added.
    ''' </summary>
    Private Sub BuildTagList(oTreeNodeCollection As TreeNodeCollection, nParent As Integer)
        Dim selectString As String

        ' Built from an Integer, so for nParent 5 the filter reads [parent]=5.
        selectString = "[parent]=" & nParent
        Dim rowsFound() As DataRow = dsUHMITags.Tables("Variables").Select(selectString)
        If (rowsFound.Length = 0) Then
            Exit Sub
        End If
        For Each TagRow As DataRow In rowsFound
            Dim Info As New TreeNodeVariable

            Info.Text = ADOSupport.GetCleanValue(TagRow("Name"))
            Info.nId = TagRow("Id")
            Info.nParent = TagRow("Parent")
            Info.eType = TagRow("Type")
            ' The node holds a reference to the DataRow itself, not a copy.
            Info.oDataRow = TagRow
            Info.fdSortOrder = ADOSupport.GetCleanSingleValue(TagRow("SortOrder"))

            oTreeNodeCollection.Add(Info)
            If TagRow("Type") = VariableRecordType.VariableGroup Then
                Dim Item As New GroupListItem
                Item.Id = Info.nId
                Item.Text = Info.Text
                Item.oTreeNode = Info
                oGroupList.Add(Item)
                BuildTagList(Info.Nodes, TagRow("Id"))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Marks the bits taken by each variable that has a message, byte offset, bit offset and data
    ''' type. Bits are only set here, never cleared, so the arrays should come fresh from
    ''' StoreMessageInfo. Variables whose message is not in oMessageInfoList are skipped silently.
    ''' </summary>
    Private Sub GetMaskOfUsedBits()

        Dim nByteOffset As Integer
        Dim nBitOffset As Integer
        Dim nUsedBytes As Integer
        Dim nMessageId As Integer

        Dim bErrors As Boolean = False
        For Each VariablesRow As DataRow In dsUHMITags.Tables("Variables").Rows
            If Not IsDBNull(VariablesRow("MessageId")) AndAlso
               Not IsDBNull(VariablesRow("ByteOffset")) AndAlso
               Not IsDBNull(VariablesRow("BitOffset")) Then

                nByteOffset = VariablesRow("ByteOffset")
                nBitOffset = VariablesRow("BitOffset")

                If Not IsDBNull(VariablesRow("DataTypeId")) Then
                    ' The loop marks as many consecutive bits as this value returns, starting at
                    ' the variable's absolute bit position.
                    nUsedBytes = GetSizeFromDataTypeId(VariablesRow("DataTypeId"))
                    nMessageId = VariablesRow("MessageId")
                    If oMessageInfoList.ContainsKey(nMessageId) Then
                        ' For example, ByteOffset 2, BitOffset 3 and a size of 4 mark bits 19 to
                        ' 22, since 2*8+3 = 19. With an InputSize of 2 there are 16 entries, so
                        ' all four are out of range and each is logged separately.
                        For nCtr As Integer = 0 To nUsedBytes - 1
                            If VariablesRow("InputOutput") = 1 Then
                                ' An out-of-range bit is logged and flagged rather than thrown, so
                                ' the other variables are still processed.
                                If (nByteOffset * 8 + nBitOffset + nCtr) >= oMessageInfoList(nMessageId).OutputBitInUse.GetLength(0) Then
                                    LogError(VariablesRow("Name") & " has an offset of " & nByteOffset & " which is larger than the output buffer size")
                                    bErrors = True
                                Else
                                    oMessageInfoList(nMessageId).OutputBitInUse(nByteOffset * 8 + nBitOffset + nCtr) = True
                                End If
                            Else
                                If (nByteOffset * 8 + nBitOffset + nCtr) >= oMessageInfoList(nMessageId).InputBitInUse.GetLength(0) Then
                                    LogError(VariablesRow("Name") & " has an offset of " & nByteOffset & " which is larger than the input buffer size")
                                    bErrors = True
                                Else
                                    oMessageInfoList(nMessageId).InputBitInUse(nByteOffset * 8 + nBitOffset + nCtr) = True
                                End If
                            End If
                        Next
                    Else
                    End If
                End If
            End If
        Next

        ' Only one message box appears, however many errors were logged.
        If bErrors Then
            MsgBox("There was at least one variable that had an invalid byte offset.  Please check the log file '" & sErrorLogFile & "' for more information.")
        End If

    End Sub

End Class
