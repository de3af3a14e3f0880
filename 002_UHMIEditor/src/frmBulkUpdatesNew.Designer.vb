<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBulkUpdatesNew
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            'Clear the datasource since it sometimes gets hooked when it needs to get garbage collected.
            dgvUHMITags.DataSource = Nothing
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnUpdateEvents = New System.Windows.Forms.Button()
        Me.btnUpdateTrend = New System.Windows.Forms.Button()
        Me.dgvUHMITags = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnBackup = New System.Windows.Forms.Button()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnStripLogixSpecialCharacters = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkOrderByLocation = New System.Windows.Forms.CheckBox()
        Me.lblRecordCount = New System.Windows.Forms.Label()
        Me.lblRecordCountLiteral = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSQLQuery = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboEventCategoryNewValue = New System.Windows.Forms.ComboBox()
        Me.cboTrendNewValue = New System.Windows.Forms.ComboBox()
        Me.cboDataTypeNewValue = New System.Windows.Forms.ComboBox()
        Me.chkEventClassNewValue = New System.Windows.Forms.CheckedListBox()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.lblChangeTo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtChangeText = New System.Windows.Forms.TextBox()
        Me.cboChangeField = New System.Windows.Forms.ComboBox()
        Me.cboMessageNewValue = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkDuplicates = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkGroup = New System.Windows.Forms.CheckBox()
        Me.chkEventText = New System.Windows.Forms.CheckBox()
        Me.txtEventText = New System.Windows.Forms.TextBox()
        Me.cboMessage = New System.Windows.Forms.ComboBox()
        Me.cboDataType = New System.Windows.Forms.ComboBox()
        Me.cboEventCategory = New System.Windows.Forms.ComboBox()
        Me.chkEventClass = New System.Windows.Forms.CheckedListBox()
        Me.cboTrend = New System.Windows.Forms.ComboBox()
        Me.chkEventClassMask = New System.Windows.Forms.CheckBox()
        Me.chkMessage = New System.Windows.Forms.CheckBox()
        Me.chkDataType = New System.Windows.Forms.CheckBox()
        Me.chkEventCategory = New System.Windows.Forms.CheckBox()
        Me.chkTrend = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnBuildAndSet = New System.Windows.Forms.Button()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.chkDescription = New System.Windows.Forms.CheckBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.chkName = New System.Windows.Forms.CheckBox()
        Me.btnSetQuery = New System.Windows.Forms.Button()
        Me.lblQuery = New System.Windows.Forms.Label()
        Me.oBSUHMITags = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnDeleteAllInGrid = New System.Windows.Forms.Button()
        Me.cboGroupNewValue = New DataSourcedComboBoxWithAutoSizingItems(Me.components)
        Me.cboGroup = New DataSourcedComboBoxWithAutoSizingItems(Me.components)
        CType(Me.dgvUHMITags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.oBSUHMITags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnUpdateEvents
        '
        Me.btnUpdateEvents.Location = New System.Drawing.Point(313, 21)
        Me.btnUpdateEvents.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnUpdateEvents.Name = "btnUpdateEvents"
        Me.btnUpdateEvents.Size = New System.Drawing.Size(145, 26)
        Me.btnUpdateEvents.TabIndex = 26
        Me.btnUpdateEvents.Text = "Update Events"
        Me.btnUpdateEvents.UseVisualStyleBackColor = True
        Me.btnUpdateEvents.Visible = False
        '
        'btnUpdateTrend
        '
        Me.btnUpdateTrend.Location = New System.Drawing.Point(164, 21)
        Me.btnUpdateTrend.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnUpdateTrend.Name = "btnUpdateTrend"
        Me.btnUpdateTrend.Size = New System.Drawing.Size(145, 26)
        Me.btnUpdateTrend.TabIndex = 25
        Me.btnUpdateTrend.Text = "Update Trend"
        Me.btnUpdateTrend.UseVisualStyleBackColor = True
        Me.btnUpdateTrend.Visible = False
        '
        'dgvUHMITags
        '
        Me.dgvUHMITags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUHMITags.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvUHMITags.Location = New System.Drawing.Point(0, 0)
        Me.dgvUHMITags.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvUHMITags.Name = "dgvUHMITags"
        Me.dgvUHMITags.Size = New System.Drawing.Size(1048, 63)
        Me.dgvUHMITags.TabIndex = 27
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1048, 72)
        Me.Panel1.TabIndex = 28
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btnBackup)
        Me.GroupBox4.Controls.Add(Me.btnRestore)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox4.Location = New System.Drawing.Point(470, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(233, 72)
        Me.GroupBox4.TabIndex = 28
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Backup JIC"
        '
        'btnBackup
        '
        Me.btnBackup.Location = New System.Drawing.Point(5, 21)
        Me.btnBackup.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnBackup.Name = "btnBackup"
        Me.btnBackup.Size = New System.Drawing.Size(103, 26)
        Me.btnBackup.TabIndex = 25
        Me.btnBackup.Text = "Backup"
        Me.btnBackup.UseVisualStyleBackColor = True
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(112, 21)
        Me.btnRestore.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(103, 26)
        Me.btnRestore.TabIndex = 26
        Me.btnRestore.Text = "Restore"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnStripLogixSpecialCharacters)
        Me.GroupBox3.Controls.Add(Me.btnUpdateTrend)
        Me.GroupBox3.Controls.Add(Me.btnUpdateEvents)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(470, 72)
        Me.GroupBox3.TabIndex = 27
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Stored Procedures"
        '
        'btnStripLogixSpecialCharacters
        '
        Me.btnStripLogixSpecialCharacters.Location = New System.Drawing.Point(15, 21)
        Me.btnStripLogixSpecialCharacters.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnStripLogixSpecialCharacters.Name = "btnStripLogixSpecialCharacters"
        Me.btnStripLogixSpecialCharacters.Size = New System.Drawing.Size(145, 41)
        Me.btnStripLogixSpecialCharacters.TabIndex = 27
        Me.btnStripLogixSpecialCharacters.Text = "Strip Logix Control Characters ($N, etc.)"
        Me.btnStripLogixSpecialCharacters.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 72)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1048, 489)
        Me.Panel2.TabIndex = 29
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.dgvUHMITags)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 426)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1048, 63)
        Me.Panel4.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnDeleteAllInGrid)
        Me.Panel3.Controls.Add(Me.chkOrderByLocation)
        Me.Panel3.Controls.Add(Me.lblRecordCount)
        Me.Panel3.Controls.Add(Me.lblRecordCountLiteral)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.txtSQLQuery)
        Me.Panel3.Controls.Add(Me.GroupBox2)
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Controls.Add(Me.btnSetQuery)
        Me.Panel3.Controls.Add(Me.lblQuery)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1048, 426)
        Me.Panel3.TabIndex = 0
        '
        'chkOrderByLocation
        '
        Me.chkOrderByLocation.AutoSize = True
        Me.chkOrderByLocation.Location = New System.Drawing.Point(87, 400)
        Me.chkOrderByLocation.Name = "chkOrderByLocation"
        Me.chkOrderByLocation.Size = New System.Drawing.Size(350, 20)
        Me.chkOrderByLocation.TabIndex = 130
        Me.chkOrderByLocation.Text = "Order By Location (Message, Byte Offset, Bit Offset)"
        Me.chkOrderByLocation.UseVisualStyleBackColor = True
        '
        'lblRecordCount
        '
        Me.lblRecordCount.AutoSize = True
        Me.lblRecordCount.Location = New System.Drawing.Point(785, 378)
        Me.lblRecordCount.Name = "lblRecordCount"
        Me.lblRecordCount.Size = New System.Drawing.Size(43, 16)
        Me.lblRecordCount.TabIndex = 129
        Me.lblRecordCount.Text = "99999"
        '
        'lblRecordCountLiteral
        '
        Me.lblRecordCountLiteral.AutoSize = True
        Me.lblRecordCountLiteral.Location = New System.Drawing.Point(734, 358)
        Me.lblRecordCountLiteral.Name = "lblRecordCountLiteral"
        Me.lblRecordCountLiteral.Size = New System.Drawing.Size(94, 16)
        Me.lblRecordCountLiteral.TabIndex = 128
        Me.lblRecordCountLiteral.Text = "Record Count"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 334)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 16)
        Me.Label3.TabIndex = 126
        Me.Label3.Text = "SQL"
        '
        'txtSQLQuery
        '
        Me.txtSQLQuery.Location = New System.Drawing.Point(87, 332)
        Me.txtSQLQuery.Multiline = True
        Me.txtSQLQuery.Name = "txtSQLQuery"
        Me.txtSQLQuery.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSQLQuery.Size = New System.Drawing.Size(491, 62)
        Me.txtSQLQuery.TabIndex = 125
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cboGroupNewValue)
        Me.GroupBox2.Controls.Add(Me.cboEventCategoryNewValue)
        Me.GroupBox2.Controls.Add(Me.cboTrendNewValue)
        Me.GroupBox2.Controls.Add(Me.cboDataTypeNewValue)
        Me.GroupBox2.Controls.Add(Me.chkEventClassNewValue)
        Me.GroupBox2.Controls.Add(Me.btnUpdate)
        Me.GroupBox2.Controls.Add(Me.lblChangeTo)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtChangeText)
        Me.GroupBox2.Controls.Add(Me.cboChangeField)
        Me.GroupBox2.Controls.Add(Me.cboMessageNewValue)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 189)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1048, 119)
        Me.GroupBox2.TabIndex = 124
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select Field to Change and New Value"
        '
        'cboEventCategoryNewValue
        '
        Me.cboEventCategoryNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEventCategoryNewValue.FormattingEnabled = True
        Me.cboEventCategoryNewValue.Location = New System.Drawing.Point(211, 37)
        Me.cboEventCategoryNewValue.Name = "cboEventCategoryNewValue"
        Me.cboEventCategoryNewValue.Size = New System.Drawing.Size(259, 24)
        Me.cboEventCategoryNewValue.TabIndex = 137
        '
        'cboTrendNewValue
        '
        Me.cboTrendNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrendNewValue.FormattingEnabled = True
        Me.cboTrendNewValue.Location = New System.Drawing.Point(211, 37)
        Me.cboTrendNewValue.Name = "cboTrendNewValue"
        Me.cboTrendNewValue.Size = New System.Drawing.Size(259, 24)
        Me.cboTrendNewValue.TabIndex = 136
        '
        'cboDataTypeNewValue
        '
        Me.cboDataTypeNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataTypeNewValue.FormattingEnabled = True
        Me.cboDataTypeNewValue.Location = New System.Drawing.Point(211, 37)
        Me.cboDataTypeNewValue.Name = "cboDataTypeNewValue"
        Me.cboDataTypeNewValue.Size = New System.Drawing.Size(259, 24)
        Me.cboDataTypeNewValue.TabIndex = 135
        '
        'chkEventClassNewValue
        '
        Me.chkEventClassNewValue.Enabled = False
        Me.chkEventClassNewValue.Location = New System.Drawing.Point(211, 37)
        Me.chkEventClassNewValue.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.chkEventClassNewValue.Name = "chkEventClassNewValue"
        Me.chkEventClassNewValue.Size = New System.Drawing.Size(193, 72)
        Me.chkEventClassNewValue.TabIndex = 134
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(701, 37)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(127, 23)
        Me.btnUpdate.TabIndex = 123
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'lblChangeTo
        '
        Me.lblChangeTo.AutoSize = True
        Me.lblChangeTo.Location = New System.Drawing.Point(208, 18)
        Me.lblChangeTo.Name = "lblChangeTo"
        Me.lblChangeTo.Size = New System.Drawing.Size(23, 16)
        Me.lblChangeTo.TabIndex = 122
        Me.lblChangeTo.Text = "To"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 16)
        Me.Label1.TabIndex = 121
        Me.Label1.Text = "Change Field"
        '
        'txtChangeText
        '
        Me.txtChangeText.Location = New System.Drawing.Point(211, 37)
        Me.txtChangeText.Name = "txtChangeText"
        Me.txtChangeText.Size = New System.Drawing.Size(454, 22)
        Me.txtChangeText.TabIndex = 111
        '
        'cboChangeField
        '
        Me.cboChangeField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboChangeField.FormattingEnabled = True
        Me.cboChangeField.Location = New System.Drawing.Point(12, 37)
        Me.cboChangeField.Name = "cboChangeField"
        Me.cboChangeField.Size = New System.Drawing.Size(181, 24)
        Me.cboChangeField.TabIndex = 0
        '
        'cboMessageNewValue
        '
        Me.cboMessageNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMessageNewValue.FormattingEnabled = True
        Me.cboMessageNewValue.Location = New System.Drawing.Point(211, 37)
        Me.cboMessageNewValue.Name = "cboMessageNewValue"
        Me.cboMessageNewValue.Size = New System.Drawing.Size(158, 24)
        Me.cboMessageNewValue.TabIndex = 138
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkDuplicates)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cboGroup)
        Me.GroupBox1.Controls.Add(Me.chkGroup)
        Me.GroupBox1.Controls.Add(Me.chkEventText)
        Me.GroupBox1.Controls.Add(Me.txtEventText)
        Me.GroupBox1.Controls.Add(Me.cboMessage)
        Me.GroupBox1.Controls.Add(Me.cboDataType)
        Me.GroupBox1.Controls.Add(Me.cboEventCategory)
        Me.GroupBox1.Controls.Add(Me.chkEventClass)
        Me.GroupBox1.Controls.Add(Me.cboTrend)
        Me.GroupBox1.Controls.Add(Me.chkEventClassMask)
        Me.GroupBox1.Controls.Add(Me.chkMessage)
        Me.GroupBox1.Controls.Add(Me.chkDataType)
        Me.GroupBox1.Controls.Add(Me.chkEventCategory)
        Me.GroupBox1.Controls.Add(Me.chkTrend)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.btnBuildAndSet)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.chkDescription)
        Me.GroupBox1.Controls.Add(Me.txtDescription)
        Me.GroupBox1.Controls.Add(Me.chkName)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1048, 189)
        Me.GroupBox1.TabIndex = 123
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select Variables"
        '
        'chkDuplicates
        '
        Me.chkDuplicates.AutoSize = True
        Me.chkDuplicates.Location = New System.Drawing.Point(691, 70)
        Me.chkDuplicates.Name = "chkDuplicates"
        Me.chkDuplicates.Size = New System.Drawing.Size(143, 20)
        Me.chkDuplicates.TabIndex = 137
        Me.chkDuplicates.Text = "Display Duplicates"
        Me.chkDuplicates.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(151, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(544, 16)
        Me.Label4.TabIndex = 136
        Me.Label4.Text = "Note: For text fields, use % as a pattern wildcard or _ for a single character wi" &
    "ldcard."
        '
        'chkGroup
        '
        Me.chkGroup.AutoSize = True
        Me.chkGroup.Location = New System.Drawing.Point(691, 42)
        Me.chkGroup.Name = "chkGroup"
        Me.chkGroup.Size = New System.Drawing.Size(66, 20)
        Me.chkGroup.TabIndex = 134
        Me.chkGroup.Text = "Group"
        Me.chkGroup.UseVisualStyleBackColor = True
        '
        'chkEventText
        '
        Me.chkEventText.AutoSize = True
        Me.chkEventText.Location = New System.Drawing.Point(12, 94)
        Me.chkEventText.Name = "chkEventText"
        Me.chkEventText.Size = New System.Drawing.Size(89, 20)
        Me.chkEventText.TabIndex = 133
        Me.chkEventText.Text = "EventText"
        Me.chkEventText.UseVisualStyleBackColor = True
        '
        'txtEventText
        '
        Me.txtEventText.Location = New System.Drawing.Point(149, 92)
        Me.txtEventText.Name = "txtEventText"
        Me.txtEventText.Size = New System.Drawing.Size(158, 22)
        Me.txtEventText.TabIndex = 132
        '
        'cboMessage
        '
        Me.cboMessage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMessage.FormattingEnabled = True
        Me.cboMessage.Location = New System.Drawing.Point(472, 68)
        Me.cboMessage.Name = "cboMessage"
        Me.cboMessage.Size = New System.Drawing.Size(158, 24)
        Me.cboMessage.TabIndex = 131
        '
        'cboDataType
        '
        Me.cboDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataType.FormattingEnabled = True
        Me.cboDataType.Location = New System.Drawing.Point(472, 38)
        Me.cboDataType.Name = "cboDataType"
        Me.cboDataType.Size = New System.Drawing.Size(158, 24)
        Me.cboDataType.TabIndex = 130
        '
        'cboEventCategory
        '
        Me.cboEventCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEventCategory.FormattingEnabled = True
        Me.cboEventCategory.Location = New System.Drawing.Point(149, 150)
        Me.cboEventCategory.Name = "cboEventCategory"
        Me.cboEventCategory.Size = New System.Drawing.Size(158, 24)
        Me.cboEventCategory.TabIndex = 129
        '
        'chkEventClass
        '
        Me.chkEventClass.Enabled = False
        Me.chkEventClass.Location = New System.Drawing.Point(472, 104)
        Me.chkEventClass.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.chkEventClass.Name = "chkEventClass"
        Me.chkEventClass.Size = New System.Drawing.Size(193, 72)
        Me.chkEventClass.TabIndex = 107
        '
        'cboTrend
        '
        Me.cboTrend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrend.FormattingEnabled = True
        Me.cboTrend.Location = New System.Drawing.Point(149, 120)
        Me.cboTrend.Name = "cboTrend"
        Me.cboTrend.Size = New System.Drawing.Size(158, 24)
        Me.cboTrend.TabIndex = 128
        '
        'chkEventClassMask
        '
        Me.chkEventClassMask.AutoSize = True
        Me.chkEventClassMask.Location = New System.Drawing.Point(335, 104)
        Me.chkEventClassMask.Name = "chkEventClassMask"
        Me.chkEventClassMask.Size = New System.Drawing.Size(135, 20)
        Me.chkEventClassMask.TabIndex = 127
        Me.chkEventClassMask.Text = "Event Class Mask"
        Me.chkEventClassMask.UseVisualStyleBackColor = True
        '
        'chkMessage
        '
        Me.chkMessage.AutoSize = True
        Me.chkMessage.Location = New System.Drawing.Point(335, 70)
        Me.chkMessage.Name = "chkMessage"
        Me.chkMessage.Size = New System.Drawing.Size(82, 20)
        Me.chkMessage.TabIndex = 126
        Me.chkMessage.Text = "Message"
        Me.chkMessage.UseVisualStyleBackColor = True
        '
        'chkDataType
        '
        Me.chkDataType.AutoSize = True
        Me.chkDataType.Location = New System.Drawing.Point(335, 40)
        Me.chkDataType.Name = "chkDataType"
        Me.chkDataType.Size = New System.Drawing.Size(90, 20)
        Me.chkDataType.TabIndex = 125
        Me.chkDataType.Text = "Data Type"
        Me.chkDataType.UseVisualStyleBackColor = True
        '
        'chkEventCategory
        '
        Me.chkEventCategory.AutoSize = True
        Me.chkEventCategory.Location = New System.Drawing.Point(12, 152)
        Me.chkEventCategory.Name = "chkEventCategory"
        Me.chkEventCategory.Size = New System.Drawing.Size(123, 20)
        Me.chkEventCategory.TabIndex = 124
        Me.chkEventCategory.Text = "Event Category"
        Me.chkEventCategory.UseVisualStyleBackColor = True
        '
        'chkTrend
        '
        Me.chkTrend.AutoSize = True
        Me.chkTrend.Location = New System.Drawing.Point(12, 122)
        Me.chkTrend.Name = "chkTrend"
        Me.chkTrend.Size = New System.Drawing.Size(63, 20)
        Me.chkTrend.TabIndex = 123
        Me.chkTrend.Text = "Trend"
        Me.chkTrend.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 16)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Include Field"
        '
        'btnBuildAndSet
        '
        Me.btnBuildAndSet.Location = New System.Drawing.Point(701, 153)
        Me.btnBuildAndSet.Name = "btnBuildAndSet"
        Me.btnBuildAndSet.Size = New System.Drawing.Size(127, 23)
        Me.btnBuildAndSet.TabIndex = 122
        Me.btnBuildAndSet.Text = "Auto Set Filter"
        Me.btnBuildAndSet.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(149, 38)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(158, 22)
        Me.txtName.TabIndex = 110
        '
        'chkDescription
        '
        Me.chkDescription.AutoSize = True
        Me.chkDescription.Location = New System.Drawing.Point(12, 66)
        Me.chkDescription.Name = "chkDescription"
        Me.chkDescription.Size = New System.Drawing.Size(98, 20)
        Me.chkDescription.TabIndex = 121
        Me.chkDescription.Text = "Description"
        Me.chkDescription.UseVisualStyleBackColor = True
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(149, 64)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(158, 22)
        Me.txtDescription.TabIndex = 116
        '
        'chkName
        '
        Me.chkName.AutoSize = True
        Me.chkName.Checked = True
        Me.chkName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkName.Location = New System.Drawing.Point(12, 40)
        Me.chkName.Name = "chkName"
        Me.chkName.Size = New System.Drawing.Size(64, 20)
        Me.chkName.TabIndex = 119
        Me.chkName.Text = "Name"
        Me.chkName.UseVisualStyleBackColor = True
        '
        'btnSetQuery
        '
        Me.btnSetQuery.Location = New System.Drawing.Point(701, 332)
        Me.btnSetQuery.Name = "btnSetQuery"
        Me.btnSetQuery.Size = New System.Drawing.Size(127, 23)
        Me.btnSetQuery.TabIndex = 113
        Me.btnSetQuery.Text = "Manual Set Filter"
        Me.btnSetQuery.UseVisualStyleBackColor = True
        '
        'lblQuery
        '
        Me.lblQuery.AutoSize = True
        Me.lblQuery.Location = New System.Drawing.Point(3, 311)
        Me.lblQuery.Name = "lblQuery"
        Me.lblQuery.Size = New System.Drawing.Size(181, 16)
        Me.lblQuery.TabIndex = 111
        Me.lblQuery.Text = "Currently Selected Records"
        '
        'oBSUHMITags
        '
        Me.oBSUHMITags.AllowNew = True
        '
        'btnDeleteAllInGrid
        '
        Me.btnDeleteAllInGrid.Location = New System.Drawing.Point(475, 396)
        Me.btnDeleteAllInGrid.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnDeleteAllInGrid.Name = "btnDeleteAllInGrid"
        Me.btnDeleteAllInGrid.Size = New System.Drawing.Size(143, 26)
        Me.btnDeleteAllInGrid.TabIndex = 131
        Me.btnDeleteAllInGrid.Text = "Delete All In Grid"
        Me.btnDeleteAllInGrid.UseVisualStyleBackColor = True
        '
        'cboGroupNewValue
        '
        Me.cboGroupNewValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupNewValue.FormattingEnabled = True
        Me.cboGroupNewValue.Location = New System.Drawing.Point(211, 37)
        Me.cboGroupNewValue.Name = "cboGroupNewValue"
        Me.cboGroupNewValue.Size = New System.Drawing.Size(259, 24)
        Me.cboGroupNewValue.TabIndex = 136
        '
        'cboGroup
        '
        Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroup.FormattingEnabled = True
        Me.cboGroup.IntegralHeight = False
        Me.cboGroup.Location = New System.Drawing.Point(763, 38)
        Me.cboGroup.MaxDropDownItems = 25
        Me.cboGroup.Name = "cboGroup"
        Me.cboGroup.Size = New System.Drawing.Size(158, 24)
        Me.cboGroup.TabIndex = 135
        '
        'frmBulkUpdatesNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1048, 561)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmBulkUpdatesNew"
        Me.Text = "Mass Updates"
        CType(Me.dgvUHMITags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.oBSUHMITags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnUpdateEvents As System.Windows.Forms.Button
    Friend WithEvents btnUpdateTrend As System.Windows.Forms.Button
    Friend WithEvents dgvUHMITags As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkEventClass As System.Windows.Forms.CheckedListBox
    Friend WithEvents oBSUHMITags As BindingSource
    Friend WithEvents txtName As TextBox
    Friend WithEvents btnSetQuery As Button
    Friend WithEvents lblQuery As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents chkDescription As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents chkName As CheckBox
    Friend WithEvents btnBuildAndSet As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnUpdate As Button
    Friend WithEvents lblChangeTo As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents txtChangeText As TextBox
    Friend WithEvents cboChangeField As ComboBox
    Friend WithEvents cboMessage As ComboBox
    Friend WithEvents cboDataType As ComboBox
    Friend WithEvents cboEventCategory As ComboBox
    Friend WithEvents cboTrend As ComboBox
    Friend WithEvents chkEventClassMask As CheckBox
    Friend WithEvents chkMessage As CheckBox
    Friend WithEvents chkDataType As CheckBox
    Friend WithEvents chkEventCategory As CheckBox
    Friend WithEvents chkTrend As CheckBox
    Friend WithEvents chkEventText As CheckBox
    Friend WithEvents txtEventText As TextBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents chkEventClassNewValue As CheckedListBox
    Friend WithEvents cboDataTypeNewValue As ComboBox
    Friend WithEvents cboTrendNewValue As ComboBox
    Friend WithEvents cboEventCategoryNewValue As ComboBox
    Friend WithEvents cboMessageNewValue As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtSQLQuery As TextBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents btnBackup As Button
    Friend WithEvents btnRestore As Button
    Friend WithEvents lblRecordCount As Label
    Friend WithEvents lblRecordCountLiteral As Label
    Friend WithEvents cboGroup As DataSourcedComboBoxWithAutoSizingItems
    Friend WithEvents chkGroup As CheckBox
    Friend WithEvents cboGroupNewValue As DataSourcedComboBoxWithAutoSizingItems
    Friend WithEvents Label4 As Label
    Friend WithEvents btnStripLogixSpecialCharacters As Button
    Friend WithEvents chkOrderByLocation As CheckBox
    Friend WithEvents chkDuplicates As CheckBox
    Friend WithEvents btnDeleteAllInGrid As Button
End Class
