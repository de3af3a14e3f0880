Imports System.Data.Sql
Imports System.Data.SqlClient
Imports FendaToCommon
Imports FendaToControls

Partial Public Class frmVariablesNew
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ' True while a child is clearing its parent's check, so the parent does not clear its children.
    Private m_bUncheckingParent As Boolean = False

#End Region

    Private Sub LoadUHMITags()
        tvUHMITags.Nodes.Clear()

        dsUHMITags.Clear()

        Dim sSQL As String

        Dim oSqlCommandBuilder As New SqlCommandBuilder(oSqlDataAdapter)

        Dim oParam As SqlParameter

        If m_bIncludesEventClassMask Then ' Event Class Mask is available
            If m_bIncludesEventFlags Then ' Event Flags is available
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventFlags=@p26, EventClassMask=@p27 Where Id = @Id"
            Else ' EventFlags not Available
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventClassMask=@p27 Where Id = @Id"
            End If
        Else ' Event Class Mask not Available
            If m_bIncludesEventFlags Then ' Event Flags is available
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25, EventFlags=@p26 Where Id = @Id"
            Else ' EventFlags not Available
                sSQL = "Update Variables Set ServerId=@p1, Type=@p2, Parent=@p3, MessageId=@p4, EventCategoryId=@p5, TrendId=@p6, DataTypeId=@p7, Name=@p8, BaseTag=@p9, Scope=@p10, "
                sSQL &= "Description=@p11, EventText=@p12, ScaleFactor=@p13, ScaleOffset=@p14, Units=@p15, UserItem1=@p16, UserItem2=@p17, Flags=@p18, Alias=@p19, Unresolved=@p20, BitOffset=@p21, "
                sSQL &= "ByteOffset=@p22, SortOrder=@p23, RawMin=@p24, RawMax=@p25 Where Id = @Id"
            End If
        End If

        ' Setup the Update command.
        oSqlDataAdapter.UpdateCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@p1", SqlDbType.Int, 0, "ServerId")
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

        If m_bIncludesEventFlags Then
            oSqlDataAdapter.UpdateCommand.Parameters.Add("@p26", SqlDbType.Int, 0, "EventFlags")

        End If
        If m_bIncludesEventClassMask Then
            oSqlDataAdapter.UpdateCommand.Parameters.Add("@p27", SqlDbType.Int, 0, "EventClassMask")
        End If
        ' The WHERE matches on Id alone. Updates therefore overwrite the stored row without
        ' comparing its old values.
        oSqlDataAdapter.UpdateCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' The command builder can only generate the delete if the adapter's SelectCommand returns
        ' a primary key or unique column.
        oSqlDataAdapter.DeleteCommand = oSqlCommandBuilder.GetDeleteCommand

        ' Depending on whether we have event flags or not, we are going to set up different commands.
        oSqlDataAdapter.InsertCommand = oSqlCommandBuilder.GetInsertCommand
        If m_bIncludesEventClassMask Then ' Event Class Mask is available
            If m_bIncludesEventFlags Then ' Event Flags is available
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventFlags], [EventClassMask]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26, @p27); Select @Id=SCOPE_IDENTITY();"
            Else ' EventFlags not Available
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventClassMask]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p27); Select @Id=SCOPE_IDENTITY();"
            End If
        Else ' Event Class Mask not Available
            If m_bIncludesEventFlags Then ' Event Flags is available
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax], [EventFlags]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26); Select @Id=SCOPE_IDENTITY();"
            Else ' EventFlags not Available
                sSQL = "INSERT INTO [Variables] ([ServerId], [Type], [Parent], [MessageId], [EventCategoryId], [TrendId], [DataTypeId], [Name], [BaseTag], [Scope], "
                sSQL &= "[Description], [EventText], [ScaleFactor], [ScaleOffset], [Units], [UserItem1], [UserItem2], [Flags], [Alias], [Unresolved], [BitOffset], "
                sSQL &= "[ByteOffset], [SortOrder], [RawMin], [RawMax]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25); Select @Id=SCOPE_IDENTITY();"
            End If
        End If

        ' Replaces the builder's insert command with the hand-written one, so that the identity
        ' value can come back through @Id.
        oSqlDataAdapter.InsertCommand = New SqlCommand(sSQL, oSqlDataAdapter.SelectCommand.Connection)

        ' Add column mappings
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

        If m_bIncludesEventFlags Then
            oSqlDataAdapter.InsertCommand.Parameters.Add("@p26", SqlDbType.Int, 0, "EventFlags")

        End If

        If m_bIncludesEventClassMask Then
            oSqlDataAdapter.InsertCommand.Parameters.Add("@p27", SqlDbType.Int, 0, "EventClassMask")
        End If

        ' Add the Id parameter.
        oParam = oSqlDataAdapter.InsertCommand.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")

        ' Specify that this parameter is really for output.
        ' This is used when inserting a blank row.
        oParam.Direction = ParameterDirection.Output

        oSqlDataAdapter.Fill(dsUHMITags, "Variables")


        Dim oColumn As DataColumn

        ' Add column to not save the data type.
        oColumn = New DataColumn
        oColumn.ColumnName = "Resolve"
        oColumn.DataType = GetType(System.Boolean)
        dsUHMITags.Tables("Variables").Columns.Add(oColumn)

        ' Add column to determine if Id should be written into db file.
        oColumn = New DataColumn
        oColumn.ColumnName = "WriteToFile"
        oColumn.DataType = GetType(System.Boolean)
        dsUHMITags.Tables("Variables").Columns.Add(oColumn)

        ' Add column to determine if the variable should be kept in the database.
        oColumn = New DataColumn
        oColumn.ColumnName = "KeepInDB"
        oColumn.DataType = GetType(System.Boolean)
        dsUHMITags.Tables("Variables").Columns.Add(oColumn)

        ' Add column to determine if the variable should be kept in the database.
        oColumn = New DataColumn
        oColumn.ColumnName = "NullDataType"
        oColumn.DataType = GetType(System.Boolean)
        dsUHMITags.Tables("Variables").Columns.Add(oColumn)

        ' Add column to determine if the variable is an input or output.
        ' 0 = input, 1 = output
        oColumn = New DataColumn
        oColumn.ColumnName = "InputOutput"
        oColumn.DataType = GetType(System.Int32)
        ' Holds 0 for input and 1 for output. It is derived from Flags on every load, so it must
        ' be recomputed if Flags changes.
        dsUHMITags.Tables("Variables").Columns.Add(oColumn)

        'Check for null values in the flags field.
        Dim bUpdateRequired As Boolean = False

        ' Null Flags get a value derived from the message's output size. Non-null Flags keep their
        ' stored value and only set InputOutput.
        For Each dRow As DataRow In dsUHMITags.Tables("Variables").Rows
            If IsDBNull(dRow("Flags")) Then
                bUpdateRequired = True
                Dim nOutputTagSize As Integer = 0
                If Not IsDBNull(dRow("MessageId")) Then
                    Dim nMessageId As Integer = CInt(dRow("MessageId"))
                    ' A MessageId that is missing from oMessageInfoList counts as output size 0,
                    ' so the tag is treated as an input.
                    If oMessageInfoList.ContainsKey(nMessageId) Then
                        nOutputTagSize = oMessageInfoList(nMessageId).OutputSize
                    End If
                End If
                If nOutputTagSize > 0 Then
                    ' 2 ^ n is a Double, so the stored Flags value has only the output bit set and
                    ' every other bit clear. With nOutputBitNumber = 3 this stores 8.
                    dRow("Flags") = 2 ^ UHMIEditorGlobal.nOutputBitNumber
                    dRow("InputOutput") = 1
                Else
                    dRow("Flags") = 0
                    dRow("InputOutput") = 0
                End If

            Else
                ' Tests only the output bit and ignores the other bits. With nOutputBitNumber = 3,
                ' Flags = 10 gives 10 And 8 = 8, so the tag is an output. Flags = 5 gives 0, so it
                ' is an input.
                If (dRow("Flags") And 2 ^ UHMIEditorGlobal.nOutputBitNumber) > 0 Then
                    dRow("InputOutput") = 1
                Else
                    dRow("InputOutput") = 0
                End If
            End If
        Next


        ' Every row had InputOutput assigned above, so every row is now Modified. When any Flags
        ' was null, this Update therefore sends all rows back through UpdateCommand, not just the
        ' rows that were derived.
        If bUpdateRequired Then
            oSqlDataAdapter.Update(dsUHMITags, "Variables")
        End If

        ' Marks the derived Flags and InputOutput values as unchanged. Without this, the next save
        ' would write every row again even though the user edited nothing.
        dsUHMITags.AcceptChanges()
        ' Get the Mask of used bits of each object
        GetMaskOfUsedBits()

        'Create our Variables root node and add it to the collection
        Dim oTreeNode As New TreeNodeVariable
        oTreeNode.nId = 0
        oTreeNode.eType = VariableRecordType.VariableRoot
        oTreeNode.Text = "Variables"

        Dim oItem As New GroupListItem
        oItem.Id = 0
        oItem.Text = "Root"
        oItem.oTreeNode = oTreeNode


        oGroupList.Add(oItem)


        ' Nodes.Add returns the index of the new node. That index is kept so the root can be
        ' looked up again below.
        nVariablesNodeInTreeView = tvUHMITags.Nodes.Add(oTreeNode)

        BuildTagList(tvUHMITags.Nodes(nVariablesNodeInTreeView).Nodes, 0)

        tvUHMITags.SelectedNode = tvUHMITags.Nodes(nVariablesNodeInTreeView)


        oBSUHMITags.DataSource = dsUHMITags
        oBSUHMITags.DataMember = "Variables"

        dgvUHMITags.DataSource = oBSUHMITags


        ' Only display the variables that are understood by our TreeView
        oBSUHMITags.Filter = "[type]=0 and [parent]=0"

    End Sub


    ''' <summary>
    '''     Function that fills the checkbox list for the event classes.
    ''' </summary>
    Private Sub FillEventClassCheckbox()
        Dim oReader As SqlDataReader = Nothing

        Try
            ' Each item carries the class's BitNumber as its value. Any error is reported to the
            ' user, and the list may be left empty or only partly filled.
            oReader = ADOSupport.ExecuteSQLWithReturn("Select * From EventClasses Where ServerId=" & UHMIEditorGlobal.gnServerId, UHMIEditorGlobal.gsConnectionString, 30)

            While oReader.Read
                chkEventClass.Items.Add(New CommonGlobal.ValueIdComboBoxItem(ADOSupport.GetCleanIDValue(oReader("BitNumber")), ADOSupport.GetCleanValue(oReader("Name"))))
            End While

        Catch ex As Exception
            MsgBox("Unable to load the event classes: " & ex.Message)

        Finally
            ' The reader is closed on both the success and the error path.
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try

    End Sub


    ''' <summary>
    '''     Function that checks whether user is read only by issuing a phony update command.
    ''' </summary>
    ''' <returns>Boolean - True if user is read only; otherwise, false. </returns>
    Private Function IsUserReadOnly() As Boolean
        ' Any failure counts as read-only, including an unreachable server or a missing table.
        Dim bIsReadOnly As Boolean = True
        Dim oReader As SqlDataReader = Nothing
        Dim sSQL As String = ""

        Try
            ' The probe rewrites the first row's Description with its own value, so the data is
            ' left as it was. A user without UPDATE permission gets an exception, and bIsReadOnly
            ' stays True.
            oReader = ADOSupport.ExecuteSQLWithReturn("Select Top 1 * From Variables", UHMIEditorGlobal.gsConnectionString, 30)

            If oReader.Read Then
                If IsDBNull(oReader("Description")) Then
                    sSQL &= "Update Variables Set Description = NULL Where Id = " & ADOSupport.GetCleanIDValue(oReader("Id"))
                Else
                    ' Doubling single quotes keeps the literal intact, so the value written back
                    ' is identical to the one read.
                    sSQL &= "Update Variables Set Description = '" & Replace(CStr(oReader("Description")), "'", "''") & "' Where Id = " & ADOSupport.GetCleanIDValue(oReader("Id"))
                End If

                ADOSupport.ExecuteSQL(sSQL, UHMIEditorGlobal.gsConnectionString)
            End If
            ' Reached whenever no exception occurs, including when Variables is empty and no
            ' update is tried. An empty table therefore reports the user as writable.
            bIsReadOnly = False
        Catch ex As Exception

        Finally
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try

        Return bIsReadOnly

    End Function

    Private Sub frmVariables_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Fix the top panel
        Panel1.Visible = True
        MenuStrip1.BackColor = Panel1.BackColor

        txtSearch.Text = sInitialSearchText

        ' Determine if user is read only.
        m_bReadOnly = IsUserReadOnly()

        ' If user if read only, set control properties to prevent data entry.
        If m_bReadOnly Then
            dgvUHMITags.ReadOnly = True
            dgvUHMITags.AllowUserToDeleteRows = False
            dgvUHMITags.AllowUserToAddRows = False
            btnSave.Visible = False
            btnMoveTagsGroups.Visible = False
            tvUHMITags.LabelEdit = False
            lblReadOnly.Visible = True
            btnTags.Visible = False
            btnMoveTagsGroups.Visible = False
        End If

        If UHMIEditorGlobal.EventClassesAvailable Then
            chkEventClass.Enabled = True
            lblEventClass.Enabled = True

            FillEventClassCheckbox()
        End If

        ProbeEventColumns()

        ' See if a server has been selected.
        If UHMIEditorGlobal.gnServerId = -1 Then
            MsgBox("You must select a server from File/Servers before you can use this screen.")
        End If


        dgvUHMITags.Visible = False
        pnlInfo.Visible = False
        pnlMoveTagsGroups.Visible = False

        dgvUHMITags.Dock = DockStyle.Fill
        pnlInfo.Dock = DockStyle.Fill
        pnlMoveTagsGroups.Dock = DockStyle.Fill

        ' Must be off before SetupUHMITagsGrid so that binding the DataSet does not add a column
        ' for every field, including the helper columns.
        dgvUHMITags.AutoGenerateColumns = False

        SetupUHMITagsGrid()
        LoadUHMITags()

        'Setup the Tag Array used during searching
        ReDim oTagArray(tvUHMITags.GetNodeCount(False) - 1)
        tvUHMITags.Nodes.CopyTo(oTagArray, 0)

    End Sub

    Private Sub dgvUHMITags_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvUHMITags.DataError

        ' We can get a FormatException if the MessageId is not in range for the database.
        ' So, we are going to ignore that and MsgBox everything else.
        Dim dgView As DataGridView = CType(sender, DataGridView)
        ' See if this is the MessageId column.
        If dgView.Columns(e.ColumnIndex).Name = "MessageId" Then
            ' It's the MessageId column, so just eat the exception.
            Exit Sub
        End If

        ' If the screen isn't properly formatted an error will occur here.
        If TypeOf (e.Exception) Is System.FormatException Then
            MsgBox("Data is not in the correct format.")
        End If

    End Sub

#Region "Treeview Routines"
    ''' <summary>
    ''' This routine determines if a node or a group of nodes should be
    ''' checked or unchecked.
    ''' </summary>
    Private Sub tvUHMITags_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvUHMITags.AfterCheck
        ' If we uncheck a child make sure the parent is also unchecked
        Dim oTreeNode As TreeNodeVariable = CType(e.Node, TreeNodeVariable)
        Dim bFromChild As Boolean = m_bUncheckingParent

        ' Clearing the parent raises AfterCheck for the parent as well.
        If Not oTreeNode.Checked AndAlso Not oTreeNode.Parent Is Nothing AndAlso oTreeNode.Parent.Checked Then
            m_bUncheckingParent = True
            oTreeNode.Parent.Checked = False
            m_bUncheckingParent = bFromChild
        End If

        ' If its a group, we also want to check/uncheck all children
        If (oTreeNode.eType = VariableRecordType.VariableGroup Or oTreeNode.eType = VariableRecordType.VariableRoot) AndAlso Not bFromChild Then
            ' Setting each child's Checked raises AfterCheck for that child, so a check on a group
            ' spreads to every descendant. Every child node must be a TreeNodeVariable, or the
            ' loop cast fails.
            For Each oChild As TreeNodeVariable In oTreeNode.Nodes
                oChild.Checked = oTreeNode.Checked
            Next
        End If

    End Sub

#End Region


End Class
