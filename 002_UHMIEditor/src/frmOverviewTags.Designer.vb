Partial Class frmOverviewTags
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblStatusType = New System.Windows.Forms.Label()
        Me.cboStatusType = New System.Windows.Forms.ComboBox()
        Me.cboScreens = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboSections = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboColumns = New System.Windows.Forms.ComboBox()
        Me.btnSectionPrevious = New System.Windows.Forms.Button()
        Me.btnSectionNext = New System.Windows.Forms.Button()
        Me.btnColumnPrevious = New System.Windows.Forms.Button()
        Me.btnColumnNext = New System.Windows.Forms.Button()
        Me.btnColumnFirst = New System.Windows.Forms.Button()
        Me.btnSectionFirst = New System.Windows.Forms.Button()
        Me.btnColumnLast = New System.Windows.Forms.Button()
        Me.btnSectionLast = New System.Windows.Forms.Button()
        Me.lblSectionVColumn = New System.Windows.Forms.Label()
        Me.lblSectionVColumn2 = New System.Windows.Forms.Label()
        Me.dgvStatuses = New System.Windows.Forms.DataGridView()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.gbStatus = New System.Windows.Forms.GroupBox()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.gbStatusRegisters = New System.Windows.Forms.GroupBox()
        Me.txtRegister30 = New System.Windows.Forms.TextBox()
        Me.lblRegister30 = New System.Windows.Forms.Label()
        Me.txtRegister29 = New System.Windows.Forms.TextBox()
        Me.txtRegister28 = New System.Windows.Forms.TextBox()
        Me.txtRegister27 = New System.Windows.Forms.TextBox()
        Me.lblRegister29 = New System.Windows.Forms.Label()
        Me.lblRegister28 = New System.Windows.Forms.Label()
        Me.lblRegister27 = New System.Windows.Forms.Label()
        Me.txtRegister26 = New System.Windows.Forms.TextBox()
        Me.lblRegister26 = New System.Windows.Forms.Label()
        Me.txtRegister25 = New System.Windows.Forms.TextBox()
        Me.lblRegister25 = New System.Windows.Forms.Label()
        Me.txtRegister24 = New System.Windows.Forms.TextBox()
        Me.txtRegister23 = New System.Windows.Forms.TextBox()
        Me.txtRegister22 = New System.Windows.Forms.TextBox()
        Me.lblRegister24 = New System.Windows.Forms.Label()
        Me.lblRegister23 = New System.Windows.Forms.Label()
        Me.lblRegister22 = New System.Windows.Forms.Label()
        Me.txtRegister21 = New System.Windows.Forms.TextBox()
        Me.lblRegister21 = New System.Windows.Forms.Label()
        Me.txtRegister20 = New System.Windows.Forms.TextBox()
        Me.lblRegister20 = New System.Windows.Forms.Label()
        Me.txtRegister19 = New System.Windows.Forms.TextBox()
        Me.txtRegister18 = New System.Windows.Forms.TextBox()
        Me.txtRegister17 = New System.Windows.Forms.TextBox()
        Me.lblRegister19 = New System.Windows.Forms.Label()
        Me.lblRegister18 = New System.Windows.Forms.Label()
        Me.lblRegister17 = New System.Windows.Forms.Label()
        Me.txtRegister16 = New System.Windows.Forms.TextBox()
        Me.txtRegister15 = New System.Windows.Forms.TextBox()
        Me.txtRegister14 = New System.Windows.Forms.TextBox()
        Me.txtRegister13 = New System.Windows.Forms.TextBox()
        Me.txtRegister12 = New System.Windows.Forms.TextBox()
        Me.lblRegister16 = New System.Windows.Forms.Label()
        Me.lblRegister15 = New System.Windows.Forms.Label()
        Me.lblRegister14 = New System.Windows.Forms.Label()
        Me.lblRegister13 = New System.Windows.Forms.Label()
        Me.lblRegister12 = New System.Windows.Forms.Label()
        Me.txtRegister11 = New System.Windows.Forms.TextBox()
        Me.lblRegister11 = New System.Windows.Forms.Label()
        Me.txtRegister10 = New System.Windows.Forms.TextBox()
        Me.lblRegister10 = New System.Windows.Forms.Label()
        Me.txtRegister9 = New System.Windows.Forms.TextBox()
        Me.lblRegister9 = New System.Windows.Forms.Label()
        Me.txtRegister8 = New System.Windows.Forms.TextBox()
        Me.txtRegister7 = New System.Windows.Forms.TextBox()
        Me.txtRegister6 = New System.Windows.Forms.TextBox()
        Me.txtRegister5 = New System.Windows.Forms.TextBox()
        Me.txtRegister4 = New System.Windows.Forms.TextBox()
        Me.lblRegister8 = New System.Windows.Forms.Label()
        Me.lblRegister7 = New System.Windows.Forms.Label()
        Me.lblRegister6 = New System.Windows.Forms.Label()
        Me.lblRegister5 = New System.Windows.Forms.Label()
        Me.lblRegister4 = New System.Windows.Forms.Label()
        Me.txtRegister3 = New System.Windows.Forms.TextBox()
        Me.lblRegister3 = New System.Windows.Forms.Label()
        Me.txtRegister2 = New System.Windows.Forms.TextBox()
        Me.lblRegister2 = New System.Windows.Forms.Label()
        Me.txtRegister1 = New System.Windows.Forms.TextBox()
        Me.lblRegister1 = New System.Windows.Forms.Label()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.gbSectionalControl = New System.Windows.Forms.GroupBox()
        Me.btnMoveSCStateDown = New System.Windows.Forms.Button()
        Me.btnMoveSCStateUp = New System.Windows.Forms.Button()
        Me.txtSCFormatString = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtSCUnits = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtSCSetpointFeedback = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtSCPushbuttonVariable4 = New System.Windows.Forms.TextBox()
        Me.txtSCPushbuttonVariable3 = New System.Windows.Forms.TextBox()
        Me.txtSCPushbuttonVariable2 = New System.Windows.Forms.TextBox()
        Me.txtSCPushbuttonVariable1 = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.lblFeedbackStates = New System.Windows.Forms.Label()
        Me.txtSCPushbuttonVariable0 = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.cboSCControlPbs = New System.Windows.Forms.ComboBox()
        Me.dgvSCFeedbacks = New System.Windows.Forms.DataGridView()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.cboSCControlType = New System.Windows.Forms.ComboBox()
        Me.txtSCDecrease = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtSCIncrease = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtSCFeedbackVariable = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtSCMax = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtSCMin = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtSCDownloadBit = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtSCSetpoint = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtSCGroupName = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.gbFeedback = New System.Windows.Forms.GroupBox()
        Me.chkBargraphEnabled = New System.Windows.Forms.CheckBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtBargraphMin = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtBargraphMax = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtSetpointExpression = New System.Windows.Forms.TextBox()
        Me.lblSetpointExpression = New System.Windows.Forms.Label()
        Me.txtFormatString = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cboColumnType = New System.Windows.Forms.ComboBox()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnPaste = New System.Windows.Forms.Button()
        Me.oBSStatuses = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnPasteStates = New System.Windows.Forms.Button()
        Me.btnPasteOther = New System.Windows.Forms.Button()
        Me.gbSetpoint = New System.Windows.Forms.GroupBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.cpBackgroundColor = New FendaToCustomControls.ColorPicker()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.cpForegroundColor = New FendaToCustomControls.ColorPicker()
        Me.chkDatabaseStorageEnabled = New System.Windows.Forms.CheckBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtControllerValue = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txtSmallIncrement = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLargeIncrement = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtSmallDecrement = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtLargeDecrement = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtTextLine1 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtTextLine2 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtBitFromPLC = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtBitToPLC = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtSetpointMin = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSetpointMax = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtValueFromPLC = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSetpointFormatString = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSetpointUnits = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtValueToPLC = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnVerify = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.tvUHMITags = New System.Windows.Forms.TreeView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.btnSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dgvStatuses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbStatus.SuspendLayout()
        Me.gbStatusRegisters.SuspendLayout()
        Me.gbSectionalControl.SuspendLayout()
        CType(Me.dgvSCFeedbacks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFeedback.SuspendLayout()
        CType(Me.oBSStatuses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbSetpoint.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStatusType
        '
        Me.lblStatusType.AutoSize = True
        Me.lblStatusType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusType.Location = New System.Drawing.Point(31, 196)
        Me.lblStatusType.Name = "lblStatusType"
        Me.lblStatusType.Size = New System.Drawing.Size(81, 16)
        Me.lblStatusType.TabIndex = 50
        Me.lblStatusType.Text = "Status Type"
        '
        'cboStatusType
        '
        Me.cboStatusType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStatusType.FormattingEnabled = True
        Me.cboStatusType.Location = New System.Drawing.Point(132, 195)
        Me.cboStatusType.Name = "cboStatusType"
        Me.cboStatusType.Size = New System.Drawing.Size(331, 21)
        Me.cboStatusType.TabIndex = 49
        '
        'cboScreens
        '
        Me.cboScreens.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScreens.FormattingEnabled = True
        Me.cboScreens.Location = New System.Drawing.Point(96, 9)
        Me.cboScreens.Name = "cboScreens"
        Me.cboScreens.Size = New System.Drawing.Size(121, 21)
        Me.cboScreens.TabIndex = 53
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 16)
        Me.Label1.TabIndex = 54
        Me.Label1.Text = "Screen"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "Section"
        '
        'cboSections
        '
        Me.cboSections.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSections.Enabled = False
        Me.cboSections.FormattingEnabled = True
        Me.cboSections.Location = New System.Drawing.Point(96, 36)
        Me.cboSections.Name = "cboSections"
        Me.cboSections.Size = New System.Drawing.Size(121, 21)
        Me.cboSections.TabIndex = 55
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 16)
        Me.Label3.TabIndex = 58
        Me.Label3.Text = "Column"
        '
        'cboColumns
        '
        Me.cboColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumns.Enabled = False
        Me.cboColumns.FormattingEnabled = True
        Me.cboColumns.Location = New System.Drawing.Point(96, 63)
        Me.cboColumns.Name = "cboColumns"
        Me.cboColumns.Size = New System.Drawing.Size(121, 21)
        Me.cboColumns.TabIndex = 57
        '
        'btnSectionPrevious
        '
        Me.btnSectionPrevious.Location = New System.Drawing.Point(318, 34)
        Me.btnSectionPrevious.Name = "btnSectionPrevious"
        Me.btnSectionPrevious.Size = New System.Drawing.Size(75, 23)
        Me.btnSectionPrevious.TabIndex = 59
        Me.btnSectionPrevious.Text = "<<<"
        Me.btnSectionPrevious.UseVisualStyleBackColor = True
        '
        'btnSectionNext
        '
        Me.btnSectionNext.Location = New System.Drawing.Point(399, 34)
        Me.btnSectionNext.Name = "btnSectionNext"
        Me.btnSectionNext.Size = New System.Drawing.Size(75, 23)
        Me.btnSectionNext.TabIndex = 60
        Me.btnSectionNext.Text = ">>>"
        Me.btnSectionNext.UseVisualStyleBackColor = True
        '
        'btnColumnPrevious
        '
        Me.btnColumnPrevious.Location = New System.Drawing.Point(318, 61)
        Me.btnColumnPrevious.Name = "btnColumnPrevious"
        Me.btnColumnPrevious.Size = New System.Drawing.Size(75, 23)
        Me.btnColumnPrevious.TabIndex = 61
        Me.btnColumnPrevious.Text = "<<<"
        Me.btnColumnPrevious.UseVisualStyleBackColor = True
        '
        'btnColumnNext
        '
        Me.btnColumnNext.Location = New System.Drawing.Point(399, 61)
        Me.btnColumnNext.Name = "btnColumnNext"
        Me.btnColumnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnColumnNext.TabIndex = 62
        Me.btnColumnNext.Text = ">>>"
        Me.btnColumnNext.UseVisualStyleBackColor = True
        '
        'btnColumnFirst
        '
        Me.btnColumnFirst.Location = New System.Drawing.Point(237, 61)
        Me.btnColumnFirst.Name = "btnColumnFirst"
        Me.btnColumnFirst.Size = New System.Drawing.Size(75, 23)
        Me.btnColumnFirst.TabIndex = 67
        Me.btnColumnFirst.Text = "||<"
        Me.btnColumnFirst.UseVisualStyleBackColor = True
        '
        'btnSectionFirst
        '
        Me.btnSectionFirst.Location = New System.Drawing.Point(237, 34)
        Me.btnSectionFirst.Name = "btnSectionFirst"
        Me.btnSectionFirst.Size = New System.Drawing.Size(75, 23)
        Me.btnSectionFirst.TabIndex = 66
        Me.btnSectionFirst.Text = "||<"
        Me.btnSectionFirst.UseVisualStyleBackColor = True
        '
        'btnColumnLast
        '
        Me.btnColumnLast.Location = New System.Drawing.Point(480, 61)
        Me.btnColumnLast.Name = "btnColumnLast"
        Me.btnColumnLast.Size = New System.Drawing.Size(75, 23)
        Me.btnColumnLast.TabIndex = 69
        Me.btnColumnLast.Text = ">||"
        Me.btnColumnLast.UseVisualStyleBackColor = True
        '
        'btnSectionLast
        '
        Me.btnSectionLast.Location = New System.Drawing.Point(480, 34)
        Me.btnSectionLast.Name = "btnSectionLast"
        Me.btnSectionLast.Size = New System.Drawing.Size(75, 23)
        Me.btnSectionLast.TabIndex = 68
        Me.btnSectionLast.Text = ">||"
        Me.btnSectionLast.UseVisualStyleBackColor = True
        '
        'lblSectionVColumn
        '
        Me.lblSectionVColumn.AutoSize = True
        Me.lblSectionVColumn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSectionVColumn.Location = New System.Drawing.Point(14, 105)
        Me.lblSectionVColumn.Name = "lblSectionVColumn"
        Me.lblSectionVColumn.Size = New System.Drawing.Size(56, 16)
        Me.lblSectionVColumn.TabIndex = 70
        Me.lblSectionVColumn.Text = "Section"
        '
        'lblSectionVColumn2
        '
        Me.lblSectionVColumn2.AutoSize = True
        Me.lblSectionVColumn2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSectionVColumn2.Location = New System.Drawing.Point(816, 105)
        Me.lblSectionVColumn2.Name = "lblSectionVColumn2"
        Me.lblSectionVColumn2.Size = New System.Drawing.Size(57, 16)
        Me.lblSectionVColumn2.TabIndex = 71
        Me.lblSectionVColumn2.Text = "Column"
        '
        'dgvStatuses
        '
        Me.dgvStatuses.AllowDrop = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvStatuses.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvStatuses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvStatuses.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvStatuses.Location = New System.Drawing.Point(132, 20)
        Me.dgvStatuses.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvStatuses.MultiSelect = False
        Me.dgvStatuses.Name = "dgvStatuses"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvStatuses.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvStatuses.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvStatuses.Size = New System.Drawing.Size(642, 137)
        Me.dgvStatuses.TabIndex = 72
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(31, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(97, 16)
        Me.Label13.TabIndex = 73
        Me.Label13.Text = "Control States"
        '
        'gbStatus
        '
        Me.gbStatus.Controls.Add(Me.btnMoveDown)
        Me.gbStatus.Controls.Add(Me.gbStatusRegisters)
        Me.gbStatus.Controls.Add(Me.btnMoveUp)
        Me.gbStatus.Controls.Add(Me.dgvStatuses)
        Me.gbStatus.Controls.Add(Me.Label13)
        Me.gbStatus.Controls.Add(Me.cboStatusType)
        Me.gbStatus.Controls.Add(Me.lblStatusType)
        Me.gbStatus.Location = New System.Drawing.Point(827, 3)
        Me.gbStatus.Name = "gbStatus"
        Me.gbStatus.Size = New System.Drawing.Size(1332, 746)
        Me.gbStatus.TabIndex = 74
        Me.gbStatus.TabStop = False
        Me.gbStatus.Text = "Status Information"
        Me.gbStatus.Visible = False
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Location = New System.Drawing.Point(21, 87)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(107, 23)
        Me.btnMoveDown.TabIndex = 75
        Me.btnMoveDown.Text = "Move State Down"
        Me.btnMoveDown.UseVisualStyleBackColor = True
        '
        'gbStatusRegisters
        '
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister30)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister30)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister29)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister28)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister27)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister29)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister28)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister27)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister26)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister26)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister25)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister25)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister24)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister23)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister22)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister24)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister23)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister22)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister21)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister21)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister20)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister20)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister19)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister18)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister17)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister19)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister18)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister17)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister16)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister15)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister14)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister13)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister12)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister16)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister15)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister14)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister13)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister12)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister11)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister11)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister10)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister10)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister9)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister9)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister8)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister7)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister6)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister5)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister4)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister8)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister7)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister6)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister5)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister4)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister3)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister3)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister2)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister2)
        Me.gbStatusRegisters.Controls.Add(Me.txtRegister1)
        Me.gbStatusRegisters.Controls.Add(Me.lblRegister1)
        Me.gbStatusRegisters.Location = New System.Drawing.Point(34, 223)
        Me.gbStatusRegisters.Name = "gbStatusRegisters"
        Me.gbStatusRegisters.Size = New System.Drawing.Size(988, 445)
        Me.gbStatusRegisters.TabIndex = 70
        Me.gbStatusRegisters.TabStop = False
        Me.gbStatusRegisters.Text = "Status Registers"
        '
        'txtRegister30
        '
        Me.txtRegister30.AllowDrop = True
        Me.txtRegister30.Location = New System.Drawing.Point(764, 392)
        Me.txtRegister30.Name = "txtRegister30"
        Me.txtRegister30.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister30.TabIndex = 91
        '
        'lblRegister30
        '
        Me.lblRegister30.AutoSize = True
        Me.lblRegister30.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister30.Location = New System.Drawing.Point(581, 393)
        Me.lblRegister30.Name = "lblRegister30"
        Me.lblRegister30.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister30.TabIndex = 90
        Me.lblRegister30.Text = "Overtemp Fault"
        '
        'txtRegister29
        '
        Me.txtRegister29.AllowDrop = True
        Me.txtRegister29.Location = New System.Drawing.Point(764, 366)
        Me.txtRegister29.Name = "txtRegister29"
        Me.txtRegister29.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister29.TabIndex = 89
        '
        'txtRegister28
        '
        Me.txtRegister28.AllowDrop = True
        Me.txtRegister28.Location = New System.Drawing.Point(764, 340)
        Me.txtRegister28.Name = "txtRegister28"
        Me.txtRegister28.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister28.TabIndex = 88
        '
        'txtRegister27
        '
        Me.txtRegister27.AllowDrop = True
        Me.txtRegister27.Location = New System.Drawing.Point(764, 314)
        Me.txtRegister27.Name = "txtRegister27"
        Me.txtRegister27.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister27.TabIndex = 87
        '
        'lblRegister29
        '
        Me.lblRegister29.AutoSize = True
        Me.lblRegister29.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister29.Location = New System.Drawing.Point(581, 367)
        Me.lblRegister29.Name = "lblRegister29"
        Me.lblRegister29.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister29.TabIndex = 86
        Me.lblRegister29.Text = "Overtemp Fault"
        '
        'lblRegister28
        '
        Me.lblRegister28.AutoSize = True
        Me.lblRegister28.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister28.Location = New System.Drawing.Point(581, 341)
        Me.lblRegister28.Name = "lblRegister28"
        Me.lblRegister28.Size = New System.Drawing.Size(94, 16)
        Me.lblRegister28.TabIndex = 85
        Me.lblRegister28.Text = "AC Loss Fault"
        '
        'lblRegister27
        '
        Me.lblRegister27.AutoSize = True
        Me.lblRegister27.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister27.Location = New System.Drawing.Point(581, 315)
        Me.lblRegister27.Name = "lblRegister27"
        Me.lblRegister27.Size = New System.Drawing.Size(120, 16)
        Me.lblRegister27.TabIndex = 84
        Me.lblRegister27.Text = "M Contactor Fault"
        '
        'txtRegister26
        '
        Me.txtRegister26.AllowDrop = True
        Me.txtRegister26.Location = New System.Drawing.Point(764, 288)
        Me.txtRegister26.Name = "txtRegister26"
        Me.txtRegister26.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister26.TabIndex = 83
        '
        'lblRegister26
        '
        Me.lblRegister26.AutoSize = True
        Me.lblRegister26.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister26.Location = New System.Drawing.Point(581, 289)
        Me.lblRegister26.Name = "lblRegister26"
        Me.lblRegister26.Size = New System.Drawing.Size(100, 16)
        Me.lblRegister26.TabIndex = 82
        Me.lblRegister26.Text = "Bad SCR Fault"
        '
        'txtRegister25
        '
        Me.txtRegister25.AllowDrop = True
        Me.txtRegister25.Location = New System.Drawing.Point(764, 262)
        Me.txtRegister25.Name = "txtRegister25"
        Me.txtRegister25.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister25.TabIndex = 81
        '
        'lblRegister25
        '
        Me.lblRegister25.AutoSize = True
        Me.lblRegister25.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister25.Location = New System.Drawing.Point(581, 263)
        Me.lblRegister25.Name = "lblRegister25"
        Me.lblRegister25.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister25.TabIndex = 80
        Me.lblRegister25.Text = "Overtemp Fault"
        '
        'txtRegister24
        '
        Me.txtRegister24.AllowDrop = True
        Me.txtRegister24.Location = New System.Drawing.Point(764, 236)
        Me.txtRegister24.Name = "txtRegister24"
        Me.txtRegister24.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister24.TabIndex = 79
        '
        'txtRegister23
        '
        Me.txtRegister23.AllowDrop = True
        Me.txtRegister23.Location = New System.Drawing.Point(764, 210)
        Me.txtRegister23.Name = "txtRegister23"
        Me.txtRegister23.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister23.TabIndex = 78
        '
        'txtRegister22
        '
        Me.txtRegister22.AllowDrop = True
        Me.txtRegister22.Location = New System.Drawing.Point(764, 184)
        Me.txtRegister22.Name = "txtRegister22"
        Me.txtRegister22.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister22.TabIndex = 77
        '
        'lblRegister24
        '
        Me.lblRegister24.AutoSize = True
        Me.lblRegister24.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister24.Location = New System.Drawing.Point(581, 237)
        Me.lblRegister24.Name = "lblRegister24"
        Me.lblRegister24.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister24.TabIndex = 76
        Me.lblRegister24.Text = "Overtemp Fault"
        '
        'lblRegister23
        '
        Me.lblRegister23.AutoSize = True
        Me.lblRegister23.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister23.Location = New System.Drawing.Point(581, 211)
        Me.lblRegister23.Name = "lblRegister23"
        Me.lblRegister23.Size = New System.Drawing.Size(94, 16)
        Me.lblRegister23.TabIndex = 75
        Me.lblRegister23.Text = "AC Loss Fault"
        '
        'lblRegister22
        '
        Me.lblRegister22.AutoSize = True
        Me.lblRegister22.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister22.Location = New System.Drawing.Point(581, 185)
        Me.lblRegister22.Name = "lblRegister22"
        Me.lblRegister22.Size = New System.Drawing.Size(120, 16)
        Me.lblRegister22.TabIndex = 74
        Me.lblRegister22.Text = "M Contactor Fault"
        '
        'txtRegister21
        '
        Me.txtRegister21.AllowDrop = True
        Me.txtRegister21.Location = New System.Drawing.Point(764, 158)
        Me.txtRegister21.Name = "txtRegister21"
        Me.txtRegister21.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister21.TabIndex = 73
        '
        'lblRegister21
        '
        Me.lblRegister21.AutoSize = True
        Me.lblRegister21.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister21.Location = New System.Drawing.Point(581, 159)
        Me.lblRegister21.Name = "lblRegister21"
        Me.lblRegister21.Size = New System.Drawing.Size(100, 16)
        Me.lblRegister21.TabIndex = 72
        Me.lblRegister21.Text = "Bad SCR Fault"
        '
        'txtRegister20
        '
        Me.txtRegister20.AllowDrop = True
        Me.txtRegister20.Location = New System.Drawing.Point(764, 132)
        Me.txtRegister20.Name = "txtRegister20"
        Me.txtRegister20.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister20.TabIndex = 71
        '
        'lblRegister20
        '
        Me.lblRegister20.AutoSize = True
        Me.lblRegister20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister20.Location = New System.Drawing.Point(581, 133)
        Me.lblRegister20.Name = "lblRegister20"
        Me.lblRegister20.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister20.TabIndex = 70
        Me.lblRegister20.Text = "Overtemp Fault"
        '
        'txtRegister19
        '
        Me.txtRegister19.AllowDrop = True
        Me.txtRegister19.Location = New System.Drawing.Point(764, 106)
        Me.txtRegister19.Name = "txtRegister19"
        Me.txtRegister19.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister19.TabIndex = 69
        '
        'txtRegister18
        '
        Me.txtRegister18.AllowDrop = True
        Me.txtRegister18.Location = New System.Drawing.Point(764, 80)
        Me.txtRegister18.Name = "txtRegister18"
        Me.txtRegister18.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister18.TabIndex = 68
        '
        'txtRegister17
        '
        Me.txtRegister17.AllowDrop = True
        Me.txtRegister17.Location = New System.Drawing.Point(764, 54)
        Me.txtRegister17.Name = "txtRegister17"
        Me.txtRegister17.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister17.TabIndex = 67
        '
        'lblRegister19
        '
        Me.lblRegister19.AutoSize = True
        Me.lblRegister19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister19.Location = New System.Drawing.Point(581, 107)
        Me.lblRegister19.Name = "lblRegister19"
        Me.lblRegister19.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister19.TabIndex = 66
        Me.lblRegister19.Text = "Overtemp Fault"
        '
        'lblRegister18
        '
        Me.lblRegister18.AutoSize = True
        Me.lblRegister18.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister18.Location = New System.Drawing.Point(581, 81)
        Me.lblRegister18.Name = "lblRegister18"
        Me.lblRegister18.Size = New System.Drawing.Size(94, 16)
        Me.lblRegister18.TabIndex = 65
        Me.lblRegister18.Text = "AC Loss Fault"
        '
        'lblRegister17
        '
        Me.lblRegister17.AutoSize = True
        Me.lblRegister17.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister17.Location = New System.Drawing.Point(581, 55)
        Me.lblRegister17.Name = "lblRegister17"
        Me.lblRegister17.Size = New System.Drawing.Size(120, 16)
        Me.lblRegister17.TabIndex = 64
        Me.lblRegister17.Text = "M Contactor Fault"
        '
        'txtRegister16
        '
        Me.txtRegister16.AllowDrop = True
        Me.txtRegister16.Location = New System.Drawing.Point(764, 28)
        Me.txtRegister16.Name = "txtRegister16"
        Me.txtRegister16.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister16.TabIndex = 63
        '
        'txtRegister15
        '
        Me.txtRegister15.AllowDrop = True
        Me.txtRegister15.Location = New System.Drawing.Point(201, 392)
        Me.txtRegister15.Name = "txtRegister15"
        Me.txtRegister15.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister15.TabIndex = 62
        '
        'txtRegister14
        '
        Me.txtRegister14.AllowDrop = True
        Me.txtRegister14.Location = New System.Drawing.Point(201, 366)
        Me.txtRegister14.Name = "txtRegister14"
        Me.txtRegister14.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister14.TabIndex = 61
        '
        'txtRegister13
        '
        Me.txtRegister13.AllowDrop = True
        Me.txtRegister13.Location = New System.Drawing.Point(201, 340)
        Me.txtRegister13.Name = "txtRegister13"
        Me.txtRegister13.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister13.TabIndex = 60
        '
        'txtRegister12
        '
        Me.txtRegister12.AllowDrop = True
        Me.txtRegister12.Location = New System.Drawing.Point(201, 314)
        Me.txtRegister12.Name = "txtRegister12"
        Me.txtRegister12.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister12.TabIndex = 59
        '
        'lblRegister16
        '
        Me.lblRegister16.AutoSize = True
        Me.lblRegister16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister16.Location = New System.Drawing.Point(581, 29)
        Me.lblRegister16.Name = "lblRegister16"
        Me.lblRegister16.Size = New System.Drawing.Size(100, 16)
        Me.lblRegister16.TabIndex = 58
        Me.lblRegister16.Text = "Bad SCR Fault"
        '
        'lblRegister15
        '
        Me.lblRegister15.AutoSize = True
        Me.lblRegister15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister15.Location = New System.Drawing.Point(18, 393)
        Me.lblRegister15.Name = "lblRegister15"
        Me.lblRegister15.Size = New System.Drawing.Size(92, 16)
        Me.lblRegister15.TabIndex = 57
        Me.lblRegister15.Text = "PM Fan Fault"
        '
        'lblRegister14
        '
        Me.lblRegister14.AutoSize = True
        Me.lblRegister14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister14.Location = New System.Drawing.Point(18, 367)
        Me.lblRegister14.Name = "lblRegister14"
        Me.lblRegister14.Size = New System.Drawing.Size(100, 16)
        Me.lblRegister14.TabIndex = 56
        Me.lblRegister14.Text = "Inverting Fault"
        '
        'lblRegister13
        '
        Me.lblRegister13.AutoSize = True
        Me.lblRegister13.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister13.Location = New System.Drawing.Point(18, 341)
        Me.lblRegister13.Name = "lblRegister13"
        Me.lblRegister13.Size = New System.Drawing.Size(72, 16)
        Me.lblRegister13.TabIndex = 55
        Me.lblRegister13.Text = "Field Loss"
        '
        'lblRegister12
        '
        Me.lblRegister12.AutoSize = True
        Me.lblRegister12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister12.Location = New System.Drawing.Point(18, 315)
        Me.lblRegister12.Name = "lblRegister12"
        Me.lblRegister12.Size = New System.Drawing.Size(104, 16)
        Me.lblRegister12.TabIndex = 54
        Me.lblRegister12.Text = "Phase Rotation"
        '
        'txtRegister11
        '
        Me.txtRegister11.AllowDrop = True
        Me.txtRegister11.Location = New System.Drawing.Point(201, 288)
        Me.txtRegister11.Name = "txtRegister11"
        Me.txtRegister11.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister11.TabIndex = 53
        '
        'lblRegister11
        '
        Me.lblRegister11.AutoSize = True
        Me.lblRegister11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister11.Location = New System.Drawing.Point(18, 289)
        Me.lblRegister11.Name = "lblRegister11"
        Me.lblRegister11.Size = New System.Drawing.Size(90, 16)
        Me.lblRegister11.TabIndex = 52
        Me.lblRegister11.Text = "PM Overload"
        '
        'txtRegister10
        '
        Me.txtRegister10.AllowDrop = True
        Me.txtRegister10.Location = New System.Drawing.Point(200, 262)
        Me.txtRegister10.Name = "txtRegister10"
        Me.txtRegister10.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister10.TabIndex = 51
        '
        'lblRegister10
        '
        Me.lblRegister10.AutoSize = True
        Me.lblRegister10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister10.Location = New System.Drawing.Point(18, 263)
        Me.lblRegister10.Name = "lblRegister10"
        Me.lblRegister10.Size = New System.Drawing.Size(105, 16)
        Me.lblRegister10.TabIndex = 50
        Me.lblRegister10.Text = "Network Comm"
        '
        'txtRegister9
        '
        Me.txtRegister9.AllowDrop = True
        Me.txtRegister9.Location = New System.Drawing.Point(200, 236)
        Me.txtRegister9.Name = "txtRegister9"
        Me.txtRegister9.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister9.TabIndex = 49
        '
        'lblRegister9
        '
        Me.lblRegister9.AutoSize = True
        Me.lblRegister9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister9.Location = New System.Drawing.Point(17, 237)
        Me.lblRegister9.Name = "lblRegister9"
        Me.lblRegister9.Size = New System.Drawing.Size(67, 16)
        Me.lblRegister9.TabIndex = 48
        Me.lblRegister9.Text = "IOC Fault"
        '
        'txtRegister8
        '
        Me.txtRegister8.AllowDrop = True
        Me.txtRegister8.Location = New System.Drawing.Point(200, 210)
        Me.txtRegister8.Name = "txtRegister8"
        Me.txtRegister8.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister8.TabIndex = 47
        '
        'txtRegister7
        '
        Me.txtRegister7.AllowDrop = True
        Me.txtRegister7.Location = New System.Drawing.Point(200, 184)
        Me.txtRegister7.Name = "txtRegister7"
        Me.txtRegister7.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister7.TabIndex = 46
        '
        'txtRegister6
        '
        Me.txtRegister6.AllowDrop = True
        Me.txtRegister6.Location = New System.Drawing.Point(200, 158)
        Me.txtRegister6.Name = "txtRegister6"
        Me.txtRegister6.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister6.TabIndex = 45
        '
        'txtRegister5
        '
        Me.txtRegister5.AllowDrop = True
        Me.txtRegister5.Location = New System.Drawing.Point(200, 132)
        Me.txtRegister5.Name = "txtRegister5"
        Me.txtRegister5.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister5.TabIndex = 44
        '
        'txtRegister4
        '
        Me.txtRegister4.AllowDrop = True
        Me.txtRegister4.Location = New System.Drawing.Point(200, 106)
        Me.txtRegister4.Name = "txtRegister4"
        Me.txtRegister4.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister4.TabIndex = 43
        '
        'lblRegister8
        '
        Me.lblRegister8.AutoSize = True
        Me.lblRegister8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister8.Location = New System.Drawing.Point(17, 211)
        Me.lblRegister8.Name = "lblRegister8"
        Me.lblRegister8.Size = New System.Drawing.Size(71, 16)
        Me.lblRegister8.TabIndex = 42
        Me.lblRegister8.Text = "Sync Loss"
        '
        'lblRegister7
        '
        Me.lblRegister7.AutoSize = True
        Me.lblRegister7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister7.Location = New System.Drawing.Point(18, 185)
        Me.lblRegister7.Name = "lblRegister7"
        Me.lblRegister7.Size = New System.Drawing.Size(112, 16)
        Me.lblRegister7.TabIndex = 41
        Me.lblRegister7.Text = "Overspeed Fault"
        '
        'lblRegister6
        '
        Me.lblRegister6.AutoSize = True
        Me.lblRegister6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister6.Location = New System.Drawing.Point(17, 159)
        Me.lblRegister6.Name = "lblRegister6"
        Me.lblRegister6.Size = New System.Drawing.Size(95, 16)
        Me.lblRegister6.TabIndex = 40
        Me.lblRegister6.Text = "Resolver Loss"
        '
        'lblRegister5
        '
        Me.lblRegister5.AutoSize = True
        Me.lblRegister5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister5.Location = New System.Drawing.Point(17, 133)
        Me.lblRegister5.Name = "lblRegister5"
        Me.lblRegister5.Size = New System.Drawing.Size(133, 16)
        Me.lblRegister5.TabIndex = 39
        Me.lblRegister5.Text = "Current Limit Alarm"
        '
        'lblRegister4
        '
        Me.lblRegister4.AutoSize = True
        Me.lblRegister4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister4.Location = New System.Drawing.Point(17, 107)
        Me.lblRegister4.Name = "lblRegister4"
        Me.lblRegister4.Size = New System.Drawing.Size(112, 16)
        Me.lblRegister4.TabIndex = 38
        Me.lblRegister4.Text = "Overtemp Alarm"
        '
        'txtRegister3
        '
        Me.txtRegister3.AllowDrop = True
        Me.txtRegister3.Location = New System.Drawing.Point(200, 80)
        Me.txtRegister3.Name = "txtRegister3"
        Me.txtRegister3.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister3.TabIndex = 37
        '
        'lblRegister3
        '
        Me.lblRegister3.AutoSize = True
        Me.lblRegister3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister3.Location = New System.Drawing.Point(17, 81)
        Me.lblRegister3.Name = "lblRegister3"
        Me.lblRegister3.Size = New System.Drawing.Size(87, 16)
        Me.lblRegister3.TabIndex = 36
        Me.lblRegister3.Text = "Fuse Failure"
        '
        'txtRegister2
        '
        Me.txtRegister2.AllowDrop = True
        Me.txtRegister2.Location = New System.Drawing.Point(200, 54)
        Me.txtRegister2.Name = "txtRegister2"
        Me.txtRegister2.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister2.TabIndex = 35
        '
        'lblRegister2
        '
        Me.lblRegister2.AutoSize = True
        Me.lblRegister2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister2.Location = New System.Drawing.Point(17, 55)
        Me.lblRegister2.Name = "lblRegister2"
        Me.lblRegister2.Size = New System.Drawing.Size(106, 16)
        Me.lblRegister2.TabIndex = 34
        Me.lblRegister2.Text = "SCR Imbalance"
        '
        'txtRegister1
        '
        Me.txtRegister1.AllowDrop = True
        Me.txtRegister1.Location = New System.Drawing.Point(200, 28)
        Me.txtRegister1.Name = "txtRegister1"
        Me.txtRegister1.Size = New System.Drawing.Size(333, 20)
        Me.txtRegister1.TabIndex = 33
        '
        'lblRegister1
        '
        Me.lblRegister1.AutoSize = True
        Me.lblRegister1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegister1.Location = New System.Drawing.Point(18, 29)
        Me.lblRegister1.Name = "lblRegister1"
        Me.lblRegister1.Size = New System.Drawing.Size(87, 16)
        Me.lblRegister1.TabIndex = 32
        Me.lblRegister1.Text = "Load > 100%"
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Location = New System.Drawing.Point(20, 58)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(107, 23)
        Me.btnMoveUp.TabIndex = 74
        Me.btnMoveUp.Text = "Move State Up"
        Me.btnMoveUp.UseVisualStyleBackColor = True
        '
        'gbSectionalControl
        '
        Me.gbSectionalControl.Controls.Add(Me.btnMoveSCStateDown)
        Me.gbSectionalControl.Controls.Add(Me.btnMoveSCStateUp)
        Me.gbSectionalControl.Controls.Add(Me.txtSCFormatString)
        Me.gbSectionalControl.Controls.Add(Me.Label40)
        Me.gbSectionalControl.Controls.Add(Me.txtSCUnits)
        Me.gbSectionalControl.Controls.Add(Me.Label41)
        Me.gbSectionalControl.Controls.Add(Me.txtSCSetpointFeedback)
        Me.gbSectionalControl.Controls.Add(Me.Label39)
        Me.gbSectionalControl.Controls.Add(Me.txtSCPushbuttonVariable4)
        Me.gbSectionalControl.Controls.Add(Me.txtSCPushbuttonVariable3)
        Me.gbSectionalControl.Controls.Add(Me.txtSCPushbuttonVariable2)
        Me.gbSectionalControl.Controls.Add(Me.txtSCPushbuttonVariable1)
        Me.gbSectionalControl.Controls.Add(Me.Label38)
        Me.gbSectionalControl.Controls.Add(Me.lblFeedbackStates)
        Me.gbSectionalControl.Controls.Add(Me.txtSCPushbuttonVariable0)
        Me.gbSectionalControl.Controls.Add(Me.Label37)
        Me.gbSectionalControl.Controls.Add(Me.Label36)
        Me.gbSectionalControl.Controls.Add(Me.Label35)
        Me.gbSectionalControl.Controls.Add(Me.cboSCControlPbs)
        Me.gbSectionalControl.Controls.Add(Me.dgvSCFeedbacks)
        Me.gbSectionalControl.Controls.Add(Me.Label34)
        Me.gbSectionalControl.Controls.Add(Me.cboSCControlType)
        Me.gbSectionalControl.Controls.Add(Me.txtSCDecrease)
        Me.gbSectionalControl.Controls.Add(Me.Label32)
        Me.gbSectionalControl.Controls.Add(Me.txtSCIncrease)
        Me.gbSectionalControl.Controls.Add(Me.Label33)
        Me.gbSectionalControl.Controls.Add(Me.txtSCFeedbackVariable)
        Me.gbSectionalControl.Controls.Add(Me.Label30)
        Me.gbSectionalControl.Controls.Add(Me.txtSCMax)
        Me.gbSectionalControl.Controls.Add(Me.Label31)
        Me.gbSectionalControl.Controls.Add(Me.txtSCMin)
        Me.gbSectionalControl.Controls.Add(Me.Label28)
        Me.gbSectionalControl.Controls.Add(Me.txtSCDownloadBit)
        Me.gbSectionalControl.Controls.Add(Me.Label29)
        Me.gbSectionalControl.Controls.Add(Me.txtSCSetpoint)
        Me.gbSectionalControl.Controls.Add(Me.Label20)
        Me.gbSectionalControl.Controls.Add(Me.txtSCGroupName)
        Me.gbSectionalControl.Controls.Add(Me.Label19)
        Me.gbSectionalControl.Location = New System.Drawing.Point(644, 528)
        Me.gbSectionalControl.Name = "gbSectionalControl"
        Me.gbSectionalControl.Size = New System.Drawing.Size(1061, 365)
        Me.gbSectionalControl.TabIndex = 83
        Me.gbSectionalControl.TabStop = False
        Me.gbSectionalControl.Text = "Sectional Control"
        Me.gbSectionalControl.Visible = False
        '
        'btnMoveSCStateDown
        '
        Me.btnMoveSCStateDown.Location = New System.Drawing.Point(598, 153)
        Me.btnMoveSCStateDown.Name = "btnMoveSCStateDown"
        Me.btnMoveSCStateDown.Size = New System.Drawing.Size(107, 23)
        Me.btnMoveSCStateDown.TabIndex = 92
        Me.btnMoveSCStateDown.Text = "Move State Down"
        Me.btnMoveSCStateDown.UseVisualStyleBackColor = True
        '
        'btnMoveSCStateUp
        '
        Me.btnMoveSCStateUp.Location = New System.Drawing.Point(597, 124)
        Me.btnMoveSCStateUp.Name = "btnMoveSCStateUp"
        Me.btnMoveSCStateUp.Size = New System.Drawing.Size(107, 23)
        Me.btnMoveSCStateUp.TabIndex = 91
        Me.btnMoveSCStateUp.Text = "Move State Up"
        Me.btnMoveSCStateUp.UseVisualStyleBackColor = True
        '
        'txtSCFormatString
        '
        Me.txtSCFormatString.Location = New System.Drawing.Point(183, 332)
        Me.txtSCFormatString.Name = "txtSCFormatString"
        Me.txtSCFormatString.Size = New System.Drawing.Size(162, 20)
        Me.txtSCFormatString.TabIndex = 90
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(6, 336)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(162, 16)
        Me.Label40.TabIndex = 88
        Me.Label40.Text = "Format String (Override)"
        '
        'txtSCUnits
        '
        Me.txtSCUnits.Location = New System.Drawing.Point(183, 306)
        Me.txtSCUnits.Name = "txtSCUnits"
        Me.txtSCUnits.Size = New System.Drawing.Size(162, 20)
        Me.txtSCUnits.TabIndex = 89
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(6, 310)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(106, 16)
        Me.Label41.TabIndex = 87
        Me.Label41.Text = "Units (Override)"
        '
        'txtSCSetpointFeedback
        '
        Me.txtSCSetpointFeedback.Location = New System.Drawing.Point(183, 123)
        Me.txtSCSetpointFeedback.Name = "txtSCSetpointFeedback"
        Me.txtSCSetpointFeedback.Size = New System.Drawing.Size(383, 20)
        Me.txtSCSetpointFeedback.TabIndex = 86
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(6, 127)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(127, 16)
        Me.Label39.TabIndex = 85
        Me.Label39.Text = "Setpoint Feedback"
        '
        'txtSCPushbuttonVariable4
        '
        Me.txtSCPushbuttonVariable4.Location = New System.Drawing.Point(769, 73)
        Me.txtSCPushbuttonVariable4.Name = "txtSCPushbuttonVariable4"
        Me.txtSCPushbuttonVariable4.Size = New System.Drawing.Size(162, 20)
        Me.txtSCPushbuttonVariable4.TabIndex = 84
        '
        'txtSCPushbuttonVariable3
        '
        Me.txtSCPushbuttonVariable3.Location = New System.Drawing.Point(769, 73)
        Me.txtSCPushbuttonVariable3.Name = "txtSCPushbuttonVariable3"
        Me.txtSCPushbuttonVariable3.Size = New System.Drawing.Size(162, 20)
        Me.txtSCPushbuttonVariable3.TabIndex = 83
        '
        'txtSCPushbuttonVariable2
        '
        Me.txtSCPushbuttonVariable2.Location = New System.Drawing.Point(769, 73)
        Me.txtSCPushbuttonVariable2.Name = "txtSCPushbuttonVariable2"
        Me.txtSCPushbuttonVariable2.Size = New System.Drawing.Size(162, 20)
        Me.txtSCPushbuttonVariable2.TabIndex = 82
        '
        'txtSCPushbuttonVariable1
        '
        Me.txtSCPushbuttonVariable1.Location = New System.Drawing.Point(769, 73)
        Me.txtSCPushbuttonVariable1.Name = "txtSCPushbuttonVariable1"
        Me.txtSCPushbuttonVariable1.Size = New System.Drawing.Size(162, 20)
        Me.txtSCPushbuttonVariable1.TabIndex = 81
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(950, 75)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(101, 16)
        Me.Label38.TabIndex = 80
        Me.Label38.Text = "<-- 5 textboxes"
        Me.Label38.Visible = False
        '
        'lblFeedbackStates
        '
        Me.lblFeedbackStates.AutoSize = True
        Me.lblFeedbackStates.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFeedbackStates.Location = New System.Drawing.Point(591, 100)
        Me.lblFeedbackStates.Name = "lblFeedbackStates"
        Me.lblFeedbackStates.Size = New System.Drawing.Size(113, 16)
        Me.lblFeedbackStates.TabIndex = 79
        Me.lblFeedbackStates.Text = "Feedback States"
        '
        'txtSCPushbuttonVariable0
        '
        Me.txtSCPushbuttonVariable0.Location = New System.Drawing.Point(769, 73)
        Me.txtSCPushbuttonVariable0.Name = "txtSCPushbuttonVariable0"
        Me.txtSCPushbuttonVariable0.Size = New System.Drawing.Size(162, 20)
        Me.txtSCPushbuttonVariable0.TabIndex = 78
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(591, 74)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(136, 16)
        Me.Label37.TabIndex = 77
        Me.Label37.Text = "Pushbutton Variable"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(586, 22)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(82, 16)
        Me.Label36.TabIndex = 76
        Me.Label36.Text = "Control PBs"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(6, 23)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(59, 16)
        Me.Label35.TabIndex = 75
        Me.Label35.Text = "General"
        '
        'cboSCControlPbs
        '
        Me.cboSCControlPbs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSCControlPbs.FormattingEnabled = True
        Me.cboSCControlPbs.Items.AddRange(New Object() {"Pushbutton #1", "Pushbutton #2", "Pushbutton #3", "Pushbutton #4", "Pushbutton #5"})
        Me.cboSCControlPbs.Location = New System.Drawing.Point(589, 44)
        Me.cboSCControlPbs.Name = "cboSCControlPbs"
        Me.cboSCControlPbs.Size = New System.Drawing.Size(162, 21)
        Me.cboSCControlPbs.TabIndex = 74
        '
        'dgvSCFeedbacks
        '
        Me.dgvSCFeedbacks.AllowDrop = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSCFeedbacks.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvSCFeedbacks.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvSCFeedbacks.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvSCFeedbacks.Location = New System.Drawing.Point(710, 124)
        Me.dgvSCFeedbacks.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvSCFeedbacks.MultiSelect = False
        Me.dgvSCFeedbacks.Name = "dgvSCFeedbacks"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSCFeedbacks.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvSCFeedbacks.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSCFeedbacks.Size = New System.Drawing.Size(329, 147)
        Me.dgvSCFeedbacks.TabIndex = 73
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(6, 232)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(88, 16)
        Me.Label34.TabIndex = 59
        Me.Label34.Text = "Control Type"
        '
        'cboSCControlType
        '
        Me.cboSCControlType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSCControlType.FormattingEnabled = True
        Me.cboSCControlType.Location = New System.Drawing.Point(183, 227)
        Me.cboSCControlType.Name = "cboSCControlType"
        Me.cboSCControlType.Size = New System.Drawing.Size(162, 21)
        Me.cboSCControlType.TabIndex = 58
        '
        'txtSCDecrease
        '
        Me.txtSCDecrease.Location = New System.Drawing.Point(183, 280)
        Me.txtSCDecrease.Name = "txtSCDecrease"
        Me.txtSCDecrease.Size = New System.Drawing.Size(382, 20)
        Me.txtSCDecrease.TabIndex = 57
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(6, 284)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(163, 16)
        Me.Label32.TabIndex = 56
        Me.Label32.Text = "Decrease Pushbutton Bit"
        '
        'txtSCIncrease
        '
        Me.txtSCIncrease.Location = New System.Drawing.Point(183, 254)
        Me.txtSCIncrease.Name = "txtSCIncrease"
        Me.txtSCIncrease.Size = New System.Drawing.Size(382, 20)
        Me.txtSCIncrease.TabIndex = 55
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(6, 258)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(158, 16)
        Me.Label33.TabIndex = 54
        Me.Label33.Text = "Increase Pushbutton Bit"
        '
        'txtSCFeedbackVariable
        '
        Me.txtSCFeedbackVariable.Location = New System.Drawing.Point(183, 201)
        Me.txtSCFeedbackVariable.Name = "txtSCFeedbackVariable"
        Me.txtSCFeedbackVariable.Size = New System.Drawing.Size(382, 20)
        Me.txtSCFeedbackVariable.TabIndex = 53
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(6, 205)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(114, 16)
        Me.Label30.TabIndex = 52
        Me.Label30.Text = "Actual Feedback"
        '
        'txtSCMax
        '
        Me.txtSCMax.Location = New System.Drawing.Point(183, 175)
        Me.txtSCMax.Name = "txtSCMax"
        Me.txtSCMax.Size = New System.Drawing.Size(162, 20)
        Me.txtSCMax.TabIndex = 51
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(6, 179)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(92, 16)
        Me.Label31.TabIndex = 50
        Me.Label31.Text = "Setpoint Max"
        '
        'txtSCMin
        '
        Me.txtSCMin.Location = New System.Drawing.Point(183, 149)
        Me.txtSCMin.Name = "txtSCMin"
        Me.txtSCMin.Size = New System.Drawing.Size(162, 20)
        Me.txtSCMin.TabIndex = 49
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(6, 153)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(88, 16)
        Me.Label28.TabIndex = 48
        Me.Label28.Text = "Setpoint Min"
        '
        'txtSCDownloadBit
        '
        Me.txtSCDownloadBit.Location = New System.Drawing.Point(183, 97)
        Me.txtSCDownloadBit.Name = "txtSCDownloadBit"
        Me.txtSCDownloadBit.Size = New System.Drawing.Size(383, 20)
        Me.txtSCDownloadBit.TabIndex = 47
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(6, 101)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(142, 16)
        Me.Label29.TabIndex = 46
        Me.Label29.Text = "Download Bit To PLC"
        '
        'txtSCSetpoint
        '
        Me.txtSCSetpoint.Location = New System.Drawing.Point(183, 71)
        Me.txtSCSetpoint.Name = "txtSCSetpoint"
        Me.txtSCSetpoint.Size = New System.Drawing.Size(383, 20)
        Me.txtSCSetpoint.TabIndex = 45
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(6, 75)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(158, 16)
        Me.Label20.TabIndex = 44
        Me.Label20.Text = "Value (Setpoint) To PLC"
        '
        'txtSCGroupName
        '
        Me.txtSCGroupName.Location = New System.Drawing.Point(183, 45)
        Me.txtSCGroupName.Name = "txtSCGroupName"
        Me.txtSCGroupName.Size = New System.Drawing.Size(162, 20)
        Me.txtSCGroupName.TabIndex = 43
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(6, 49)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(88, 16)
        Me.Label19.TabIndex = 42
        Me.Label19.Text = "Group Name"
        '
        'gbFeedback
        '
        Me.gbFeedback.Controls.Add(Me.chkBargraphEnabled)
        Me.gbFeedback.Controls.Add(Me.Label27)
        Me.gbFeedback.Controls.Add(Me.txtBargraphMin)
        Me.gbFeedback.Controls.Add(Me.Label26)
        Me.gbFeedback.Controls.Add(Me.txtBargraphMax)
        Me.gbFeedback.Controls.Add(Me.Label25)
        Me.gbFeedback.Controls.Add(Me.txtSetpointExpression)
        Me.gbFeedback.Controls.Add(Me.lblSetpointExpression)
        Me.gbFeedback.Controls.Add(Me.txtFormatString)
        Me.gbFeedback.Controls.Add(Me.Label23)
        Me.gbFeedback.Controls.Add(Me.txtUnits)
        Me.gbFeedback.Controls.Add(Me.Label22)
        Me.gbFeedback.Controls.Add(Me.txtExpression)
        Me.gbFeedback.Controls.Add(Me.Label21)
        Me.gbFeedback.Location = New System.Drawing.Point(14, 3)
        Me.gbFeedback.Name = "gbFeedback"
        Me.gbFeedback.Size = New System.Drawing.Size(618, 225)
        Me.gbFeedback.TabIndex = 75
        Me.gbFeedback.TabStop = False
        Me.gbFeedback.Text = "Feedback Information"
        Me.gbFeedback.Visible = False
        '
        'chkBargraphEnabled
        '
        Me.chkBargraphEnabled.AutoSize = True
        Me.chkBargraphEnabled.Location = New System.Drawing.Point(183, 49)
        Me.chkBargraphEnabled.Name = "chkBargraphEnabled"
        Me.chkBargraphEnabled.Size = New System.Drawing.Size(15, 14)
        Me.chkBargraphEnabled.TabIndex = 47
        Me.chkBargraphEnabled.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(6, 47)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(123, 16)
        Me.Label27.TabIndex = 46
        Me.Label27.Text = "Bargraph Enabled"
        '
        'txtBargraphMin
        '
        Me.txtBargraphMin.Location = New System.Drawing.Point(183, 72)
        Me.txtBargraphMin.Name = "txtBargraphMin"
        Me.txtBargraphMin.Size = New System.Drawing.Size(416, 20)
        Me.txtBargraphMin.TabIndex = 45
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(6, 76)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(31, 16)
        Me.Label26.TabIndex = 44
        Me.Label26.Text = "Min"
        '
        'txtBargraphMax
        '
        Me.txtBargraphMax.Location = New System.Drawing.Point(183, 98)
        Me.txtBargraphMax.Name = "txtBargraphMax"
        Me.txtBargraphMax.Size = New System.Drawing.Size(416, 20)
        Me.txtBargraphMax.TabIndex = 43
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(6, 102)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(35, 16)
        Me.Label25.TabIndex = 42
        Me.Label25.Text = "Max"
        '
        'txtSetpointExpression
        '
        Me.txtSetpointExpression.Location = New System.Drawing.Point(183, 124)
        Me.txtSetpointExpression.Name = "txtSetpointExpression"
        Me.txtSetpointExpression.Size = New System.Drawing.Size(416, 20)
        Me.txtSetpointExpression.TabIndex = 41
        '
        'lblSetpointExpression
        '
        Me.lblSetpointExpression.AutoSize = True
        Me.lblSetpointExpression.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetpointExpression.Location = New System.Drawing.Point(6, 128)
        Me.lblSetpointExpression.Name = "lblSetpointExpression"
        Me.lblSetpointExpression.Size = New System.Drawing.Size(167, 16)
        Me.lblSetpointExpression.TabIndex = 40
        Me.lblSetpointExpression.Text = "Bargraph Stpt. From PLC"
        '
        'txtFormatString
        '
        Me.txtFormatString.Location = New System.Drawing.Point(183, 176)
        Me.txtFormatString.Name = "txtFormatString"
        Me.txtFormatString.Size = New System.Drawing.Size(416, 20)
        Me.txtFormatString.TabIndex = 39
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(6, 180)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(162, 16)
        Me.Label23.TabIndex = 38
        Me.Label23.Text = "Format String (Override)"
        '
        'txtUnits
        '
        Me.txtUnits.Location = New System.Drawing.Point(183, 150)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.Size = New System.Drawing.Size(416, 20)
        Me.txtUnits.TabIndex = 37
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(6, 154)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(106, 16)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "Units (Override)"
        '
        'txtExpression
        '
        Me.txtExpression.Location = New System.Drawing.Point(183, 16)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(416, 20)
        Me.txtExpression.TabIndex = 35
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(6, 20)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(111, 16)
        Me.Label21.TabIndex = 34
        Me.Label21.Text = "Value From PLC"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(339, 105)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(91, 16)
        Me.Label24.TabIndex = 77
        Me.Label24.Text = "Column Type"
        '
        'cboColumnType
        '
        Me.cboColumnType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumnType.FormattingEnabled = True
        Me.cboColumnType.Location = New System.Drawing.Point(458, 104)
        Me.cboColumnType.Name = "cboColumnType"
        Me.cboColumnType.Size = New System.Drawing.Size(179, 21)
        Me.cboColumnType.TabIndex = 76
        '
        'btnCopy
        '
        Me.btnCopy.Location = New System.Drawing.Point(664, 34)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(96, 23)
        Me.btnCopy.TabIndex = 79
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'btnPaste
        '
        Me.btnPaste.Location = New System.Drawing.Point(664, 61)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(96, 23)
        Me.btnPaste.TabIndex = 78
        Me.btnPaste.Text = "Paste"
        Me.btnPaste.UseVisualStyleBackColor = True
        '
        'oBSStatuses
        '
        Me.oBSStatuses.AllowNew = True
        '
        'btnPasteStates
        '
        Me.btnPasteStates.Location = New System.Drawing.Point(766, 61)
        Me.btnPasteStates.Name = "btnPasteStates"
        Me.btnPasteStates.Size = New System.Drawing.Size(96, 23)
        Me.btnPasteStates.TabIndex = 80
        Me.btnPasteStates.Text = "Paste States"
        Me.btnPasteStates.UseVisualStyleBackColor = True
        '
        'btnPasteOther
        '
        Me.btnPasteOther.Location = New System.Drawing.Point(868, 61)
        Me.btnPasteOther.Name = "btnPasteOther"
        Me.btnPasteOther.Size = New System.Drawing.Size(96, 23)
        Me.btnPasteOther.TabIndex = 81
        Me.btnPasteOther.Text = "Paste Other"
        Me.btnPasteOther.UseVisualStyleBackColor = True
        '
        'gbSetpoint
        '
        Me.gbSetpoint.Controls.Add(Me.Label45)
        Me.gbSetpoint.Controls.Add(Me.cpBackgroundColor)
        Me.gbSetpoint.Controls.Add(Me.Label44)
        Me.gbSetpoint.Controls.Add(Me.cpForegroundColor)
        Me.gbSetpoint.Controls.Add(Me.chkDatabaseStorageEnabled)
        Me.gbSetpoint.Controls.Add(Me.Label43)
        Me.gbSetpoint.Controls.Add(Me.txtControllerValue)
        Me.gbSetpoint.Controls.Add(Me.Label42)
        Me.gbSetpoint.Controls.Add(Me.txtSmallIncrement)
        Me.gbSetpoint.Controls.Add(Me.Label4)
        Me.gbSetpoint.Controls.Add(Me.txtLargeIncrement)
        Me.gbSetpoint.Controls.Add(Me.Label14)
        Me.gbSetpoint.Controls.Add(Me.txtSmallDecrement)
        Me.gbSetpoint.Controls.Add(Me.Label15)
        Me.gbSetpoint.Controls.Add(Me.txtLargeDecrement)
        Me.gbSetpoint.Controls.Add(Me.Label16)
        Me.gbSetpoint.Controls.Add(Me.txtTextLine1)
        Me.gbSetpoint.Controls.Add(Me.Label17)
        Me.gbSetpoint.Controls.Add(Me.txtTextLine2)
        Me.gbSetpoint.Controls.Add(Me.Label18)
        Me.gbSetpoint.Controls.Add(Me.txtBitFromPLC)
        Me.gbSetpoint.Controls.Add(Me.Label11)
        Me.gbSetpoint.Controls.Add(Me.txtBitToPLC)
        Me.gbSetpoint.Controls.Add(Me.Label12)
        Me.gbSetpoint.Controls.Add(Me.txtSetpointMin)
        Me.gbSetpoint.Controls.Add(Me.Label5)
        Me.gbSetpoint.Controls.Add(Me.txtSetpointMax)
        Me.gbSetpoint.Controls.Add(Me.Label6)
        Me.gbSetpoint.Controls.Add(Me.txtValueFromPLC)
        Me.gbSetpoint.Controls.Add(Me.Label7)
        Me.gbSetpoint.Controls.Add(Me.txtSetpointFormatString)
        Me.gbSetpoint.Controls.Add(Me.Label8)
        Me.gbSetpoint.Controls.Add(Me.txtSetpointUnits)
        Me.gbSetpoint.Controls.Add(Me.Label9)
        Me.gbSetpoint.Controls.Add(Me.txtValueToPLC)
        Me.gbSetpoint.Controls.Add(Me.Label10)
        Me.gbSetpoint.Location = New System.Drawing.Point(14, 240)
        Me.gbSetpoint.Name = "gbSetpoint"
        Me.gbSetpoint.Size = New System.Drawing.Size(588, 517)
        Me.gbSetpoint.TabIndex = 82
        Me.gbSetpoint.TabStop = False
        Me.gbSetpoint.Text = "Setpoint Information"
        Me.gbSetpoint.Visible = False
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(10, 470)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(160, 16)
        Me.Label45.TabIndex = 73
        Me.Label45.Text = "Background Color (Opt.)"
        '
        'cpBackgroundColor
        '
        Me.cpBackgroundColor.Appearance = FendaToCustomControls.ColorPicker.ColorPickerAppearance.Vista
        Me.cpBackgroundColor.Color = System.Drawing.SystemColors.Control
        Me.cpBackgroundColor.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cpBackgroundColor.Location = New System.Drawing.Point(185, 467)
        Me.cpBackgroundColor.Name = "cpBackgroundColor"
        Me.cpBackgroundColor.Size = New System.Drawing.Size(215, 23)
        Me.cpBackgroundColor.TabIndex = 72
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(10, 441)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(158, 16)
        Me.Label44.TabIndex = 71
        Me.Label44.Text = "Foreground Color (Opt.)"
        '
        'cpForegroundColor
        '
        Me.cpForegroundColor.Appearance = FendaToCustomControls.ColorPicker.ColorPickerAppearance.Vista
        Me.cpForegroundColor.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cpForegroundColor.Location = New System.Drawing.Point(185, 438)
        Me.cpForegroundColor.Name = "cpForegroundColor"
        Me.cpForegroundColor.Size = New System.Drawing.Size(215, 23)
        Me.cpForegroundColor.TabIndex = 70
        '
        'chkDatabaseStorageEnabled
        '
        Me.chkDatabaseStorageEnabled.AutoSize = True
        Me.chkDatabaseStorageEnabled.Location = New System.Drawing.Point(185, 390)
        Me.chkDatabaseStorageEnabled.Name = "chkDatabaseStorageEnabled"
        Me.chkDatabaseStorageEnabled.Size = New System.Drawing.Size(65, 17)
        Me.chkDatabaseStorageEnabled.TabIndex = 66
        Me.chkDatabaseStorageEnabled.Text = "Enabled"
        Me.chkDatabaseStorageEnabled.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(8, 391)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(121, 16)
        Me.Label43.TabIndex = 65
        Me.Label43.Text = "Database Storage"
        '
        'txtControllerValue
        '
        Me.txtControllerValue.Location = New System.Drawing.Point(185, 413)
        Me.txtControllerValue.Name = "txtControllerValue"
        Me.txtControllerValue.Size = New System.Drawing.Size(383, 20)
        Me.txtControllerValue.TabIndex = 64
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(8, 415)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(149, 16)
        Me.Label42.TabIndex = 63
        Me.Label42.Text = "Controller Value (Opt.)"
        '
        'txtSmallIncrement
        '
        Me.txtSmallIncrement.Location = New System.Drawing.Point(183, 254)
        Me.txtSmallIncrement.Name = "txtSmallIncrement"
        Me.txtSmallIncrement.Size = New System.Drawing.Size(383, 20)
        Me.txtSmallIncrement.TabIndex = 50
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 258)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 16)
        Me.Label4.TabIndex = 62
        Me.Label4.Text = "Small Increment Bit"
        '
        'txtLargeIncrement
        '
        Me.txtLargeIncrement.Location = New System.Drawing.Point(183, 228)
        Me.txtLargeIncrement.Name = "txtLargeIncrement"
        Me.txtLargeIncrement.Size = New System.Drawing.Size(383, 20)
        Me.txtLargeIncrement.TabIndex = 49
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 232)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(134, 16)
        Me.Label14.TabIndex = 60
        Me.Label14.Text = "Large Increment Bit"
        '
        'txtSmallDecrement
        '
        Me.txtSmallDecrement.Location = New System.Drawing.Point(183, 284)
        Me.txtSmallDecrement.Name = "txtSmallDecrement"
        Me.txtSmallDecrement.Size = New System.Drawing.Size(383, 20)
        Me.txtSmallDecrement.TabIndex = 51
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(6, 288)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(139, 16)
        Me.Label15.TabIndex = 58
        Me.Label15.Text = "Small Decrement Bit"
        '
        'txtLargeDecrement
        '
        Me.txtLargeDecrement.Location = New System.Drawing.Point(183, 310)
        Me.txtLargeDecrement.Name = "txtLargeDecrement"
        Me.txtLargeDecrement.Size = New System.Drawing.Size(383, 20)
        Me.txtLargeDecrement.TabIndex = 52
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(6, 314)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(139, 16)
        Me.Label16.TabIndex = 56
        Me.Label16.Text = "Large Decrement Bit"
        '
        'txtTextLine1
        '
        Me.txtTextLine1.Location = New System.Drawing.Point(183, 176)
        Me.txtTextLine1.Name = "txtTextLine1"
        Me.txtTextLine1.Size = New System.Drawing.Size(383, 20)
        Me.txtTextLine1.TabIndex = 47
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 180)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(134, 16)
        Me.Label17.TabIndex = 54
        Me.Label17.Text = "Text Line #1 (Name)"
        '
        'txtTextLine2
        '
        Me.txtTextLine2.Location = New System.Drawing.Point(183, 202)
        Me.txtTextLine2.Name = "txtTextLine2"
        Me.txtTextLine2.Size = New System.Drawing.Size(383, 20)
        Me.txtTextLine2.TabIndex = 48
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(6, 206)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(138, 16)
        Me.Label18.TabIndex = 52
        Me.Label18.Text = "Text Line #2 (Range)"
        '
        'txtBitFromPLC
        '
        Me.txtBitFromPLC.Location = New System.Drawing.Point(183, 94)
        Me.txtBitFromPLC.Name = "txtBitFromPLC"
        Me.txtBitFromPLC.Size = New System.Drawing.Size(383, 20)
        Me.txtBitFromPLC.TabIndex = 44
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(6, 98)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(119, 16)
        Me.Label11.TabIndex = 50
        Me.Label11.Text = "Ack Bit From PLC"
        '
        'txtBitToPLC
        '
        Me.txtBitToPLC.Location = New System.Drawing.Point(183, 68)
        Me.txtBitToPLC.Name = "txtBitToPLC"
        Me.txtBitToPLC.Size = New System.Drawing.Size(383, 20)
        Me.txtBitToPLC.TabIndex = 43
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 72)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(142, 16)
        Me.Label12.TabIndex = 48
        Me.Label12.Text = "Download Bit To PLC"
        '
        'txtSetpointMin
        '
        Me.txtSetpointMin.Location = New System.Drawing.Point(183, 124)
        Me.txtSetpointMin.Name = "txtSetpointMin"
        Me.txtSetpointMin.Size = New System.Drawing.Size(162, 20)
        Me.txtSetpointMin.TabIndex = 45
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 128)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 16)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Setpoint Min"
        '
        'txtSetpointMax
        '
        Me.txtSetpointMax.Location = New System.Drawing.Point(183, 150)
        Me.txtSetpointMax.Name = "txtSetpointMax"
        Me.txtSetpointMax.Size = New System.Drawing.Size(162, 20)
        Me.txtSetpointMax.TabIndex = 46
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 154)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 16)
        Me.Label6.TabIndex = 42
        Me.Label6.Text = "Setpoint Max"
        '
        'txtValueFromPLC
        '
        Me.txtValueFromPLC.Location = New System.Drawing.Point(183, 16)
        Me.txtValueFromPLC.Name = "txtValueFromPLC"
        Me.txtValueFromPLC.Size = New System.Drawing.Size(383, 20)
        Me.txtValueFromPLC.TabIndex = 41
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(111, 16)
        Me.Label7.TabIndex = 40
        Me.Label7.Text = "Value From PLC"
        '
        'txtSetpointFormatString
        '
        Me.txtSetpointFormatString.Location = New System.Drawing.Point(183, 362)
        Me.txtSetpointFormatString.Name = "txtSetpointFormatString"
        Me.txtSetpointFormatString.Size = New System.Drawing.Size(162, 20)
        Me.txtSetpointFormatString.TabIndex = 54
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 366)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(162, 16)
        Me.Label8.TabIndex = 38
        Me.Label8.Text = "Format String (Override)"
        '
        'txtSetpointUnits
        '
        Me.txtSetpointUnits.Location = New System.Drawing.Point(183, 336)
        Me.txtSetpointUnits.Name = "txtSetpointUnits"
        Me.txtSetpointUnits.Size = New System.Drawing.Size(162, 20)
        Me.txtSetpointUnits.TabIndex = 53
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 340)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(106, 16)
        Me.Label9.TabIndex = 36
        Me.Label9.Text = "Units (Override)"
        '
        'txtValueToPLC
        '
        Me.txtValueToPLC.Location = New System.Drawing.Point(183, 42)
        Me.txtValueToPLC.Name = "txtValueToPLC"
        Me.txtValueToPLC.Size = New System.Drawing.Size(383, 20)
        Me.txtValueToPLC.TabIndex = 42
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 46)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(93, 16)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "Value To PLC"
        '
        'btnVerify
        '
        Me.btnVerify.Location = New System.Drawing.Point(480, 5)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(75, 23)
        Me.btnVerify.TabIndex = 84
        Me.btnVerify.Text = "Verify"
        Me.btnVerify.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 132)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tvUHMITags)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.AutoScroll = True
        Me.SplitContainer1.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbStatus)
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbSetpoint)
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbFeedback)
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbSectionalControl)
        Me.SplitContainer1.Size = New System.Drawing.Size(2573, 922)
        Me.SplitContainer1.SplitterDistance = 480
        Me.SplitContainer1.TabIndex = 85
        '
        'tvUHMITags
        '
        Me.tvUHMITags.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvUHMITags.HideSelection = False
        Me.tvUHMITags.Location = New System.Drawing.Point(0, 63)
        Me.tvUHMITags.Name = "tvUHMITags"
        Me.tvUHMITags.Size = New System.Drawing.Size(478, 857)
        Me.tvUHMITags.TabIndex = 73
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.MenuStrip1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 33)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(478, 30)
        Me.Panel3.TabIndex = 74
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.txtSearch)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.Panel4.Size = New System.Drawing.Size(386, 30)
        Me.Panel4.TabIndex = 2
        '
        'txtSearch
        '
        Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(2, 2)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(384, 22)
        Me.txtSearch.TabIndex = 1
        Me.txtSearch.Text = "Search Tag List ..."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Right
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSearch, Me.btnClear})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(386, 0)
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
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label46)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(478, 33)
        Me.Panel2.TabIndex = 72
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(3, 7)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(57, 16)
        Me.Label46.TabIndex = 71
        Me.Label46.Text = "Tag List"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.cboScreens)
        Me.Panel1.Controls.Add(Me.btnVerify)
        Me.Panel1.Controls.Add(Me.cboSections)
        Me.Panel1.Controls.Add(Me.btnPasteOther)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnPasteStates)
        Me.Panel1.Controls.Add(Me.cboColumns)
        Me.Panel1.Controls.Add(Me.btnCopy)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnPaste)
        Me.Panel1.Controls.Add(Me.btnSectionPrevious)
        Me.Panel1.Controls.Add(Me.Label24)
        Me.Panel1.Controls.Add(Me.btnSectionNext)
        Me.Panel1.Controls.Add(Me.cboColumnType)
        Me.Panel1.Controls.Add(Me.btnColumnPrevious)
        Me.Panel1.Controls.Add(Me.lblSectionVColumn2)
        Me.Panel1.Controls.Add(Me.btnColumnNext)
        Me.Panel1.Controls.Add(Me.lblSectionVColumn)
        Me.Panel1.Controls.Add(Me.btnSectionFirst)
        Me.Panel1.Controls.Add(Me.btnColumnLast)
        Me.Panel1.Controls.Add(Me.btnColumnFirst)
        Me.Panel1.Controls.Add(Me.btnSectionLast)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(2573, 132)
        Me.Panel1.TabIndex = 86
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 1000
        '
        'frmOverviewTags
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(2573, 1054)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmOverviewTags"
        Me.Text = "frmOverviewTags"
        CType(Me.dgvStatuses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbStatus.ResumeLayout(False)
        Me.gbStatus.PerformLayout()
        Me.gbStatusRegisters.ResumeLayout(False)
        Me.gbStatusRegisters.PerformLayout()
        Me.gbSectionalControl.ResumeLayout(False)
        Me.gbSectionalControl.PerformLayout()
        CType(Me.dgvSCFeedbacks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFeedback.ResumeLayout(False)
        Me.gbFeedback.PerformLayout()
        CType(Me.oBSStatuses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbSetpoint.ResumeLayout(False)
        Me.gbSetpoint.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
