<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPermissives
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If bDirty Then
                    If Not (oTreeNodePermissiveCurrent Is Nothing) Then
                        oTreeNodePermissiveCurrent.Save()
                    End If
                End If
            End If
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
        Me.tvServers = New System.Windows.Forms.TreeView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.tvUHMITags = New System.Windows.Forms.TreeView()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.btnSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.chkEditSortOrder = New System.Windows.Forms.CheckBox()
        Me.lblSortOrder = New System.Windows.Forms.Label()
        Me.txtSortOrder = New System.Windows.Forms.TextBox()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.txtPermissiveName = New System.Windows.Forms.TextBox()
        Me.lblPermissiveName = New System.Windows.Forms.Label()
        Me.lblStates = New System.Windows.Forms.Label()
        Me.dgvStates = New System.Windows.Forms.DataGridView()
        Me.chkBlankSeperator = New System.Windows.Forms.CheckBox()
        Me.gbHelp = New System.Windows.Forms.GroupBox()
        Me.btnTry = New System.Windows.Forms.Button()
        Me.txtHelpLocation = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkExternalHelp = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMainHelp = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtUserHelp = New System.Windows.Forms.TextBox()
        Me.chkHeader = New System.Windows.Forms.CheckBox()
        Me.btnAddScreen = New System.Windows.Forms.Button()
        Me.oBSStates = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnPasteOther = New System.Windows.Forms.Button()
        Me.btnPasteStates = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnPaste = New System.Windows.Forms.Button()
        Me.btnFixSortOrder = New System.Windows.Forms.Button()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        CType(Me.dgvStates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbHelp.SuspendLayout()
        CType(Me.oBSStates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tvServers
        '
        Me.tvServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvServers.HideSelection = False
        Me.tvServers.LabelEdit = True
        Me.tvServers.Location = New System.Drawing.Point(0, 0)
        Me.tvServers.Name = "tvServers"
        Me.tvServers.Size = New System.Drawing.Size(326, 354)
        Me.tvServers.TabIndex = 20
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 51)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlInfo)
        Me.SplitContainer1.Size = New System.Drawing.Size(985, 713)
        Me.SplitContainer1.SplitterDistance = 328
        Me.SplitContainer1.TabIndex = 61
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.tvServers)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.tvUHMITags)
        Me.SplitContainer2.Panel2.Controls.Add(Me.Panel3)
        Me.SplitContainer2.Panel2.Controls.Add(Me.Panel2)
        Me.SplitContainer2.Size = New System.Drawing.Size(328, 713)
        Me.SplitContainer2.SplitterDistance = 356
        Me.SplitContainer2.TabIndex = 21
        '
        'tvUHMITags
        '
        Me.tvUHMITags.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvUHMITags.HideSelection = False
        Me.tvUHMITags.Location = New System.Drawing.Point(0, 63)
        Me.tvUHMITags.Name = "tvUHMITags"
        Me.tvUHMITags.Size = New System.Drawing.Size(326, 288)
        Me.tvUHMITags.TabIndex = 76
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.MenuStrip1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 33)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(326, 30)
        Me.Panel3.TabIndex = 75
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.txtSearch)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(2, 2, 0, 0)
        Me.Panel4.Size = New System.Drawing.Size(234, 30)
        Me.Panel4.TabIndex = 2
        '
        'txtSearch
        '
        Me.txtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(2, 2)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(232, 22)
        Me.txtSearch.TabIndex = 1
        Me.txtSearch.Text = "Search Tag List ..."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Right
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSearch, Me.btnClear})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(234, 0)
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
        Me.Panel2.Size = New System.Drawing.Size(326, 33)
        Me.Panel2.TabIndex = 73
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
        'pnlInfo
        '
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlInfo.Controls.Add(Me.chkEditSortOrder)
        Me.pnlInfo.Controls.Add(Me.lblSortOrder)
        Me.pnlInfo.Controls.Add(Me.txtSortOrder)
        Me.pnlInfo.Controls.Add(Me.btnMoveDown)
        Me.pnlInfo.Controls.Add(Me.btnMoveUp)
        Me.pnlInfo.Controls.Add(Me.txtPermissiveName)
        Me.pnlInfo.Controls.Add(Me.lblPermissiveName)
        Me.pnlInfo.Controls.Add(Me.lblStates)
        Me.pnlInfo.Controls.Add(Me.dgvStates)
        Me.pnlInfo.Controls.Add(Me.chkBlankSeperator)
        Me.pnlInfo.Controls.Add(Me.gbHelp)
        Me.pnlInfo.Controls.Add(Me.chkHeader)
        Me.pnlInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInfo.Enabled = False
        Me.pnlInfo.Location = New System.Drawing.Point(0, 0)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(653, 713)
        Me.pnlInfo.TabIndex = 0
        '
        'chkEditSortOrder
        '
        Me.chkEditSortOrder.AutoSize = True
        Me.chkEditSortOrder.Location = New System.Drawing.Point(556, 45)
        Me.chkEditSortOrder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkEditSortOrder.Name = "chkEditSortOrder"
        Me.chkEditSortOrder.Size = New System.Drawing.Size(58, 23)
        Me.chkEditSortOrder.TabIndex = 80
        Me.chkEditSortOrder.Text = "Edit"
        Me.chkEditSortOrder.UseVisualStyleBackColor = True
        '
        'lblSortOrder
        '
        Me.lblSortOrder.AutoSize = True
        Me.lblSortOrder.Location = New System.Drawing.Point(337, 47)
        Me.lblSortOrder.Name = "lblSortOrder"
        Me.lblSortOrder.Size = New System.Drawing.Size(94, 19)
        Me.lblSortOrder.TabIndex = 79
        Me.lblSortOrder.Text = "Sort Order:"
        '
        'txtSortOrder
        '
        Me.txtSortOrder.Enabled = False
        Me.txtSortOrder.Location = New System.Drawing.Point(445, 43)
        Me.txtSortOrder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSortOrder.Name = "txtSortOrder"
        Me.txtSortOrder.Size = New System.Drawing.Size(105, 26)
        Me.txtSortOrder.TabIndex = 78
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveDown.Location = New System.Drawing.Point(20, 156)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(121, 23)
        Me.btnMoveDown.TabIndex = 77
        Me.btnMoveDown.Text = "Move State Down"
        Me.btnMoveDown.UseVisualStyleBackColor = True
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveUp.Location = New System.Drawing.Point(19, 127)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(121, 23)
        Me.btnMoveUp.TabIndex = 76
        Me.btnMoveUp.Text = "Move State Up"
        Me.btnMoveUp.UseVisualStyleBackColor = True
        '
        'txtPermissiveName
        '
        Me.txtPermissiveName.Location = New System.Drawing.Point(175, 12)
        Me.txtPermissiveName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtPermissiveName.Name = "txtPermissiveName"
        Me.txtPermissiveName.Size = New System.Drawing.Size(375, 26)
        Me.txtPermissiveName.TabIndex = 39
        '
        'lblPermissiveName
        '
        Me.lblPermissiveName.AutoSize = True
        Me.lblPermissiveName.Location = New System.Drawing.Point(15, 15)
        Me.lblPermissiveName.Name = "lblPermissiveName"
        Me.lblPermissiveName.Size = New System.Drawing.Size(147, 19)
        Me.lblPermissiveName.TabIndex = 38
        Me.lblPermissiveName.Text = "Permissive Name:"
        '
        'lblStates
        '
        Me.lblStates.AutoSize = True
        Me.lblStates.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblStates.Location = New System.Drawing.Point(15, 73)
        Me.lblStates.Name = "lblStates"
        Me.lblStates.Size = New System.Drawing.Size(57, 19)
        Me.lblStates.TabIndex = 37
        Me.lblStates.Text = "States"
        '
        'dgvStates
        '
        Me.dgvStates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStates.Location = New System.Drawing.Point(162, 95)
        Me.dgvStates.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvStates.MultiSelect = False
        Me.dgvStates.Name = "dgvStates"
        Me.dgvStates.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvStates.Size = New System.Drawing.Size(275, 202)
        Me.dgvStates.TabIndex = 33
        '
        'chkBlankSeperator
        '
        Me.chkBlankSeperator.AutoSize = True
        Me.chkBlankSeperator.Location = New System.Drawing.Point(18, 46)
        Me.chkBlankSeperator.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkBlankSeperator.Name = "chkBlankSeperator"
        Me.chkBlankSeperator.Size = New System.Drawing.Size(151, 23)
        Me.chkBlankSeperator.TabIndex = 34
        Me.chkBlankSeperator.Text = "Blank Seperator"
        Me.chkBlankSeperator.UseVisualStyleBackColor = True
        '
        'gbHelp
        '
        Me.gbHelp.Controls.Add(Me.btnTry)
        Me.gbHelp.Controls.Add(Me.txtHelpLocation)
        Me.gbHelp.Controls.Add(Me.Label5)
        Me.gbHelp.Controls.Add(Me.chkExternalHelp)
        Me.gbHelp.Controls.Add(Me.Label2)
        Me.gbHelp.Controls.Add(Me.txtMainHelp)
        Me.gbHelp.Controls.Add(Me.Label4)
        Me.gbHelp.Controls.Add(Me.txtUserHelp)
        Me.gbHelp.Location = New System.Drawing.Point(19, 303)
        Me.gbHelp.Name = "gbHelp"
        Me.gbHelp.Size = New System.Drawing.Size(551, 299)
        Me.gbHelp.TabIndex = 36
        Me.gbHelp.TabStop = False
        Me.gbHelp.Text = "Help"
        '
        'btnTry
        '
        Me.btnTry.Location = New System.Drawing.Point(426, 243)
        Me.btnTry.Name = "btnTry"
        Me.btnTry.Size = New System.Drawing.Size(71, 27)
        Me.btnTry.TabIndex = 23
        Me.btnTry.Text = "Test"
        Me.btnTry.UseVisualStyleBackColor = True
        '
        'txtHelpLocation
        '
        Me.txtHelpLocation.Location = New System.Drawing.Point(126, 244)
        Me.txtHelpLocation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtHelpLocation.Name = "txtHelpLocation"
        Me.txtHelpLocation.Size = New System.Drawing.Size(294, 26)
        Me.txtHelpLocation.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(41, 247)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 19)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Location"
        '
        'chkExternalHelp
        '
        Me.chkExternalHelp.AutoSize = True
        Me.chkExternalHelp.Location = New System.Drawing.Point(15, 216)
        Me.chkExternalHelp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkExternalHelp.Name = "chkExternalHelp"
        Me.chkExternalHelp.Size = New System.Drawing.Size(189, 23)
        Me.chkExternalHelp.TabIndex = 20
        Me.chkExternalHelp.Text = "External Help Source"
        Me.chkExternalHelp.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(187, 19)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Maintenance Help Text:"
        '
        'txtMainHelp
        '
        Me.txtMainHelp.Location = New System.Drawing.Point(15, 135)
        Me.txtMainHelp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtMainHelp.Multiline = True
        Me.txtMainHelp.Name = "txtMainHelp"
        Me.txtMainHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMainHelp.Size = New System.Drawing.Size(462, 73)
        Me.txtMainHelp.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(126, 19)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "User Help Text:"
        '
        'txtUserHelp
        '
        Me.txtUserHelp.Location = New System.Drawing.Point(15, 38)
        Me.txtUserHelp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtUserHelp.Multiline = True
        Me.txtUserHelp.Name = "txtUserHelp"
        Me.txtUserHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtUserHelp.Size = New System.Drawing.Size(462, 73)
        Me.txtUserHelp.TabIndex = 16
        '
        'chkHeader
        '
        Me.chkHeader.AutoSize = True
        Me.chkHeader.Location = New System.Drawing.Point(175, 46)
        Me.chkHeader.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkHeader.Name = "chkHeader"
        Me.chkHeader.Size = New System.Drawing.Size(83, 23)
        Me.chkHeader.TabIndex = 35
        Me.chkHeader.Text = "Header"
        Me.chkHeader.UseVisualStyleBackColor = True
        '
        'btnAddScreen
        '
        Me.btnAddScreen.Location = New System.Drawing.Point(12, 12)
        Me.btnAddScreen.Name = "btnAddScreen"
        Me.btnAddScreen.Size = New System.Drawing.Size(106, 33)
        Me.btnAddScreen.TabIndex = 62
        Me.btnAddScreen.Text = "Add Screen"
        Me.btnAddScreen.UseVisualStyleBackColor = True
        '
        'oBSStates
        '
        Me.oBSStates.AllowNew = True
        '
        'btnPasteOther
        '
        Me.btnPasteOther.Location = New System.Drawing.Point(765, 12)
        Me.btnPasteOther.Name = "btnPasteOther"
        Me.btnPasteOther.Size = New System.Drawing.Size(126, 33)
        Me.btnPasteOther.TabIndex = 85
        Me.btnPasteOther.Text = "Paste Other"
        Me.btnPasteOther.UseVisualStyleBackColor = True
        '
        'btnPasteStates
        '
        Me.btnPasteStates.Location = New System.Drawing.Point(609, 12)
        Me.btnPasteStates.Name = "btnPasteStates"
        Me.btnPasteStates.Size = New System.Drawing.Size(150, 33)
        Me.btnPasteStates.TabIndex = 84
        Me.btnPasteStates.Text = "Paste States"
        Me.btnPasteStates.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Location = New System.Drawing.Point(344, 12)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(96, 33)
        Me.btnCopy.TabIndex = 83
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'btnPaste
        '
        Me.btnPaste.Location = New System.Drawing.Point(507, 12)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(96, 33)
        Me.btnPaste.TabIndex = 82
        Me.btnPaste.Text = "Paste"
        Me.btnPaste.UseVisualStyleBackColor = True
        '
        'btnFixSortOrder
        '
        Me.btnFixSortOrder.Location = New System.Drawing.Point(897, 12)
        Me.btnFixSortOrder.Name = "btnFixSortOrder"
        Me.btnFixSortOrder.Size = New System.Drawing.Size(96, 33)
        Me.btnFixSortOrder.TabIndex = 83
        Me.btnFixSortOrder.Text = "Fix Sort"
        Me.btnFixSortOrder.UseVisualStyleBackColor = True
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 1000
        '
        'frmPermissives
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1047, 786)
        Me.Controls.Add(Me.btnFixSortOrder)
        Me.Controls.Add(Me.btnPasteOther)
        Me.Controls.Add(Me.btnPasteStates)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.btnPaste)
        Me.Controls.Add(Me.btnAddScreen)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmPermissives"
        Me.Text = "Permissives"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        CType(Me.dgvStates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbHelp.ResumeLayout(False)
        Me.gbHelp.PerformLayout()
        CType(Me.oBSStates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tvServers As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents txtPermissiveName As System.Windows.Forms.TextBox
    Friend WithEvents lblPermissiveName As System.Windows.Forms.Label
    Friend WithEvents lblStates As System.Windows.Forms.Label
    Friend WithEvents dgvStates As System.Windows.Forms.DataGridView
    Friend WithEvents chkBlankSeperator As System.Windows.Forms.CheckBox
    Friend WithEvents gbHelp As System.Windows.Forms.GroupBox
    Friend WithEvents btnTry As System.Windows.Forms.Button
    Friend WithEvents txtHelpLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkExternalHelp As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMainHelp As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUserHelp As System.Windows.Forms.TextBox
    Friend WithEvents chkHeader As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddScreen As System.Windows.Forms.Button
    Friend WithEvents oBSStates As System.Windows.Forms.BindingSource
    Friend WithEvents btnPasteOther As System.Windows.Forms.Button
    Friend WithEvents btnPasteStates As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnPaste As System.Windows.Forms.Button
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents chkEditSortOrder As System.Windows.Forms.CheckBox
    Friend WithEvents lblSortOrder As System.Windows.Forms.Label
    Friend WithEvents txtSortOrder As System.Windows.Forms.TextBox
    Friend WithEvents btnFixSortOrder As System.Windows.Forms.Button
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tvUHMITags As System.Windows.Forms.TreeView
    Friend WithEvents tmrSearch As System.Windows.Forms.Timer
End Class
