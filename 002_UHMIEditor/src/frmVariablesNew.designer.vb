Partial Class frmVariablesNew
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.tvUHMITags = New System.Windows.Forms.TreeView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.btnSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlMoveTagsGroups = New System.Windows.Forms.Panel()
        Me.tvGroups = New System.Windows.Forms.TreeView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnMove = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.chkEventClass = New System.Windows.Forms.CheckedListBox()
        Me.lblEventClass = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.chkSwapLongWords = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.chkSwapWords = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.chkSwapBytes = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.chkSQLEvent = New System.Windows.Forms.CheckBox()
        Me.chkDisplay = New System.Windows.Forms.CheckBox()
        Me.cboInputOutput = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cboMessage = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtBitOffset = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtByteOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAlias = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtEventText = New System.Windows.Forms.TextBox()
        Me.cboDataType = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtUserItem2 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtUserItem1 = New System.Windows.Forms.TextBox()
        Me.cboTrend = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cboEventCategory = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtScaleOffset = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtScaleFactor = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtVariableName = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.dgvUHMITags = New System.Windows.Forms.DataGridView()
        Me.pnlUHMITagsControl = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnTags = New System.Windows.Forms.Button()
        Me.btnMoveTagsGroups = New System.Windows.Forms.Button()
        Me.lblReadOnly = New System.Windows.Forms.Label()
        Me.lblUHMITags = New System.Windows.Forms.Label()
        Me.oBSUHMITags = New System.Windows.Forms.BindingSource(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.pnlMoveTagsGroups.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        CType(Me.dgvUHMITags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlUHMITagsControl.SuspendLayout()
        CType(Me.oBSUHMITags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 42)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tvUHMITags)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.AutoScroll = True
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlMoveTagsGroups)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlInfo)
        Me.SplitContainer1.Panel2.Controls.Add(Me.dgvUHMITags)
        Me.SplitContainer1.Size = New System.Drawing.Size(937, 485)
        Me.SplitContainer1.SplitterDistance = 321
        Me.SplitContainer1.TabIndex = 17
        '
        'tvUHMITags
        '
        Me.tvUHMITags.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvUHMITags.HideSelection = False
        Me.tvUHMITags.LabelEdit = True
        Me.tvUHMITags.Location = New System.Drawing.Point(0, 30)
        Me.tvUHMITags.Name = "tvUHMITags"
        Me.tvUHMITags.Size = New System.Drawing.Size(321, 455)
        Me.tvUHMITags.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.MenuStrip1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(321, 30)
        Me.Panel1.TabIndex = 9
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.txtSearch)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.Panel4.Size = New System.Drawing.Size(229, 30)
        Me.Panel4.TabIndex = 2
        '
        'txtSearch
        '
        Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(2, 2)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(227, 22)
        Me.txtSearch.TabIndex = 1
        Me.txtSearch.Text = "Search Tag List ..."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Right
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSearch, Me.btnClear})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(229, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(92, 30)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'btnSearch
        '
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Padding = New System.Windows.Forms.Padding(0)
        Me.btnSearch.Size = New System.Drawing.Size(46, 26)
        Me.btnSearch.Text = "Search"
        '
        'btnClear
        '
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Padding = New System.Windows.Forms.Padding(0)
        Me.btnClear.Size = New System.Drawing.Size(38, 26)
        Me.btnClear.Text = "Clear"
        '
        'pnlMoveTagsGroups
        '
        Me.pnlMoveTagsGroups.Controls.Add(Me.tvGroups)
        Me.pnlMoveTagsGroups.Controls.Add(Me.Panel3)
        Me.pnlMoveTagsGroups.Location = New System.Drawing.Point(54, 217)
        Me.pnlMoveTagsGroups.Name = "pnlMoveTagsGroups"
        Me.pnlMoveTagsGroups.Size = New System.Drawing.Size(506, 198)
        Me.pnlMoveTagsGroups.TabIndex = 7
        '
        'tvGroups
        '
        Me.tvGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvGroups.HideSelection = False
        Me.tvGroups.Location = New System.Drawing.Point(0, 72)
        Me.tvGroups.Name = "tvGroups"
        Me.tvGroups.Size = New System.Drawing.Size(506, 126)
        Me.tvGroups.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnMove)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(506, 72)
        Me.Panel3.TabIndex = 9
        '
        'btnMove
        '
        Me.btnMove.Location = New System.Drawing.Point(286, 39)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Size = New System.Drawing.Size(75, 23)
        Me.btnMove.TabIndex = 0
        Me.btnMove.Text = "Move"
        Me.btnMove.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(414, 53)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "1. Select Tags And/Or Groups from list at Left" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2. Select a Destination Group below" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "3. Click '" &
    "Move' to move Tags/Groups"
        '
        'pnlInfo
        '
        Me.pnlInfo.AutoScroll = True
        Me.pnlInfo.Controls.Add(Me.chkEventClass)
        Me.pnlInfo.Controls.Add(Me.lblEventClass)
        Me.pnlInfo.Controls.Add(Me.Label22)
        Me.pnlInfo.Controls.Add(Me.chkSwapLongWords)
        Me.pnlInfo.Controls.Add(Me.Label21)
        Me.pnlInfo.Controls.Add(Me.chkSwapWords)
        Me.pnlInfo.Controls.Add(Me.Label20)
        Me.pnlInfo.Controls.Add(Me.chkSwapBytes)
        Me.pnlInfo.Controls.Add(Me.Label19)
        Me.pnlInfo.Controls.Add(Me.chkSQLEvent)
        Me.pnlInfo.Controls.Add(Me.chkDisplay)
        Me.pnlInfo.Controls.Add(Me.cboInputOutput)
        Me.pnlInfo.Controls.Add(Me.Label18)
        Me.pnlInfo.Controls.Add(Me.cboMessage)
        Me.pnlInfo.Controls.Add(Me.Label15)
        Me.pnlInfo.Controls.Add(Me.Label7)
        Me.pnlInfo.Controls.Add(Me.txtBitOffset)
        Me.pnlInfo.Controls.Add(Me.Label14)
        Me.pnlInfo.Controls.Add(Me.txtByteOffset)
        Me.pnlInfo.Controls.Add(Me.Label6)
        Me.pnlInfo.Controls.Add(Me.txtAlias)
        Me.pnlInfo.Controls.Add(Me.Label13)
        Me.pnlInfo.Controls.Add(Me.txtEventText)
        Me.pnlInfo.Controls.Add(Me.cboDataType)
        Me.pnlInfo.Controls.Add(Me.Label12)
        Me.pnlInfo.Controls.Add(Me.Label10)
        Me.pnlInfo.Controls.Add(Me.txtUserItem2)
        Me.pnlInfo.Controls.Add(Me.Label11)
        Me.pnlInfo.Controls.Add(Me.txtUserItem1)
        Me.pnlInfo.Controls.Add(Me.cboTrend)
        Me.pnlInfo.Controls.Add(Me.Label9)
        Me.pnlInfo.Controls.Add(Me.cboEventCategory)
        Me.pnlInfo.Controls.Add(Me.Label8)
        Me.pnlInfo.Controls.Add(Me.Label5)
        Me.pnlInfo.Controls.Add(Me.txtUnits)
        Me.pnlInfo.Controls.Add(Me.Label4)
        Me.pnlInfo.Controls.Add(Me.txtScaleOffset)
        Me.pnlInfo.Controls.Add(Me.Label3)
        Me.pnlInfo.Controls.Add(Me.Label16)
        Me.pnlInfo.Controls.Add(Me.txtScaleFactor)
        Me.pnlInfo.Controls.Add(Me.txtDescription)
        Me.pnlInfo.Controls.Add(Me.txtVariableName)
        Me.pnlInfo.Controls.Add(Me.Label17)
        Me.pnlInfo.Location = New System.Drawing.Point(7, 3)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(638, 180)
        Me.pnlInfo.TabIndex = 5
        '
        'chkEventClass
        '
        Me.chkEventClass.Enabled = False
        Me.chkEventClass.Location = New System.Drawing.Point(118, 741)
        Me.chkEventClass.Name = "chkEventClass"
        Me.chkEventClass.Size = New System.Drawing.Size(240, 89)
        Me.chkEventClass.TabIndex = 105
        '
        'lblEventClass
        '
        Me.lblEventClass.AutoSize = True
        Me.lblEventClass.Enabled = False
        Me.lblEventClass.Location = New System.Drawing.Point(5, 741)
        Me.lblEventClass.Name = "lblEventClass"
        Me.lblEventClass.Size = New System.Drawing.Size(77, 16)
        Me.lblEventClass.TabIndex = 104
        Me.lblEventClass.Text = "Event Class"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(7, 389)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(114, 16)
        Me.Label22.TabIndex = 103
        Me.Label22.Text = "Swap Long Words"
        '
        'chkSwapLongWords
        '
        Me.chkSwapLongWords.AutoSize = True
        Me.chkSwapLongWords.Location = New System.Drawing.Point(159, 389)
        Me.chkSwapLongWords.Name = "chkSwapLongWords"
        Me.chkSwapLongWords.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSwapLongWords.Size = New System.Drawing.Size(15, 14)
        Me.chkSwapLongWords.TabIndex = 102
        Me.chkSwapLongWords.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(7, 361)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(82, 16)
        Me.Label21.TabIndex = 101
        Me.Label21.Text = "Swap Words"
        '
        'chkSwapWords
        '
        Me.chkSwapWords.AutoSize = True
        Me.chkSwapWords.Location = New System.Drawing.Point(159, 361)
        Me.chkSwapWords.Name = "chkSwapWords"
        Me.chkSwapWords.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSwapWords.Size = New System.Drawing.Size(15, 14)
        Me.chkSwapWords.TabIndex = 100
        Me.chkSwapWords.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(7, 332)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(78, 16)
        Me.Label20.TabIndex = 99
        Me.Label20.Text = "Swap Bytes"
        '
        'chkSwapBytes
        '
        Me.chkSwapBytes.AutoSize = True
        Me.chkSwapBytes.Location = New System.Drawing.Point(159, 332)
        Me.chkSwapBytes.Name = "chkSwapBytes"
        Me.chkSwapBytes.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSwapBytes.Size = New System.Drawing.Size(15, 14)
        Me.chkSwapBytes.TabIndex = 98
        Me.chkSwapBytes.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(7, 302)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(70, 16)
        Me.Label19.TabIndex = 97
        Me.Label19.Text = "SQL Event"
        '
        'chkSQLEvent
        '
        Me.chkSQLEvent.AutoSize = True
        Me.chkSQLEvent.Location = New System.Drawing.Point(159, 302)
        Me.chkSQLEvent.Name = "chkSQLEvent"
        Me.chkSQLEvent.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSQLEvent.Size = New System.Drawing.Size(15, 14)
        Me.chkSQLEvent.TabIndex = 96
        Me.chkSQLEvent.UseVisualStyleBackColor = True
        '
        'chkDisplay
        '
        Me.chkDisplay.AutoSize = True
        Me.chkDisplay.Location = New System.Drawing.Point(6, 272)
        Me.chkDisplay.Name = "chkDisplay"
        Me.chkDisplay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkDisplay.Size = New System.Drawing.Size(168, 20)
        Me.chkDisplay.TabIndex = 95
        Me.chkDisplay.Text = "Hide on Runtime Screen"
        Me.chkDisplay.UseVisualStyleBackColor = True
        '
        'cboInputOutput
        '
        Me.cboInputOutput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInputOutput.FormattingEnabled = True
        Me.cboInputOutput.Location = New System.Drawing.Point(118, 595)
        Me.cboInputOutput.Name = "cboInputOutput"
        Me.cboInputOutput.Size = New System.Drawing.Size(240, 24)
        Me.cboInputOutput.TabIndex = 93
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(5, 598)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(79, 16)
        Me.Label18.TabIndex = 94
        Me.Label18.Text = "Input/Output"
        '
        'cboMessage
        '
        Me.cboMessage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMessage.FormattingEnabled = True
        Me.cboMessage.Location = New System.Drawing.Point(118, 655)
        Me.cboMessage.Name = "cboMessage"
        Me.cboMessage.Size = New System.Drawing.Size(240, 24)
        Me.cboMessage.TabIndex = 91
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 658)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(61, 16)
        Me.Label15.TabIndex = 92
        Me.Label15.Text = "Message"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(5, 716)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 16)
        Me.Label7.TabIndex = 90
        Me.Label7.Text = "Bit Offset"
        '
        'txtBitOffset
        '
        Me.txtBitOffset.Location = New System.Drawing.Point(118, 713)
        Me.txtBitOffset.Name = "txtBitOffset"
        Me.txtBitOffset.Size = New System.Drawing.Size(100, 22)
        Me.txtBitOffset.TabIndex = 88
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 688)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(73, 16)
        Me.Label14.TabIndex = 89
        Me.Label14.Text = "Byte Offset"
        '
        'txtByteOffset
        '
        Me.txtByteOffset.Location = New System.Drawing.Point(118, 685)
        Me.txtByteOffset.Name = "txtByteOffset"
        Me.txtByteOffset.Size = New System.Drawing.Size(100, 22)
        Me.txtByteOffset.TabIndex = 87
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 16)
        Me.Label6.TabIndex = 86
        Me.Label6.Text = "Alias"
        '
        'txtAlias
        '
        Me.txtAlias.Location = New System.Drawing.Point(119, 39)
        Me.txtAlias.Name = "txtAlias"
        Me.txtAlias.Size = New System.Drawing.Size(375, 22)
        Me.txtAlias.TabIndex = 85
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 421)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(68, 16)
        Me.Label13.TabIndex = 84
        Me.Label13.Text = "Event Text"
        '
        'txtEventText
        '
        Me.txtEventText.Location = New System.Drawing.Point(118, 418)
        Me.txtEventText.Multiline = True
        Me.txtEventText.Name = "txtEventText"
        Me.txtEventText.Size = New System.Drawing.Size(375, 85)
        Me.txtEventText.TabIndex = 83
        '
        'cboDataType
        '
        Me.cboDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataType.FormattingEnabled = True
        Me.cboDataType.Location = New System.Drawing.Point(118, 625)
        Me.cboDataType.Name = "cboDataType"
        Me.cboDataType.Size = New System.Drawing.Size(240, 24)
        Me.cboDataType.TabIndex = 75
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(5, 628)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 16)
        Me.Label12.TabIndex = 82
        Me.Label12.Text = "Data Type"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(5, 570)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(75, 16)
        Me.Label10.TabIndex = 81
        Me.Label10.Text = "User Item 2"
        '
        'txtUserItem2
        '
        Me.txtUserItem2.Location = New System.Drawing.Point(118, 567)
        Me.txtUserItem2.Name = "txtUserItem2"
        Me.txtUserItem2.Size = New System.Drawing.Size(100, 22)
        Me.txtUserItem2.TabIndex = 74
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(5, 542)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 16)
        Me.Label11.TabIndex = 80
        Me.Label11.Text = "User Item 1"
        '
        'txtUserItem1
        '
        Me.txtUserItem1.Location = New System.Drawing.Point(118, 539)
        Me.txtUserItem1.Name = "txtUserItem1"
        Me.txtUserItem1.Size = New System.Drawing.Size(100, 22)
        Me.txtUserItem1.TabIndex = 71
        '
        'cboTrend
        '
        Me.cboTrend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrend.FormattingEnabled = True
        Me.cboTrend.Location = New System.Drawing.Point(118, 509)
        Me.cboTrend.Name = "cboTrend"
        Me.cboTrend.Size = New System.Drawing.Size(240, 24)
        Me.cboTrend.TabIndex = 70
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 512)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 16)
        Me.Label9.TabIndex = 79
        Me.Label9.Text = "Trend"
        '
        'cboEventCategory
        '
        Me.cboEventCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEventCategory.FormattingEnabled = True
        Me.cboEventCategory.Location = New System.Drawing.Point(119, 242)
        Me.cboEventCategory.Name = "cboEventCategory"
        Me.cboEventCategory.Size = New System.Drawing.Size(375, 24)
        Me.cboEventCategory.TabIndex = 69
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 245)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 16)
        Me.Label8.TabIndex = 78
        Me.Label8.Text = "Event Category"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 161)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 16)
        Me.Label5.TabIndex = 77
        Me.Label5.Text = "Units"
        '
        'txtUnits
        '
        Me.txtUnits.Location = New System.Drawing.Point(119, 158)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.Size = New System.Drawing.Size(100, 22)
        Me.txtUnits.TabIndex = 66
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 217)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.TabIndex = 76
        Me.Label4.Text = "Scale Offset"
        '
        'txtScaleOffset
        '
        Me.txtScaleOffset.Location = New System.Drawing.Point(119, 214)
        Me.txtScaleOffset.Name = "txtScaleOffset"
        Me.txtScaleOffset.Size = New System.Drawing.Size(100, 22)
        Me.txtScaleOffset.TabIndex = 68
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 189)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 16)
        Me.Label3.TabIndex = 73
        Me.Label3.Text = "Scale Factor"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 70)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(73, 16)
        Me.Label16.TabIndex = 72
        Me.Label16.Text = "Description"
        '
        'txtScaleFactor
        '
        Me.txtScaleFactor.Location = New System.Drawing.Point(119, 186)
        Me.txtScaleFactor.Name = "txtScaleFactor"
        Me.txtScaleFactor.Size = New System.Drawing.Size(100, 22)
        Me.txtScaleFactor.TabIndex = 67
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(119, 67)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(375, 85)
        Me.txtDescription.TabIndex = 65
        '
        'txtVariableName
        '
        Me.txtVariableName.Location = New System.Drawing.Point(119, 10)
        Me.txtVariableName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtVariableName.Name = "txtVariableName"
        Me.txtVariableName.Size = New System.Drawing.Size(375, 22)
        Me.txtVariableName.TabIndex = 64
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 14)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(96, 16)
        Me.Label17.TabIndex = 63
        Me.Label17.Text = "Variable Name:"
        '
        'dgvUHMITags
        '
        Me.dgvUHMITags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUHMITags.Location = New System.Drawing.Point(666, 17)
        Me.dgvUHMITags.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvUHMITags.Name = "dgvUHMITags"
        Me.dgvUHMITags.Size = New System.Drawing.Size(56, 77)
        Me.dgvUHMITags.TabIndex = 4
        '
        'pnlUHMITagsControl
        '
        Me.pnlUHMITagsControl.Controls.Add(Me.btnSave)
        Me.pnlUHMITagsControl.Controls.Add(Me.btnTags)
        Me.pnlUHMITagsControl.Controls.Add(Me.btnMoveTagsGroups)
        Me.pnlUHMITagsControl.Controls.Add(Me.lblReadOnly)
        Me.pnlUHMITagsControl.Controls.Add(Me.lblUHMITags)
        Me.pnlUHMITagsControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlUHMITagsControl.Location = New System.Drawing.Point(0, 0)
        Me.pnlUHMITagsControl.Name = "pnlUHMITagsControl"
        Me.pnlUHMITagsControl.Size = New System.Drawing.Size(937, 42)
        Me.pnlUHMITagsControl.TabIndex = 16
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSave.Location = New System.Drawing.Point(565, 0)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(86, 42)
        Me.btnSave.TabIndex = 13
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnTags
        '
        Me.btnTags.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnTags.Enabled = False
        Me.btnTags.Location = New System.Drawing.Point(651, 0)
        Me.btnTags.Name = "btnTags"
        Me.btnTags.Size = New System.Drawing.Size(143, 42)
        Me.btnTags.TabIndex = 27
        Me.btnTags.Text = "Manage Tags"
        Me.btnTags.UseVisualStyleBackColor = True
        '
        'btnMoveTagsGroups
        '
        Me.btnMoveTagsGroups.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMoveTagsGroups.Location = New System.Drawing.Point(794, 0)
        Me.btnMoveTagsGroups.Name = "btnMoveTagsGroups"
        Me.btnMoveTagsGroups.Size = New System.Drawing.Size(143, 42)
        Me.btnMoveTagsGroups.TabIndex = 26
        Me.btnMoveTagsGroups.Text = "Move Tags / Groups"
        Me.btnMoveTagsGroups.UseVisualStyleBackColor = True
        '
        'lblReadOnly
        '
        Me.lblReadOnly.AutoSize = True
        Me.lblReadOnly.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReadOnly.Location = New System.Drawing.Point(108, 9)
        Me.lblReadOnly.Name = "lblReadOnly"
        Me.lblReadOnly.Size = New System.Drawing.Size(105, 22)
        Me.lblReadOnly.TabIndex = 25
        Me.lblReadOnly.Text = "Read Only"
        Me.lblReadOnly.Visible = False
        '
        'lblUHMITags
        '
        Me.lblUHMITags.AutoSize = True
        Me.lblUHMITags.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUHMITags.Location = New System.Drawing.Point(12, 14)
        Me.lblUHMITags.Name = "lblUHMITags"
        Me.lblUHMITags.Size = New System.Drawing.Size(74, 16)
        Me.lblUHMITags.TabIndex = 12
        Me.lblUHMITags.Text = "UHMI Tags"
        '
        'oBSUHMITags
        '
        Me.oBSUHMITags.AllowNew = True
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(937, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(17, 527)
        Me.Panel2.TabIndex = 29
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 1000
        '
        'frmVariablesNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 527)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.pnlUHMITagsControl)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmVariablesNew"
        Me.Text = "Variables"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.pnlMoveTagsGroups.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        CType(Me.dgvUHMITags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlUHMITagsControl.ResumeLayout(False)
        Me.pnlUHMITagsControl.PerformLayout()
        CType(Me.oBSUHMITags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
