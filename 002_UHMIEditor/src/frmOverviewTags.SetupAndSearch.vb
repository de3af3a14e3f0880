' Builds and manages a tag-browsing form: it lays out two data-bound grids with hidden key
' columns, restores their column widths from per-user registry values, and saves those widths and
' the splitter position when the handle is destroyed. It also checks and extends the database
' schema and fills the status-type combo from a screens table. A tag tree is built recursively
' from the "Variables" table. Search rebuilds tvUHMITags from filtered copies of the nodes in
' oTagArray, and Clear restores clones of them. Selecting a tag copies its name to the clipboard,
' and leaf nodes can be dragged out as TreeNode data.
Imports FendaToCommon
Imports FendaToCommon.ADOSupport

Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

#Region "Statuses Grid"
    Private Sub SetupStatusesGrid()
        ' With auto-generation off, only the columns added below appear, and each one binds by
        ' DataPropertyName to the data field of the same name.
        dgvStatuses.AutoGenerateColumns = False

        ' The first four columns are hidden and read-only, so their key values stay on each row
        ' for binding but cannot be seen or edited.
        Dim colId As New DataGridViewTextBoxColumn
        colId.SortMode = DataGridViewColumnSortMode.NotSortable
        colId.ReadOnly = True
        colId.Visible = False
        colId.Name = "Id"
        colId.HeaderText = colId.Name
        colId.DataPropertyName = colId.Name
        dgvStatuses.Columns.Add(colId)

        Dim colServerId As New DataGridViewTextBoxColumn
        colServerId.SortMode = DataGridViewColumnSortMode.NotSortable
        colServerId.ReadOnly = True
        colServerId.Visible = False
        colServerId.Name = "ServerId"
        colServerId.HeaderText = colServerId.Name
        colServerId.DataPropertyName = colServerId.Name
        dgvStatuses.Columns.Add(colServerId)

        Dim colColumnId As New DataGridViewTextBoxColumn
        colColumnId.SortMode = DataGridViewColumnSortMode.NotSortable
        colColumnId.ReadOnly = True
        colColumnId.Visible = False
        colColumnId.Name = "ColumnId"
        colColumnId.HeaderText = colColumnId.Name
        colColumnId.DataPropertyName = colColumnId.Name
        dgvStatuses.Columns.Add(colColumnId)

        Dim colSectionId As New DataGridViewTextBoxColumn
        colSectionId.SortMode = DataGridViewColumnSortMode.NotSortable
        colSectionId.ReadOnly = True
        colSectionId.Visible = False
        colSectionId.Name = "SectionId"
        colSectionId.HeaderText = colSectionId.Name
        colSectionId.DataPropertyName = colSectionId.Name
        dgvStatuses.Columns.Add(colSectionId)

        Dim colIndex As New DataGridViewTextBoxColumn
        ' Programmatic sort mode means a header click does not sort by itself; this column sorts
        ' only when code asks it to.
        colIndex.SortMode = DataGridViewColumnSortMode.Programmatic
        colIndex.ReadOnly = True
        colIndex.Name = "Index"
        colIndex.HeaderText = "Evaluation Order"
        colIndex.DataPropertyName = colIndex.Name
        dgvStatuses.Columns.Add(colIndex)

        Dim colCaption As New DataGridViewTextBoxColumn
        colCaption.SortMode = DataGridViewColumnSortMode.NotSortable
        colCaption.Name = "Caption"
        colCaption.HeaderText = colCaption.Name
        colCaption.DataPropertyName = colCaption.Name
        dgvStatuses.Columns.Add(colCaption)

        ' ValueType is set to String, so the bound color value is handled as text by this custom
        ' column type.
        Dim colForegroundCT As New DataGridViewColorStringColumn
        colForegroundCT.SortMode = DataGridViewColumnSortMode.NotSortable
        colForegroundCT.ValueType = GetType(String)
        colForegroundCT.Name = "ForegroundColor"
        colForegroundCT.HeaderText = "Foreground Color"
        colForegroundCT.DataPropertyName = colForegroundCT.Name
        dgvStatuses.Columns.Add(colForegroundCT)

        Dim colBackgroundCT As New DataGridViewColorStringColumn
        colBackgroundCT.SortMode = DataGridViewColumnSortMode.NotSortable
        colBackgroundCT.ValueType = GetType(String)
        colBackgroundCT.Name = "BackgroundColor"
        colBackgroundCT.HeaderText = "Background Color"
        colBackgroundCT.DataPropertyName = colBackgroundCT.Name
        dgvStatuses.Columns.Add(colBackgroundCT)

        Dim colExpression As New DataGridViewTextBoxColumn
        colExpression.SortMode = DataGridViewColumnSortMode.NotSortable
        colExpression.Name = "Expression"
        colExpression.HeaderText = colExpression.Name
        colExpression.DataPropertyName = colExpression.Name
        dgvStatuses.Columns.Add(colExpression)

        ' Widths are stored by column position, with hidden columns counted, so the Index column
        ' is "dgvStatuses4". The current width is passed as the default, so a missing value keeps
        ' the designer width. Reordering the columns would shift which saved width each one gets.
        For nColumn As Integer = 0 To dgvStatuses.Columns.Count - 1
            dgvStatuses.Columns(nColumn).Width = CInt(FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\OverviewTags", "dgvStatuses" & nColumn.ToString, dgvStatuses.Columns(nColumn).Width, False))
        Next
    End Sub
#End Region

#Region "SCFeedbacks Grid"
    ''' <summary>
    ''' Uses the same layout as the statuses grid plus a hidden OtherId column. That moves Index to
    ''' position 5, and its header is its name rather than "Evaluation Order".
    ''' </summary>
    Private Sub SetupFeedbacksGrid()
        dgvSCFeedbacks.AutoGenerateColumns = False

        Dim colId As New DataGridViewTextBoxColumn
        colId.SortMode = DataGridViewColumnSortMode.NotSortable
        colId.ReadOnly = True
        colId.Visible = False
        colId.Name = "Id"
        colId.HeaderText = colId.Name
        colId.DataPropertyName = colId.Name
        dgvSCFeedbacks.Columns.Add(colId)

        Dim colServerId As New DataGridViewTextBoxColumn
        colServerId.SortMode = DataGridViewColumnSortMode.NotSortable
        colServerId.ReadOnly = True
        colServerId.Visible = False
        colServerId.Name = "ServerId"
        colServerId.HeaderText = colServerId.Name
        colServerId.DataPropertyName = colServerId.Name
        dgvSCFeedbacks.Columns.Add(colServerId)

        Dim colColumnId As New DataGridViewTextBoxColumn
        colColumnId.SortMode = DataGridViewColumnSortMode.NotSortable
        colColumnId.ReadOnly = True
        colColumnId.Visible = False
        colColumnId.Name = "ColumnId"
        colColumnId.HeaderText = colColumnId.Name
        colColumnId.DataPropertyName = colColumnId.Name
        dgvSCFeedbacks.Columns.Add(colColumnId)

        Dim colSectionId As New DataGridViewTextBoxColumn
        colSectionId.SortMode = DataGridViewColumnSortMode.NotSortable
        colSectionId.ReadOnly = True
        colSectionId.Visible = False
        colSectionId.Name = "SectionId"
        colSectionId.HeaderText = colSectionId.Name
        colSectionId.DataPropertyName = colSectionId.Name
        dgvSCFeedbacks.Columns.Add(colSectionId)

        Dim colOtherId As New DataGridViewTextBoxColumn
        colOtherId.SortMode = DataGridViewColumnSortMode.NotSortable
        colOtherId.ReadOnly = True
        colOtherId.Visible = False
        colOtherId.Name = "OtherId"
        colOtherId.HeaderText = colOtherId.Name
        colOtherId.DataPropertyName = colOtherId.Name
        dgvSCFeedbacks.Columns.Add(colOtherId)

        Dim colIndex As New DataGridViewTextBoxColumn
        colIndex.SortMode = DataGridViewColumnSortMode.Programmatic
        colIndex.ReadOnly = True
        colIndex.Name = "Index"
        colIndex.HeaderText = colIndex.Name
        colIndex.DataPropertyName = colIndex.Name
        dgvSCFeedbacks.Columns.Add(colIndex)

        Dim colCaption As New DataGridViewTextBoxColumn
        colCaption.SortMode = DataGridViewColumnSortMode.NotSortable
        colCaption.Name = "Caption"
        colCaption.HeaderText = colCaption.Name
        colCaption.DataPropertyName = colCaption.Name
        dgvSCFeedbacks.Columns.Add(colCaption)

        Dim colForegroundCT As New DataGridViewColorStringColumn
        colForegroundCT.SortMode = DataGridViewColumnSortMode.NotSortable
        colForegroundCT.ValueType = GetType(String)
        colForegroundCT.Name = "ForegroundColor"
        colForegroundCT.HeaderText = "Foreground Color"
        colForegroundCT.DataPropertyName = colForegroundCT.Name
        dgvSCFeedbacks.Columns.Add(colForegroundCT)

        Dim colBackgroundCT As New DataGridViewColorStringColumn
        colBackgroundCT.SortMode = DataGridViewColumnSortMode.NotSortable
        colBackgroundCT.ValueType = GetType(String)
        colBackgroundCT.Name = "BackgroundColor"
        colBackgroundCT.HeaderText = "Background Color"
        colBackgroundCT.DataPropertyName = colBackgroundCT.Name
        dgvSCFeedbacks.Columns.Add(colBackgroundCT)

        Dim colExpression As New DataGridViewTextBoxColumn
        colExpression.SortMode = DataGridViewColumnSortMode.NotSortable
        colExpression.Name = "Expression"
        colExpression.HeaderText = colExpression.Name
        colExpression.DataPropertyName = colExpression.Name
        dgvSCFeedbacks.Columns.Add(colExpression)

        For nColumn As Integer = 0 To dgvSCFeedbacks.Columns.Count - 1
            ' Covers keys "dgvSCFeedbacks0" through "dgvSCFeedbacks9" for the ten columns. These
            ' are the same keys HandleDestroyed writes.
            dgvSCFeedbacks.Columns(nColumn).Width = CInt(FendaToCommon.RegistryFunctions.GetUserRegistryValue("UHMI\Editor\OverviewTags", "dgvSCFeedbacks" & nColumn.ToString, dgvSCFeedbacks.Columns(nColumn).Width, False))
        Next
    End Sub
#End Region


    ''' <summary>
    ''' CheckForUpdates runs first, while the form's controls still exist. The widths are then
    ''' written under the same positional keys that the Setup methods read.
    ''' </summary>
    Private Sub frmOverviewTags_HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        CheckForUpdates()

        For nColumn As Integer = 0 To dgvStatuses.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\OverviewTags", "dgvStatuses" & nColumn.ToString, dgvStatuses.Columns(nColumn).Width)
        Next
        For nColumn As Integer = 0 To dgvSCFeedbacks.Columns.Count - 1
            FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\OverviewTags", "dgvSCFeedbacks" & nColumn.ToString, dgvSCFeedbacks.Columns(nColumn).Width)
        Next

        ' The splitter is saved as a fraction of the container width rather than in pixels; for
        ' example, 300 of 1200 is stored as 0.25.
        FendaToCommon.RegistryFunctions.SetUserRegistryValue("UHMI\Editor\OverviewTags", "SplitterDistance", SplitContainer1.SplitterDistance / SplitContainer1.Width)
    End Sub

    ''' <summary>
    ''' Recurses only into GroupBoxes. A text box inside another kind of container, such as a Panel,
    ''' is not wired to txtSomeTextBox_TextChanged.
    ''' </summary>
    Private Sub SetTextChangedEvents(ByVal oCC As Control.ControlCollection)

        For Each oControl As Control In oCC
            If TypeOf oControl Is TextBox Then
                AddHandler oControl.TextChanged, AddressOf txtSomeTextBox_TextChanged
            ElseIf TypeOf (oControl) Is GroupBox Then
                SetTextChangedEvents(oControl.Controls)
            Else
                'don't need to process other types
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each row of a schema table describes one result column, and its first field is the column
    ''' name. The match ignores case through LCase. Any exception during the scan gives False.
    ''' </summary>
    Private Function IncludesColumn(ByVal oDT As DataTable, ByVal sColumnName As String) As Boolean
        Try

            For Each oRow As DataRow In oDT.Rows
                If LCase(oRow(0)) = LCase(sColumnName) Then
                    Return True
                End If
            Next
        Catch ex As Exception
            'don't care
        End Try

        Return False
    End Function

    Private Sub GetSectionalControl()
        Dim rrSet As SqlClient.SqlDataReader = Nothing
        Try
            ' Top 1 keeps the query small, because only the reader's schema is used here, not its
            ' data.
            rrSet = ExecuteSQLWithReturn("Select Top 1 * From OverviewStatuses", UHMIEditorGlobal.gsConnectionString, 30)
            ' If the query fails, the flag keeps whatever value it already had, since the
            ' exception is swallowed.
            m_bIncludesSectionalControl = IncludesColumn(rrSet.GetSchemaTable, "OtherId")
        Catch ex As Exception
            'don't care
        Finally
            'clean up
            If Not rrSet Is Nothing AndAlso Not rrSet.IsClosed Then
                rrSet.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each screen row becomes a combo item carrying its ID and an info entry keyed by its Name. On
    ''' an error, the message is shown and the loop stops, but the items already added stay in
    ''' place.
    ''' </summary>
    Private Sub AddUserDefinedDriveDiagnostics()
        Dim rr As SqlClient.SqlDataReader = Nothing

        Try
            ' The Finally block closes the reader on both the success and the error path.
            rr = ExecuteSQLWithReturn("Select * From UserDefinedDriveDiagnosticsScreens", UHMIEditorGlobal.gsConnectionString, 30)

            Do While rr.Read
                cboStatusType.Items.Add(New FendaToCommon.CommonGlobal.ValueIdComboBoxItem(CInt(rr("ID")), ADOSupport.GetCleanValue(rr("Name"))))
                Dim oInfo As New UserDefinedDriveInfo
                oInfo.Id = CInt(rr("ID"))
                oInfo.Name = ADOSupport.GetCleanValue(rr("Name"))
                oUserDefinedDriveInfo.Add(oInfo.Name, oInfo)
            Loop
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            'clean up
            If Not rr Is Nothing AndAlso Not rr.IsClosed Then
                rr.Close()
            End If
        End Try

    End Sub

    Private Sub UpdateDriveInfoTable()
        Dim sSQL As String = ""

        'new UserDefinedDriveDiagnosticsScreens support
        sSQL &= "If Not Exists (Select Column_Name From INFORMATION_SCHEMA.columns Where Table_Name = 'OverviewDriveInfo' And Column_Name = 'UserDefinedDriveDiagnosticsScreenName') "
        sSQL &= "Alter Table OverviewDriveInfo ADD UserDefinedDriveDiagnosticsScreenName varchar(250) NULL; "

        Try
            Call ExecuteSQL(sSQL, UHMIEditorGlobal.gsConnectionString)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

#Region "Menu Functions"

    Protected Sub MenuOnSearch()

        ' With an empty search, the tree is reset instead. The flag stops MenuOnClear from writing
        ' the placeholder text back into the box the user just emptied; MenuOnClear then resets
        ' the flag.
        If txtSearch.Text = "" Then
            m_bDontClearSearch = True
            MenuOnClear()
            Exit Sub
        End If

        bSearchActive = True

        ' Only the display tree is rebuilt. FindInNodes returns new nodes, so the nodes in
        ' oTagArray are never changed or moved.
        tvUHMITags.Nodes.Clear()

        For Each oTopNode As TreeNode In oTagArray

            Dim oNewNode As TreeNode = FindInNodes(oTopNode, txtSearch.Text)

            If Not oNewNode Is Nothing Then
                tvUHMITags.Nodes.Add(oNewNode)
            End If

        Next

        tvUHMITags.ExpandAll()

        If tvUHMITags.Nodes.Count > 0 Then
            ' The handler is called directly to act on the first result; it copies the name only
            ' when that node is a tag.
            tvUHMITags_AfterSelect(Nothing, New TreeViewEventArgs(tvUHMITags.Nodes(0)))
        End If

    End Sub

    ''' <summary>
    ''' Returns a new pruned copy or Nothing, matching without regard to case. A tag's text includes
    ''' its " - description", so descriptions are searched too. For example, searching "pump" under
    ''' folder "Pumps" with tags "P1 - inlet" and "Pump2" returns Pumps holding only Pump2.
    ''' </summary>
    Private Function FindInNodes(ByVal oTopNode As TreeNode, ByVal sSearchText As String) As TreeNode
        Dim oResult As TreeNode = Nothing

        If oTopNode.Tag = CInt(Consts.VariableType.Tag) Then

            If InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0 Then

                Dim oNewNode As New TreeNode
                oNewNode.Text = oTopNode.Text
                oNewNode.Tag = oTopNode.Tag
                Return oNewNode

            End If

        Else

            ' A folder with no children is kept only when its own text matches.
            If oTopNode.Nodes.Count = 0 Then

                If InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0 Then

                    If oResult Is Nothing Then
                        oResult = New TreeNode
                        oResult.Text = oTopNode.Text
                        oResult.Tag = oTopNode.Tag
                    End If

                End If

            Else

                For Each oNode As TreeNode In oTopNode.Nodes

                    Dim oFoundNode As TreeNode = FindInNodes(oNode, sSearchText)

                    ' A folder whose own text matches is kept even when no child matches, but only
                    ' the matching children are attached. Or evaluates both sides, so the InStr
                    ' check runs on every loop pass.
                    If Not oFoundNode Is Nothing Or InStr(LCase(oTopNode.Text), LCase(sSearchText)) > 0 Then

                        If oResult Is Nothing Then
                            oResult = New TreeNode
                            oResult.Text = oTopNode.Text
                            oResult.Tag = oTopNode.Tag
                        End If

                        If Not oFoundNode Is Nothing Then
                            oResult.Nodes.Add(oFoundNode)
                        End If

                    End If

                Next

            End If

        End If


        Return oResult
    End Function

    Private Sub tvUHMITags_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvUHMITags.AfterSelect


        ' Folder nodes are ignored; only tag nodes reach the clipboard.
        If e.Node.Tag <> CInt(Consts.VariableType.Tag) Then
            Exit Sub
        End If

        Dim sTagName As String = e.Node.Text

        ' Strips the description that BuildTagList appended, splitting at the first " - ". For
        ' example, "TT101 - Tank temp" becomes "TT101".
        If InStr(sTagName, " - ") > 0 Then
            sTagName = Split(sTagName, " - ")(0)
        End If

        Clipboard.SetText(sTagName, TextDataFormat.Text)


    End Sub


    ''' <summary>
    ''' Requires oTagArray to hold at least one node, because Nodes(0) is read below.
    ''' </summary>
    Protected Sub MenuOnClear()
        bSearchActive = False

        If Not m_bDontClearSearch Then txtSearch.Text = sInitialSearchText

        m_bDontClearSearch = False

        tvUHMITags.Nodes.Clear()

        For Each oNode As TreeNode In oTagArray
            ' Clones are added so the master nodes in oTagArray never become owned by the display
            ' tree.
            tvUHMITags.Nodes.Add(oNode.Clone)
        Next

        tvUHMITags.Nodes.Item(0).Expand()

        tvUHMITags_AfterSelect(Nothing, New TreeViewEventArgs(tvUHMITags.Nodes(0)))

    End Sub

    ''' <summary>
    ''' The timer acts as a debounce: every keystroke restarts it, so a search runs once after
    ''' typing pauses. Disabling it here stops the search from repeating.
    ''' </summary>
    Private Sub tmrSearch_Tick(sender As System.Object, e As System.EventArgs) Handles tmrSearch.Tick

        MenuOnSearch()
        tmrSearch.Enabled = False

    End Sub

    Private Sub txtSearch_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown

        ' Enter searches at once without waiting for the timer. Marking the key handled keeps the
        ' text box from acting on it as well.
        If e.KeyData = Keys.Enter Then
            Call tmrSearch_Tick(Nothing, Nothing)
            e.Handled = True
        Else
            ' Stop followed by Start restarts the full interval on each key press.
            tmrSearch.Stop()
            tmrSearch.Start()
        End If

    End Sub

    Private Sub btnSearch_Click(sender As System.Object, e As System.EventArgs) Handles btnSearch.Click
        MenuOnSearch()
    End Sub

    Private Sub btnClear_Click(sender As System.Object, e As System.EventArgs) Handles btnClear.Click
        MenuOnClear()
    End Sub

    Private Sub txtSearch_Click(sender As Object, e As System.EventArgs) Handles txtSearch.Click
        ' Clicking removes the placeholder text only when it is still the box's exact content.
        If txtSearch.Text = sInitialSearchText Then
            txtSearch.Text = ""
        End If
    End Sub

#End Region

#Region "Variables DataSet"

    ''' <summary>
    ''' Filters rows with a DataTable expression such as "[parent]=5". Only rows whose Type equals
    ''' uttMenu recurse, with their own Id as the next parent. An empty selection ends that branch.
    ''' </summary>
    Private Sub BuildTagList(ByVal oTreeNodeCollection As TreeNodeCollection, ByVal nParent As Integer)

        Dim sSELECT = "[parent]=" & nParent
        Dim drs() As DataRow = dsUHMITags.Tables("Variables").Select(sSELECT)

        If drs.Length = 0 Then Exit Sub

        For Each dr As DataRow In drs

            Dim oNode As New TreeNode
            oNode.Text = ADOSupport.GetCleanValue(dr("Name"))
            ' The node's Tag keeps the row's Type, and later code compares it with
            ' VariableType.Tag to tell tags from folders.
            oNode.Tag = dr("Type") '0 = var, 1 = folder
            If oNode.Tag = CInt(Consts.VariableType.Tag) Then
                Dim sDescription As String = ADOSupport.GetCleanValue(dr("Description"))
                If sDescription <> "" Then oNode.Text &= " - " & sDescription
            End If

            oTreeNodeCollection.Add(oNode)

            If dr("Type") = CInt(VariableUHMITagTypesEnum.uttMenu) Then
                BuildTagList(oNode.Nodes, CInt(dr("Id")))
            End If

        Next

    End Sub

    Private Sub GetVariablesDataSet()

        ' Fills the "Variables" table that BuildTagList selects from, so it must run before the
        ' tree is built.
        oSqlDataAdapter.Fill(dsUHMITags, "Variables")

    End Sub

#End Region

#Region "Drag and Drop tree node"

    Private Sub TagList_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseDown
        ' Make sure the mouse is over an item when mouse is clicked.  If not, dont start the drag operation
        tvUHMITags.SelectedNode = tvUHMITags.GetNodeAt(e.X, e.Y)

        ' Only leaf nodes can be dragged, so folders and blank space never start a drag.
        If tvUHMITags.SelectedNode Is Nothing Then Exit Sub
        If tvUHMITags.SelectedNode.Nodes.Count <> 0 Then Exit Sub

        ' Setup event args for the DragDrop operation
        oItemToDrag = tvUHMITags.SelectedNode

        ' When the mouse is clicked record it's location and start the drag even if still left clicked
        ' and the mouse has moved outside the drag region. The drag region allows for the mouse to wiggle
        ' a little before a drag occurs.  These if statements check for that.
        Dim dragSize As Size = SystemInformation.DragSize
        ' A rectangle is drawn around the current mouse point.
        dragBoxFromMouseDown = New Rectangle(New Point(CInt(e.X - (dragSize.Width / 2)), CInt(e.Y - (dragSize.Height / 2))), dragSize)

    End Sub

    ' Reset the drag rectangle when the mouse button is raised.
    Private Sub TagList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseUp

        ' Clearing the box means a later move without a fresh press cannot start a drag.
        dragBoxFromMouseDown = Rectangle.Empty

    End Sub

    ' Start drag of mouse moves while left button down
    Private Sub TagList_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvUHMITags.MouseMove
        ' If left mouse button is down then begin the Drag Drop,
        ' otherwise just return
        If (e.Button And Windows.Forms.MouseButtons.Left) <> Windows.Forms.MouseButtons.Left Then Exit Sub

        ' A drag starts only while the left button is down and the pointer has left the box. And
        ' evaluates both sides.
        If dragBoxFromMouseDown <> Rectangle.Empty _
            And Not dragBoxFromMouseDown.Contains(e.X,
                e.Y) Then
            ' Calculate Drag point
            screenOffset = SystemInformation.WorkingArea.Location

            'determine the item to drag
            If oItemToDrag Is Nothing Then Exit Sub

            ' The TreeNode itself is passed as the drag data, and only a copy is offered;
            ' DoDragDrop returns after the drop finishes.
            tvUHMITags.DoDragDrop(oItemToDrag, DragDropEffects.Copy)

        End If

    End Sub

#End Region

End Class
