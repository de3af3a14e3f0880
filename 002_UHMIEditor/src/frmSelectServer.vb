' Lets the user browse, edit and pick a server from a Servers table, shown as a tree of groups and
' servers. On load, the row whose Parent is 0 becomes a fixed top node. The other rows are read
' into a DataSet, and BuildServerList attaches each row under the node whose Id equals its Parent.
' Each node carries its own record's fields. A left click first saves the node currently shown
' from the text boxes, then loads the clicked node into them, so edits are written back when the
' user moves on. Right-click commands call the node's own AddGroup, AddServer or Delete, which
' write to the database at once, while OK or a double-click records the chosen server globally,
' stores it in the user registry and invokes the dServerSelect callback.
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Menus
Imports FendaToCommon
Imports System.Data.SqlClient

Public Class frmSelectServer
    ''' <summary>
    ''' Replaced on every tree load; fills dsServers from its own connection.
    ''' </summary>
    Private oSqlDataAdapter As SqlDataAdapter
    ''' <summary>
    ''' Holds every Servers row except the root, in table "Servers"; BuildServerList filters it by
    ''' Parent to find each node's children.
    ''' </summary>
    Private dsServers As DataSet = New DataSet
    ''' <summary>
    ''' Tree node tied to one Servers row: nId is the row's Id and nParent the Id of the parent row.
    ''' Its methods update the database and the tree together. Save reads the form's text boxes
    ''' through the shared oMe, so it depends on a form having been constructed.
    ''' </summary>
    Private Class TreeNodeServer
        Inherits TreeNode
        ''' <summary>
        ''' True only for the node LoadServerTree creates for the root row; that node cannot be
        ''' renamed and its menu has no Delete.
        ''' </summary>
        Public bTopNode As Boolean
        Public nId As Integer
        Public nParent As Integer
        ''' <summary>
        ''' Decides which columns Save writes, which editing controls are shown and which menu
        ''' commands are offered.
        ''' </summary>
        Public eType As ServerRecordType
        Public sShortName As String
        Public sRawTrendDir As String
        Public sRedTrendDir As String
        Public sTrendConfigDir As String
        Public sEventsDir As String
        Public sSnapshotDir As String
        Public nEventCount As Integer
        ''' <summary>
        ''' Inserts a group row under this node, then appends it as a child. The trailing
        ''' SCOPE_IDENTITY select returns the new row's Id, which later Save and Delete calls use to
        ''' target the row. The sender and e arguments are unused; they only let the method serve as
        ''' a menu Click handler.
        ''' </summary>
        Public Sub AddGroup(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim oTreeNodeGroup As TreeNodeServer
            oTreeNodeGroup = New TreeNodeServer
            oTreeNodeGroup.Text = "New Group ..."
            oTreeNodeGroup.nParent = nId
            oTreeNodeGroup.eType = ServerRecordType.ServerGroup
            Dim sSql As String
            sSql = "Insert Servers (Type,Parent,LongName) Values ("
            sSql = sSql & CStr(oTreeNodeGroup.eType) & ","
            sSql = sSql & CStr(oTreeNodeGroup.nParent) & ","
            sSql = sSql & "'" & oTreeNodeGroup.Text & "'"
            sSql = sSql & "); Select SCOPE_IDENTITY() As Id;"
            Dim oSqlDataReader As SqlDataReader
            oSqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            If oSqlDataReader.Read Then
                oTreeNodeGroup.nId = oSqlDataReader.Item("Id")
            End If
            oSqlDataReader.Close()
            Nodes.Add(oTreeNodeGroup)
        End Sub
        ''' <summary>
        ''' Creates a server row through spInsertServer with long name, short name, parent Id and
        ''' type. It reads back from the returned row the new Id plus the directory and event-count
        ''' columns and copies them onto the node, so selecting the node shows whatever values the
        ''' procedure stored.
        ''' </summary>
        Public Sub AddServer(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim oTreeNodeServer As TreeNodeServer
            oTreeNodeServer = New TreeNodeServer
            oTreeNodeServer.Text = "New Server ..."
            oTreeNodeServer.sShortName = "NewServer"
            oTreeNodeServer.nParent = nId
            oTreeNodeServer.eType = ServerRecordType.Server
            Dim sSql As String
            sSql = "exec spInsertServer '" & oTreeNodeServer.Text & "','" _
                                           & oTreeNodeServer.sShortName & "', " _
                                           & oTreeNodeServer.nParent & ", " _
                                           & CStr(oTreeNodeServer.eType)
            Dim oSqlDataReader As SqlDataReader
            oSqlDataReader = ADOSupport.ExecuteSQLWithReturn(sSql, gsConnectionString, 30)
            If oSqlDataReader.Read Then
                oTreeNodeServer.nId = oSqlDataReader.Item("Id")
                oTreeNodeServer.sRawTrendDir = ADOSupport.GetCleanValue(oSqlDataReader.Item("RawTrendDirectory"))
                oTreeNodeServer.sRedTrendDir = ADOSupport.GetCleanValue(oSqlDataReader.Item("ReducedTrendDirectory"))
                oTreeNodeServer.sTrendConfigDir = ADOSupport.GetCleanValue(oSqlDataReader.Item("TrendConfigDirectory"))
                oTreeNodeServer.sEventsDir = ADOSupport.GetCleanValue(oSqlDataReader.Item("EventDirectory"))
                oTreeNodeServer.sSnapshotDir = ADOSupport.GetCleanValue(oSqlDataReader.Item("SnapshotDirectory"))
                oTreeNodeServer.nEventCount = ADOSupport.GetCleanIntegerValue(oSqlDataReader.Item("EventHistoryCount"))
            End If
            oSqlDataReader.Close()
            Nodes.Add(oTreeNodeServer)
        End Sub
        ''' <summary>
        ''' Copies the editing panel into this node's row and then onto the node itself, so the tree
        ''' label and later reloads of the panel show the saved values. It must run before the panel
        ''' is filled with another node, which is why NodeMouseClick calls it first. Single quotes
        ''' are doubled for the SQL literal, e.g. Plant 'A' is sent as 'Plant ''A'''.
        ''' </summary>
        Public Sub Save()
            Dim sSql As String
            If eType = ServerRecordType.Server Then
                sSql = "Update Servers Set"
                sSql = sSql & " LongName='" & Replace(oMe.txtServerName.Text, "'", "''") & "'"
                sSql = sSql & ",ShortName='" & Replace(oMe.txtShortName.Text, "'", "''") & "'"
                sSql = sSql & ",RawTrendDirectory='" & Replace(oMe.txtRawTrendDirectory.Text, "'", "''") & "'"
                sSql = sSql & ",ReducedTrendDirectory='" & Replace(oMe.txtReducedTrendDirectory.Text, "'", "''") & "'"
                sSql = sSql & ",TrendConfigDirectory='" & Replace(oMe.txtTrendConfigDirectory.Text, "'", "''") & "'"
                sSql = sSql & ",EventDirectory='" & Replace(oMe.txtEventDirectory.Text, "'", "''") & "'"
                sSql = sSql & ",SnapshotDirectory='" & Replace(oMe.txtSnapshotDirectory.Text, "'", "''") & "'"
                ' Empty or non-numeric text leaves the stored count as it is. CInt rounds half to
                ' even, so "12.5" gives 12.
                If IsNumeric(oMe.txtEventCount.Text) Then sSql = sSql & ",EventHistoryCount=" & CInt(oMe.txtEventCount.Text)
                ' Limits the update to this node's row.
                sSql = sSql & " Where Id=" & nId
                ADOSupport.ExecuteSQL(sSql, gsConnectionString)
                Me.Text = oMe.txtServerName.Text
                Me.sShortName = oMe.txtShortName.Text
                Me.sRawTrendDir = oMe.txtRawTrendDirectory.Text
                Me.sRedTrendDir = oMe.txtReducedTrendDirectory.Text
                Me.sTrendConfigDir = oMe.txtTrendConfigDirectory.Text
                Me.sEventsDir = oMe.txtEventDirectory.Text
                Me.sSnapshotDir = oMe.txtSnapshotDirectory.Text
                If IsNumeric(oMe.txtEventCount.Text) Then Me.nEventCount = CInt(oMe.txtEventCount.Text)
            Else
                ' A group keeps only a long name, so that is the only column written; the
                ' server-only boxes are hidden for groups and may still hold an earlier server's
                ' values, which are ignored here.
                sSql = "Update Servers Set"
                sSql = sSql & " LongName='" & Replace(oMe.txtServerName.Text, "'", "''") & "'"
                sSql = sSql & " Where Id=" & nId
                ADOSupport.ExecuteSQL(sSql, gsConnectionString)
                Me.Text = oMe.txtServerName.Text
            End If
        End Sub
        ''' <summary>
        ''' Asks for confirmation worded by whether the node has direct children
        ''' (GetNodeCount(False) counts only the first level). Any answer but Yes leaves both the
        ''' database and the tree unchanged. On Yes, spDeleteServer runs for this Id and the node is
        ''' removed from the tree together with its subtree.
        ''' </summary>
        Public Sub Delete(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim nResult As MsgBoxResult
            If GetNodeCount(False) > 0 Then
                nResult = MsgBox("This item has children.  Delete this item and all children?", MsgBoxStyle.YesNo)
            Else
                nResult = MsgBox("Delete the item labled '" & Text & "'? Are you sure?", MsgBoxStyle.YesNo)
            End If
            If Not nResult = MsgBoxResult.Yes Then
                Exit Sub
            End If
            Dim sSql As String
            sSql = "exec spDeleteServer " & nId
            ADOSupport.ExecuteSQL(sSql, gsConnectionString)
            Remove()
        End Sub
    End Class
    ''' <summary>
    ''' The numbers 1 and 2 are the values stored in the Type column; BuildServerList converts that
    ''' column straight into this enum.
    ''' </summary>
    Private Enum ServerRecordType
        ServerGroup = 1
        Server
    End Enum
    ''' <summary>
    ''' Node whose fields are in the editing panel; Nothing until the first left click, and saved
    ''' before another node replaces it.
    ''' </summary>
    Private oTreeNodeServerCurrent As TreeNodeServer
    ''' <summary>
    ''' Set in the constructor so the nested node class can reach this form's text boxes; if several
    ''' forms are built, it refers to the last one.
    ''' </summary>
    Private Shared oMe As frmSelectServer
    ''' <summary>
    ''' Created on the first right-click on a node and then reused, with its commands rebuilt for
    ''' each clicked node.
    ''' </summary>
    Private m_oPopupMenu As PopupMenu
    ''' <summary>
    ''' Depth-first build: each row whose Parent equals nParent becomes a node, and the method then
    ''' recurses with that row's Id, so the children of a row are added beneath it before its next
    ''' sibling. Recursion stops once the filter matches no rows.
    ''' </summary>
    Private Sub BuildServerList(ByVal oTreeNodeCollection As System.Windows.Forms.TreeNodeCollection, ByVal nParent As Integer)
        'Check if there are servers of this parent.
        Dim sFilter As String
        ' For nParent 5 the filter is "[parent]=5".
        sFilter = "[parent]=" & nParent
        Dim oDataRows As DataRow()
        oDataRows = dsServers.Tables("Servers").Select(sFilter)
        If oDataRows.Length = 0 Then
            Exit Sub
        End If
        For Each oDataRow As DataRow In oDataRows
            Dim oTreeNodeServer As TreeNodeServer
            oTreeNodeServer = New TreeNodeServer
            oTreeNodeServer.Text = oDataRow.Item("LongName")
            oTreeNodeServer.sShortName = oDataRow.Item("ShortName")
            oTreeNodeServer.nId = oDataRow.Item("Id")
            oTreeNodeServer.nParent = oDataRow.Item("Parent")
            ' The Type column is converted straight to the enum, so a stored value other than 1 or
            ' 2 gives a node that matches neither case elsewhere.
            oTreeNodeServer.eType = oDataRow.Item("Type")
            oTreeNodeServer.sRawTrendDir = ADOSupport.GetCleanValue(oDataRow.Item("RawTrendDirectory"))
            oTreeNodeServer.sRedTrendDir = ADOSupport.GetCleanValue(oDataRow.Item("ReducedTrendDirectory"))
            oTreeNodeServer.sTrendConfigDir = ADOSupport.GetCleanValue(oDataRow.Item("TrendConfigDirectory"))
            oTreeNodeServer.sEventsDir = ADOSupport.GetCleanValue(oDataRow.Item("EventDirectory"))
            oTreeNodeServer.sSnapshotDir = ADOSupport.GetCleanValue(oDataRow.Item("SnapshotDirectory"))
            oTreeNodeServer.nEventCount = ADOSupport.GetCleanIntegerValue(oDataRow.Item("EventHistoryCount"))
            oTreeNodeCollection.Add(oTreeNodeServer)
            ' Preselects the node named like the last-chosen server, or the only row when the
            ' table holds one. The simulated left click loads the node into the panel. With a
            ' single row, OK is also pressed; that accepts the row only when it is a server,
            ' otherwise the group message appears. If several names match, each is clicked in turn
            ' and the last one stays selected.
            If oTreeNodeServer.Text = gsServerName Or dsServers.Tables("Servers").Rows.Count = 1 Then
                Me.tvServers.SelectedNode = oTreeNodeServer
                oTreeView_NodeMouseClick(oTreeNodeServer, New TreeNodeMouseClickEventArgs(oTreeNodeServer, MouseButtons.Left, 1, 0, 0))
                If dsServers.Tables("Servers").Rows.Count = 1 Then
                    btnOk.PerformClick()
                End If
            End If
            BuildServerList(oTreeNodeServer.Nodes, oDataRow.Item("Id"))
        Next
    End Sub
    ''' <summary>
    ''' Runs on a right-button NodeMouseClick, before MouseUp shows the menu. Groups get Add Server,
    ''' Add Group and Delete, the top node drops Delete, and servers get Delete only. Each command
    ''' is bound to the clicked node's own method, so it acts on that node.
    ''' </summary>
    Private Sub BuildRightClickMenu(ByVal oTreeNodeServer As TreeNodeServer)
        If m_oPopupMenu Is Nothing Then
            m_oPopupMenu = New PopupMenu()
            m_oPopupMenu.Style = VisualStyle.IDE
        End If

        ' Remove previous contents
        m_oPopupMenu.MenuCommands.Clear()

        Dim oMenuCommand As MenuCommand
        Dim oMenuCommandAddServer As MenuCommand
        Dim oMenuCommandAddGroup As MenuCommand
        oMenuCommandAddServer = Nothing
        oMenuCommandAddGroup = Nothing
        oMenuCommand = New MenuCommand("Delete")
        AddHandler oMenuCommand.Click, AddressOf oTreeNodeServer.Delete
        If oTreeNodeServer.eType = ServerRecordType.ServerGroup Then
            oMenuCommandAddServer = New MenuCommand("Add Server")
            AddHandler oMenuCommandAddServer.Click, AddressOf oTreeNodeServer.AddServer
            oMenuCommandAddGroup = New MenuCommand("Add Group")
            AddHandler oMenuCommandAddGroup.Click, AddressOf oTreeNodeServer.AddGroup
            If Not oTreeNodeServer.bTopNode Then
                m_oPopupMenu.MenuCommands.AddRange(New MenuCommand() {oMenuCommandAddServer, oMenuCommandAddGroup, oMenuCommand})
            Else
                m_oPopupMenu.MenuCommands.AddRange(New MenuCommand() {oMenuCommandAddServer, oMenuCommandAddGroup})
            End If
        Else
            m_oPopupMenu.MenuCommands.AddRange(New MenuCommand() {oMenuCommand})
        End If
    End Sub
    ''' <summary>
    ''' e.Label is Nothing when the text was left unchanged, and in VB Nothing = "" is True, so both
    ''' an unchanged and an emptied label are cancelled with no database write. Otherwise the new
    ''' name goes into the name box and is written to the row.
    ''' </summary>
    Private Sub oTreeView_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvServers.AfterLabelEdit
        If e.Label = "" Then
            e.CancelEdit = True
            Exit Sub
        End If
        txtServerName.Text = e.Label
        Dim oTreeNodeServer As TreeNodeServer
        Dim sSql As String
        oTreeNodeServer = e.Node
        sSql = "Update Servers Set LongName ='" & Replace(e.Label, "'", "''") & "'"
        sSql = sSql & " Where Id=" & oTreeNodeServer.nId
        ADOSupport.ExecuteSQL(sSql, gsConnectionString)
    End Sub
    ''' <summary>
    ''' Only the top node is protected from renaming.
    ''' </summary>
    Private Sub tvServers_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvServers.BeforeLabelEdit
        Dim oTreeNodeServer As TreeNodeServer
        oTreeNodeServer = e.Node
        If oTreeNodeServer.bTopNode Then
            e.CancelEdit = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Shows the menu at the cursor, converting the tree's client point to screen coordinates. The
    ''' menu holds whatever BuildRightClickMenu last built, since the node click arrives before the
    ''' button is released.
    ''' </summary>
    Private Sub tvServers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvServers.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim oControl As Control = CType(sender, Control)
            ' Nothing is shown off a node, or until some node has been right-clicked, because the
            ' menu is only created then.
            If Not m_oPopupMenu Is Nothing AndAlso tvServers.GetNodeAt(e.X, e.Y) IsNot Nothing Then
                m_oPopupMenu.TrackPopup(oControl.PointToScreen(New Point(e.X, e.Y)))
            End If
        End If
    End Sub
    Private bDirty As Boolean = False
    ''' <summary>
    ''' A right click only rebuilds the context menu. A left click saves the previous node, even
    ''' when it is the node clicked again, then fills the panel from the clicked node and shows or
    ''' hides the server-only fields according to its type.
    ''' </summary>
    Private Sub oTreeView_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvServers.NodeMouseClick
        Dim oTreeNodeServer As TreeNodeServer
        oTreeNodeServer = e.Node
        If e.Button = Windows.Forms.MouseButtons.Right Then
            BuildRightClickMenu(oTreeNodeServer)
            Exit Sub
        End If
        If Not e.Button = Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If
        If Not oTreeNodeServerCurrent Is Nothing Then
            oTreeNodeServerCurrent.Save()
        End If
        oTreeNodeServerCurrent = oTreeNodeServer
        txtServerName.Text = oTreeNodeServerCurrent.Text
        Select Case oTreeNodeServerCurrent.eType
            Case ServerRecordType.Server
                txtShortName.Text = oTreeNodeServerCurrent.sShortName
                txtRawTrendDirectory.Text = oTreeNodeServerCurrent.sRawTrendDir
                txtReducedTrendDirectory.Text = oTreeNodeServerCurrent.sRedTrendDir
                txtTrendConfigDirectory.Text = oTreeNodeServerCurrent.sTrendConfigDir
                txtEventDirectory.Text = oTreeNodeServerCurrent.sEventsDir
                txtSnapshotDirectory.Text = oTreeNodeServerCurrent.sSnapshotDir
                txtEventCount.Text = oTreeNodeServerCurrent.nEventCount
                txtShortName.Visible = True
                txtRawTrendDirectory.Visible = True
                txtReducedTrendDirectory.Visible = True
                txtTrendConfigDirectory.Visible = True
                txtEventDirectory.Visible = True
                txtSnapshotDirectory.Visible = True
                txtEventCount.Visible = True
                lblShortName.Visible = True
                lblDataDirectories.Visible = True
                lblRawTrend.Visible = True
                lblReducedTrend.Visible = True
                lblTrendConfig.Visible = True
                lblEvent.Visible = True
                lblSnapshot.Visible = True
                lblEventCount.Visible = True
            Case ServerRecordType.ServerGroup
                txtShortName.Visible = False
                txtRawTrendDirectory.Visible = False
                txtReducedTrendDirectory.Visible = False
                txtTrendConfigDirectory.Visible = False
                txtEventDirectory.Visible = False
                txtSnapshotDirectory.Visible = False
                txtEventCount.Visible = False
                lblShortName.Visible = False
                lblDataDirectories.Visible = False
                lblRawTrend.Visible = False
                lblReducedTrend.Visible = False
                lblTrendConfig.Visible = False
                lblEvent.Visible = False
                lblSnapshot.Visible = False
                lblEventCount.Visible = False
        End Select
        ' Cleared last because filling the boxes above fires the TextChanged handlers, which set
        ' it.
        bDirty = False
    End Sub
    ''' <summary>
    ''' The row with Parent 0 is the root; its Id becomes both the top node's Id and the starting
    ''' parent. If no such row exists, nParent stays 0, the filter finds no children and only the
    ''' top node appears. Any exception is shown in a message box and leaves the tree as far as it
    ''' got.
    ''' </summary>
    Private Sub LoadServerTree(ByVal oTreeNodeCollection As System.Windows.Forms.TreeNodeCollection)
        Dim oReader As SqlDataReader
        Dim nParent As Integer
        Try
            oReader = ADOSupport.ExecuteSQLWithReturn("Select Id From Servers Where Parent = 0", gsConnectionString, 30)
            'Begin with the root.
            If oReader.Read Then
                nParent = oReader.Item("Id")
            End If
            oReader.Close()
            Dim oTreeNodeServer As TreeNodeServer
            oTreeNodeServer = New TreeNodeServer
            oTreeNodeServer.bTopNode = True
            oTreeNodeServer.eType = ServerRecordType.ServerGroup
            oTreeNodeServer.nId = nParent
            oTreeNodeServer.Text = "UHMI/Prophecy Servers"
            tvServers.Nodes.Add(oTreeNodeServer)
            ' Emptied first so repeated loads do not add the same rows twice.
            dsServers.Clear()
            ' The root row is left out because the synthesized top node already stands for it.
            oSqlDataAdapter = New SqlDataAdapter("Select * From Servers Where Id <>" & nParent, New SqlConnection(gsConnectionString))
            oSqlDataAdapter.Fill(dsServers, "Servers")
            BuildServerList(oTreeNodeServer.Nodes, nParent)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the tree first so a reload replaces the existing nodes rather than adding a second
    ''' top node.
    ''' </summary>
    Private Sub PopulateServers()
        tvServers.Nodes.Clear()
        LoadServerTree(tvServers.Nodes)
    End Sub
    ''' <summary>
    ''' The label reads server\database from the connection string, e.g. Data Source=SQL01;Initial
    ''' Catalog=Plant gives "SQL01\Plant".
    ''' </summary>
    Private Sub frmSelectServer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblDatabase.Text = ExtractFromConnectionString(gsConnectionString, _
                                                       "Data Source") & "\" _
                                                   & ExtractFromConnectionString(gsConnectionString, _
                                                                                 "Initial Catalog")
        PopulateServers()
    End Sub

    ''' <summary>
    ''' Accepts only a selected node of type Server. It publishes the Id and name through the
    ''' globals, refreshes the status bar, stores the connection string and server Id under the
    ''' user's registry key and then calls the dServerSelect delegate when one is set.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim oTreeNodeServer As TreeNodeServer
        If tvServers.SelectedNode IsNot Nothing Then
            oTreeNodeServer = tvServers.SelectedNode
            If oTreeNodeServer.eType = ServerRecordType.Server Then
                gnServerId = oTreeNodeServer.nId
                gsServerName = oTreeNodeServer.Text
                UpdateStatusBar()
                RegistryFunctions.SetUserRegistryValue("UHMI\Editor", "LastConnectionString", gsConnectionString)
                RegistryFunctions.SetUserRegistryValue("UHMI\Editor", "LastServerId", gnServerId)
                If Not dServerSelect Is Nothing Then
                    dServerSelect.Invoke()
                End If
            Else
                MsgBox("You must select a server not a server group.")
            End If
        Else
            MsgBox("You must select a server.")
        End If
    End Sub

    ''' <summary>
    ''' Arguments are passed as Nothing because btnOk_Click ignores them.
    ''' </summary>
    Private Sub tvServers_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvServers.NodeMouseDoubleClick
        btnOk_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Each TextChanged handler in this form only marks the panel as edited.
    ''' </summary>
    Private Sub txtEventCount_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEventCount.TextChanged
        bDirty = True
    End Sub
    Private Sub txtEventDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEventDirectory.TextChanged
        bDirty = True
    End Sub
    Private Sub txtTrendConfigDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTrendConfigDirectory.TextChanged
        bDirty = True
    End Sub
    Private Sub txtReducedTrendDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReducedTrendDirectory.TextChanged
        bDirty = True
    End Sub
    Private Sub txtRawTrendDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRawTrendDirectory.TextChanged
        bDirty = True
    End Sub
    Private Sub txtServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServerName.TextChanged
        bDirty = True
    End Sub
    ''' <summary>
    ''' oMe is assigned after InitializeComponent, so the text boxes that Save reads already exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        oMe = Me

    End Sub
    ''' <summary>
    ''' Keeps OK 10 pixels above the form's bottom edge and the split container filling the width,
    ''' with a 10-pixel gap above OK and another below it. E.g. Height 500 and an OK height of 23
    ''' put OK's Top at 467.
    ''' </summary>
    Private Sub frmSelectServer_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        btnOk.Top = Me.Height - btnOk.Height - 10
        SplitContainer1.Width = Me.Width - 2 * SplitContainer1.Left
        SplitContainer1.Height = Me.Height - SplitContainer1.Top - btnOk.Height - 10 - 10
    End Sub
    ''' <summary>
    ''' Every path box, plus the name boxes, gets the width of the raw-trend box, leaving 10 pixels
    ''' on each side of the browse buttons. E.g. panel 400, box Left 100 and button width 30 give
    ''' 400-100-10-30-10 = 260, and the buttons move to 370.
    ''' </summary>
    Private Sub pnlInfo_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlInfo.Resize
        txtRawTrendDirectory.Width = pnlInfo.Width - txtRawTrendDirectory.Left - 10 - btnRawTrend.Width - 10
        txtReducedTrendDirectory.Width = txtRawTrendDirectory.Width
        txtTrendConfigDirectory.Width = txtRawTrendDirectory.Width
        txtEventDirectory.Width = txtRawTrendDirectory.Width
        txtSnapshotDirectory.Width = txtRawTrendDirectory.Width
        txtServerName.Width = txtRawTrendDirectory.Width
        txtShortName.Width = txtRawTrendDirectory.Width
        btnRawTrend.Left = txtRawTrendDirectory.Right + 10
        btnReducedTrend.Left = txtRawTrendDirectory.Right + 10
        btnTrendConfig.Left = txtRawTrendDirectory.Right + 10
        btnEvents.Left = txtRawTrendDirectory.Right + 10
        btnSnapshot.Left = txtRawTrendDirectory.Right + 10
    End Sub
    Private Sub btnSnapshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSnapshot.Click

    End Sub
    Private Sub btnEvents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvents.Click

    End Sub
    Private Sub btnTrendConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTrendConfig.Click

    End Sub
    Private Sub btnReducedTrend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReducedTrend.Click

    End Sub
    Private Sub btnRawTrend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRawTrend.Click

    End Sub

    Private Sub txtSnapshotDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSnapshotDirectory.TextChanged
        bDirty = True
    End Sub

    Private Sub txtShortName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShortName.TextChanged
        bDirty = True
    End Sub
End Class
