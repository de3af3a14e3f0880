Public Class ServerInfo
    ''' <summary>
    ''' Holds the single "ServerInfo" table that LoadData builds and binds through oBindingSource to
    ''' the grid. ListChanged checks HasChanges on it, and RowValidated and UserDeletedRow call
    ''' AcceptChanges on it, so edits never stay pending past row validation or deletion.
    ''' </summary>
    Dim dsServerInfo As New DataSet
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub RefreshList()
    End Sub

    Private Sub SetupListView()
    End Sub

    Private Sub ServerInfo_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
    End Sub

    ''' <summary>
    ''' Fills a new grid row before the user edits it. The value 2 matches the Id of the "Prophecy"
    ''' row in the combo lookup table built in SetupGrid, so a new row starts with Prophecy selected
    ''' and Enabled ticked.
    ''' </summary>
    Private Sub oDataGridView_DefaultValuesNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles oDataGridView.DefaultValuesNeeded
        'Demo Type=1, Prophecy=2, SIGMA=3
        e.Row.Cells("ServerType").Value = 2
        e.Row.Cells("Enabled").Value = True
    End Sub

    ''' <summary>
    ''' Builds every grid column by hand. Turning off AutoGenerateColumns keeps the bound table from
    ''' adding its own duplicate columns. Each DataPropertyName must match a column name created in
    ''' LoadData, and the column Name values "ServerType" and "Enabled" are the keys
    ''' DefaultValuesNeeded uses to look up cells.
    ''' </summary>
    Private Sub SetupGrid()
        Dim oDGVTBC As DataGridViewTextBoxColumn
        Dim oDGVRTBC As DataGridViewTextBoxColumn
        Dim oDGVRCBC As DataGridViewCheckBoxColumn
        Dim oDGVCBC As DataGridViewComboBoxColumn

        oDataGridView.AutoGenerateColumns = False

        oDGVTBC = New DataGridViewTextBoxColumn
        oDGVTBC.ReadOnly = False
        oDGVTBC.Visible = True
        oDGVTBC.Name = "Name"
        oDGVTBC.HeaderText = "Name"
        oDGVTBC.DataPropertyName = "Name"
        oDataGridView.Columns.Add(oDGVTBC)

        oDGVTBC = New DataGridViewTextBoxColumn
        oDGVTBC.ReadOnly = False
        oDGVTBC.Visible = True
        oDGVTBC.Name = "IPAddress"
        oDGVTBC.HeaderText = "IP Address"
        oDGVTBC.DataPropertyName = "IPAddress"
        oDataGridView.Columns.Add(oDGVTBC)

        'Define the column that will comboBox column
        Dim dsServerTypes As New DataSet
        ' This lookup table lives only in this method and feeds the combo column. ValueMember "Id"
        ' is the value stored in the ServerType field, while DisplayMember "Name" is what the user
        ' sees, so picking "SIGMA" stores 3.
        Dim oDataTable1 As DataTable = New DataTable("ServerType")
        oDataTable1.Columns.Add("Name", GetType(System.String))
        oDataTable1.Columns.Add("Id", GetType(System.Int32))
        dsServerTypes.Tables.Add(oDataTable1)

        Dim oRow As DataRow = dsServerTypes.Tables("ServerType").NewRow()
        oRow.Item("Name") = "Demo"
        oRow.Item("Id") = 1
        dsServerTypes.Tables("ServerType").Rows.Add(oRow)

        oRow = dsServerTypes.Tables("ServerType").NewRow()
        oRow.Item("Name") = "Prophecy"
        oRow.Item("Id") = 2
        dsServerTypes.Tables("ServerType").Rows.Add(oRow)

        oRow = dsServerTypes.Tables("ServerType").NewRow()
        oRow.Item("Name") = "SIGMA"
        oRow.Item("Id") = 3
        dsServerTypes.Tables("ServerType").Rows.Add(oRow)

        ' Bound to the Int32 ServerType column, so the stored value must be one of the Ids 1 to 3
        ' for a name to show.
        oDGVCBC = New DataGridViewComboBoxColumn
        oDGVCBC.SortMode = DataGridViewColumnSortMode.Automatic
        oDGVCBC.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        oDGVCBC.DataSource = dsServerTypes.Tables("ServerType")
        oDGVCBC.DisplayMember = "Name"
        oDGVCBC.ValueMember = "Id"
        oDGVCBC.Name = "ServerType"
        oDGVCBC.HeaderText = "Server Type"
        oDGVCBC.DataPropertyName = "ServerType"
        oDataGridView.Columns.Add(oDGVCBC)

        'New implementation
        oDGVRCBC = New DataGridViewCheckBoxColumn
        oDGVRCBC.SortMode = DataGridViewColumnSortMode.Automatic
        oDGVRCBC.FalseValue = 0
        oDGVRCBC.TrueValue = 1
        oDGVRCBC.IndeterminateValue = DBNull.Value
        oDGVRCBC.HeaderText = "Enabled"
        oDGVRCBC.Name = "Enabled"
        oDGVRCBC.DataPropertyName = "Enabled"
        oDataGridView.Columns.Add(oDGVRCBC)

        oDGVRCBC = New DataGridViewCheckBoxColumn
        oDGVRCBC.SortMode = DataGridViewColumnSortMode.Automatic
        oDGVRCBC.FalseValue = 0
        oDGVRCBC.TrueValue = 1
        oDGVRCBC.IndeterminateValue = DBNull.Value
        oDGVRCBC.HeaderText = "User Default"
        oDGVRCBC.Name = "User Default"
        oDGVRCBC.DataPropertyName = "UserDefault"
        oDataGridView.Columns.Add(oDGVRCBC)

        oDGVRCBC = New DataGridViewCheckBoxColumn
        oDGVRCBC.SortMode = DataGridViewColumnSortMode.Automatic
        oDGVRCBC.FalseValue = 0
        oDGVRCBC.TrueValue = 1
        oDGVRCBC.IndeterminateValue = DBNull.Value
        oDGVRCBC.HeaderText = "System Default"
        oDGVRCBC.Name = "SystemDefault"
        oDGVRCBC.DataPropertyName = "SystemDefault"
        oDataGridView.Columns.Add(oDGVRCBC)


        ' Keeps each row's OriginalName in the bound data without showing it or letting the user
        ' edit it.
        oDGVRTBC = New DataGridViewTextBoxColumn
        oDGVRTBC.ReadOnly = True
        oDGVRTBC.Visible = False
        oDGVRTBC.Name = "OriginalName"
        oDGVRTBC.HeaderText = "Original Name"
        oDGVRTBC.DataPropertyName = "OriginalName"
        oDataGridView.Columns.Add(oDGVRTBC)

        'New implementation
        oDGVRTBC = New DataGridViewTextBoxColumn
        ' Port and State are shown but read-only, so only code that writes the bound table can
        ' change them.
        oDGVRTBC.ReadOnly = True
        oDGVRTBC.Visible = True
        oDGVRTBC.Name = "Port"
        oDGVRTBC.HeaderText = "Port"
        oDGVRTBC.DataPropertyName = "Port"
        oDataGridView.Columns.Add(oDGVRTBC)

        oDGVRTBC = New DataGridViewTextBoxColumn
        oDGVRTBC.ReadOnly = True
        oDGVRTBC.Visible = True
        oDGVRTBC.Name = "State"
        oDGVRTBC.HeaderText = "State"
        oDGVRTBC.DataPropertyName = "State"
        oDataGridView.Columns.Add(oDGVRTBC)

        'New implementation
        Dim oDGVBC As DataGridViewButtonColumn

        ' The button column has no DataPropertyName and is not bound. UseColumnTextForButtonValue
        ' makes every row show the same "..." caption.
        oDGVBC = New DataGridViewButtonColumn
        oDGVBC.Name = "MessageInfo"
        oDGVBC.HeaderText = "Message Info"
        oDGVBC.UseColumnTextForButtonValue = True
        oDGVBC.Text = "..."
        oDataGridView.Columns.Add(oDGVBC)
    End Sub

    ''' <summary>
    ''' Creates the table schema only and adds no rows. Columns given no DataType default to String,
    ''' which covers Name, IPAddress, OriginalName, Port and State. Adding a second table named
    ''' "ServerInfo" to the same DataSet throws, so this runs once per form.
    ''' </summary>
    Private Sub LoadData()
        Dim dtServerInfo As DataTable
        Dim dcCurCol As DataColumn

        dtServerInfo = New DataTable("ServerInfo")

        dcCurCol = New DataColumn("Name")
        dtServerInfo.Columns.Add(dcCurCol)
        dcCurCol = New DataColumn("IPAddress")
        dtServerInfo.Columns.Add(dcCurCol)
        dcCurCol = New DataColumn("ServerType")
        ' Int32 matches the type of the combo lookup's Id column, so the grid can pair stored
        ' values with display names.
        dcCurCol.DataType = Type.GetType("System.Int32")
        dtServerInfo.Columns.Add(dcCurCol)
        dcCurCol = New DataColumn("Enabled")
        dcCurCol.DataType = Type.GetType("System.Boolean")
        dtServerInfo.Columns.Add(dcCurCol)
        dcCurCol = New DataColumn("UserDefault")
        dcCurCol.DataType = Type.GetType("System.Boolean")
        dtServerInfo.Columns.Add(dcCurCol)
        dcCurCol = New DataColumn("SystemDefault")
        dcCurCol.DataType = Type.GetType("System.Boolean")
        dtServerInfo.Columns.Add(dcCurCol)
        'End New implementation
        dcCurCol = New DataColumn("OriginalName")
        dtServerInfo.Columns.Add(dcCurCol)

        'New implementation
        dcCurCol = New DataColumn("Port")
        dtServerInfo.Columns.Add(dcCurCol)

        dcCurCol = New DataColumn("State")
        dtServerInfo.Columns.Add(dcCurCol)
        'End New implementation

        'Populate the DataSet
        dsServerInfo.Tables.Add(dtServerInfo)

        'Set the binding source
        oBindingSource.DataSource = dsServerInfo
        ' DataMember selects the table inside the DataSet. The grid therefore binds to the
        ' ServerInfo rows through oBindingSource, and ListChanged fires for every change made to
        ' those rows.
        oBindingSource.DataMember = "ServerInfo"

        'Set the datasource for the datagridview
        oDataGridView.DataSource = oBindingSource
    End Sub

    ''' <summary>
    ''' The grid columns are set up before LoadData assigns the DataSource, so the hand-built
    ''' columns already exist when binding happens. DoEvents first processes any pending window
    ''' messages.
    ''' </summary>
    Private Sub ServerInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Application.DoEvents()
        'Set up the screen controls
        SetupGrid()

        'Load the data
        LoadData()

        'Set up the screen controls
        SetupListView()

        'Populate the screen fields
        RefreshList()
    End Sub

    ''' <summary>
    ''' Set when a list change leaves uncommitted edits in the DataSet, and cleared once those edits
    ''' are accepted.
    ''' </summary>
    Dim bUpdatePending As Boolean = False
    ''' <summary>
    ''' HasChanges is true while any row is Added, Modified or Deleted since the last AcceptChanges.
    ''' Only that case raises the pending flag.
    ''' </summary>
    Private Sub oBS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles oBindingSource.ListChanged
        If dsServerInfo.HasChanges Then
            Console.WriteLine("oBS_ListChanged with changes")
            bUpdatePending = True
        Else
            Console.WriteLine("oBS_ListChanged WITHOUTchanges")
        End If
    End Sub

    ''' <summary>
    ''' Runs after the user leaves a row. If edits are pending, AcceptChanges marks every row
    ''' Unchanged and makes the current values the new baseline. This commit happens only in memory,
    ''' inside the DataSet.
    ''' </summary>
    Private Sub oDataGridView_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles oDataGridView.RowValidated
        Console.WriteLine("oDataGridView_RowValidated")
        If bUpdatePending Then
            dsServerInfo.AcceptChanges()
            bUpdatePending = False
        End If
    End Sub

    ''' <summary>
    ''' A user deletion is accepted at once, which removes the Deleted row from the table. Clearing
    ''' the flag stops a later RowValidated from accepting the changes a second time.
    ''' </summary>
    Private Sub oDataGridView_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles oDataGridView.UserDeletedRow
        dsServerInfo.AcceptChanges()
        bUpdatePending = False
    End Sub

    ''' <summary>
    ''' Each list is centred by using its left offset as the right margin too. For example, a form
    ''' 800 wide with Left 12 gives a width of 776.
    ''' </summary>
    Private Sub ServerInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'Resize the listview
        lvServerInfo.Width = Me.Width - (lvServerInfo.Left * 2)
        lvMessages.Width = Me.Width - (lvMessages.Left * 2)

        'To simplify resizing, we'll make all the lists half the size of the screen
        lvServerInfo.Height = CInt((Me.Height - lvServerInfo.Top) / 2)
        lblMessages.Top = lvServerInfo.Top + lvServerInfo.Height + 20
        lvMessages.Top = lblMessages.Top + lblMessages.Height + 10
        ' The message list takes what is left after the top list, a 20 gap, the label, a 10 gap
        ' and a 20 bottom margin. Continuing the example with a label 15 high gives
        ' 600-40-280-20-15-10-20 = 215.
        lvMessages.Height = Me.Height - lvServerInfo.Top - lvServerInfo.Height - 20 - lblMessages.Height - 10 - 20

        'Reposition the buttons
        btnPing.Left = Me.Width - btnPing.Width - 20
        ' The buttons are chained right to left with 20-pixel gaps: Ping, Log, Refresh, Remove,
        ' Add. Each one's position depends on the button placed before it, so these lines must
        ' keep this order.
        btnLog.Left = btnPing.Left - btnLog.Width - 20

        btnRefresh.Left = btnLog.Left - btnRefresh.Width - 20
        btnRemove.Left = btnRefresh.Left - btnRemove.Width - 20
        btnAdd.Left = btnRemove.Left - btnAdd.Width - 20

        btnRefreshMessages.Top = lblMessages.Top
        btnRefreshMessages.Left = Me.Width - btnRefreshMessages.Width - 20

        ' The grid is sized the same way as the top list: centred horizontally and half the height
        ' below its top.
        oDataGridView.Width = Me.Width - 2 * oDataGridView.Left
        oDataGridView.Height = CInt((Me.Height - oDataGridView.Top) / 2)
    End Sub

End Class
