<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportOldResults
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstVariablesUpdated = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lstUnresolvedVariables = New System.Windows.Forms.ListBox()
        Me.btnDeleteSelectedUnresolved = New System.Windows.Forms.Button()
        Me.btnDeleteAllUnresolved = New System.Windows.Forms.Button()
        Me.btnMarkSelectedResolved = New System.Windows.Forms.Button()
        Me.btnMarkAllResolved = New System.Windows.Forms.Button()
        Me.pnlLog = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstVariablesAdded = New System.Windows.Forms.ListBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.pnlLog.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(6, 309)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(87, 62)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "Close With No Changes"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(113, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Variables Updated"
        '
        'lstVariablesUpdated
        '
        Me.lstVariablesUpdated.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstVariablesUpdated.FormattingEnabled = True
        Me.lstVariablesUpdated.HorizontalScrollbar = True
        Me.lstVariablesUpdated.ItemHeight = 16
        Me.lstVariablesUpdated.Location = New System.Drawing.Point(0, 34)
        Me.lstVariablesUpdated.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstVariablesUpdated.Name = "lstVariablesUpdated"
        Me.lstVariablesUpdated.Size = New System.Drawing.Size(272, 387)
        Me.lstVariablesUpdated.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Unresolved Variables"
        '
        'lstUnresolvedVariables
        '
        Me.lstUnresolvedVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstUnresolvedVariables.FormattingEnabled = True
        Me.lstUnresolvedVariables.HorizontalScrollbar = True
        Me.lstUnresolvedVariables.ItemHeight = 16
        Me.lstUnresolvedVariables.Location = New System.Drawing.Point(0, 34)
        Me.lstUnresolvedVariables.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstUnresolvedVariables.Name = "lstUnresolvedVariables"
        Me.lstUnresolvedVariables.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstUnresolvedVariables.Size = New System.Drawing.Size(255, 387)
        Me.lstUnresolvedVariables.TabIndex = 6
        '
        'btnDeleteSelectedUnresolved
        '
        Me.btnDeleteSelectedUnresolved.Location = New System.Drawing.Point(3, 29)
        Me.btnDeleteSelectedUnresolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteSelectedUnresolved.Name = "btnDeleteSelectedUnresolved"
        Me.btnDeleteSelectedUnresolved.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteSelectedUnresolved.TabIndex = 8
        Me.btnDeleteSelectedUnresolved.Text = "Delete Selected Unresolved"
        Me.btnDeleteSelectedUnresolved.UseVisualStyleBackColor = True
        '
        'btnDeleteAllUnresolved
        '
        Me.btnDeleteAllUnresolved.Location = New System.Drawing.Point(3, 99)
        Me.btnDeleteAllUnresolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteAllUnresolved.Name = "btnDeleteAllUnresolved"
        Me.btnDeleteAllUnresolved.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteAllUnresolved.TabIndex = 9
        Me.btnDeleteAllUnresolved.Text = "Delete All Unresolved"
        Me.btnDeleteAllUnresolved.UseVisualStyleBackColor = True
        '
        'btnMarkSelectedResolved
        '
        Me.btnMarkSelectedResolved.Location = New System.Drawing.Point(3, 239)
        Me.btnMarkSelectedResolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMarkSelectedResolved.Name = "btnMarkSelectedResolved"
        Me.btnMarkSelectedResolved.Size = New System.Drawing.Size(87, 62)
        Me.btnMarkSelectedResolved.TabIndex = 10
        Me.btnMarkSelectedResolved.Text = "Mark Selected Resolved"
        Me.btnMarkSelectedResolved.UseVisualStyleBackColor = True
        '
        'btnMarkAllResolved
        '
        Me.btnMarkAllResolved.Location = New System.Drawing.Point(3, 169)
        Me.btnMarkAllResolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMarkAllResolved.Name = "btnMarkAllResolved"
        Me.btnMarkAllResolved.Size = New System.Drawing.Size(87, 62)
        Me.btnMarkAllResolved.TabIndex = 11
        Me.btnMarkAllResolved.Text = "Mark All Resolved"
        Me.btnMarkAllResolved.UseVisualStyleBackColor = True
        '
        'pnlLog
        '
        Me.pnlLog.Controls.Add(Me.txtLog)
        Me.pnlLog.Controls.Add(Me.Panel9)
        Me.pnlLog.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlLog.Location = New System.Drawing.Point(0, 421)
        Me.pnlLog.Name = "pnlLog"
        Me.pnlLog.Size = New System.Drawing.Size(804, 231)
        Me.pnlLog.TabIndex = 12
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnDeleteSelectedUnresolved)
        Me.Panel2.Controls.Add(Me.btnOk)
        Me.Panel2.Controls.Add(Me.btnMarkAllResolved)
        Me.Panel2.Controls.Add(Me.btnDeleteAllUnresolved)
        Me.Panel2.Controls.Add(Me.btnMarkSelectedResolved)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(804, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(95, 652)
        Me.Panel2.TabIndex = 13
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.lstVariablesUpdated)
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(272, 421)
        Me.Panel5.TabIndex = 15
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(272, 34)
        Me.Panel6.TabIndex = 0
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.lstUnresolvedVariables)
        Me.Panel7.Controls.Add(Me.Panel8)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(255, 421)
        Me.Panel7.TabIndex = 16
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label3)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(255, 34)
        Me.Panel8.TabIndex = 0
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Label4)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel9.Location = New System.Drawing.Point(0, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(804, 34)
        Me.Panel9.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Log"
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(0, 34)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(804, 197)
        Me.txtLog.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.lstVariablesAdded)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(269, 421)
        Me.Panel3.TabIndex = 19
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(269, 34)
        Me.Panel4.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Variables Added"
        '
        'lstVariablesAdded
        '
        Me.lstVariablesAdded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstVariablesAdded.FormattingEnabled = True
        Me.lstVariablesAdded.HorizontalScrollbar = True
        Me.lstVariablesAdded.ItemHeight = 16
        Me.lstVariablesAdded.Location = New System.Drawing.Point(0, 34)
        Me.lstVariablesAdded.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstVariablesAdded.Name = "lstVariablesAdded"
        Me.lstVariablesAdded.Size = New System.Drawing.Size(269, 387)
        Me.lstVariablesAdded.TabIndex = 2
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel3)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(804, 421)
        Me.SplitContainer1.SplitterDistance = 269
        Me.SplitContainer1.TabIndex = 20
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel5)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.Panel7)
        Me.SplitContainer2.Size = New System.Drawing.Size(531, 421)
        Me.SplitContainer2.SplitterDistance = 272
        Me.SplitContainer2.TabIndex = 0
        '
        'frmImportOldResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(899, 652)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.pnlLog)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportOldResults"
        Me.Text = "Import Variables"
        Me.pnlLog.ResumeLayout(False)
        Me.pnlLog.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstVariablesUpdated As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstUnresolvedVariables As System.Windows.Forms.ListBox
    Friend WithEvents btnDeleteSelectedUnresolved As System.Windows.Forms.Button
    Friend WithEvents btnDeleteAllUnresolved As System.Windows.Forms.Button
    Friend WithEvents btnMarkSelectedResolved As System.Windows.Forms.Button
    Friend WithEvents btnMarkAllResolved As System.Windows.Forms.Button
    Friend WithEvents pnlLog As Panel
    Friend WithEvents txtLog As TextBox
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel6 As Panel
    Friend WithEvents Panel7 As Panel
    Friend WithEvents Panel8 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents lstVariablesAdded As ListBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
End Class
