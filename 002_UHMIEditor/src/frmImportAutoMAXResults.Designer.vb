<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportAutoMAXResults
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
        Me.lstVariablesAdded = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstVariablesUpdated = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lstUnresolvedVariables = New System.Windows.Forms.ListBox()
        Me.btnDeleteSelectedUnresolved = New System.Windows.Forms.Button()
        Me.btnDeleteAllUnresolved = New System.Windows.Forms.Button()
        Me.btnMarkSelectedResolved = New System.Windows.Forms.Button()
        Me.btnMarkAllResolved = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lstUnresolvedMessages = New System.Windows.Forms.ListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lstMessagesUpdated = New System.Windows.Forms.ListBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lstMessagesAdded = New System.Windows.Forms.ListBox()
        Me.btnDeleteAllUnresolvedMessages = New System.Windows.Forms.Button()
        Me.btnDeleteSelectedUnresolvedMessages = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(765, 633)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(197, 28)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "Close With No Changes"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'lstVariablesAdded
        '
        Me.lstVariablesAdded.FormattingEnabled = True
        Me.lstVariablesAdded.HorizontalScrollbar = True
        Me.lstVariablesAdded.ItemHeight = 16
        Me.lstVariablesAdded.Location = New System.Drawing.Point(14, 29)
        Me.lstVariablesAdded.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstVariablesAdded.Name = "lstVariablesAdded"
        Me.lstVariablesAdded.Size = New System.Drawing.Size(281, 276)
        Me.lstVariablesAdded.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Variables Added"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(298, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Variables Updated"
        '
        'lstVariablesUpdated
        '
        Me.lstVariablesUpdated.FormattingEnabled = True
        Me.lstVariablesUpdated.HorizontalScrollbar = True
        Me.lstVariablesUpdated.ItemHeight = 16
        Me.lstVariablesUpdated.Location = New System.Drawing.Point(301, 29)
        Me.lstVariablesUpdated.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstVariablesUpdated.Name = "lstVariablesUpdated"
        Me.lstVariablesUpdated.Size = New System.Drawing.Size(281, 276)
        Me.lstVariablesUpdated.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(585, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(129, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Unresolved Variables"
        '
        'lstUnresolvedVariables
        '
        Me.lstUnresolvedVariables.FormattingEnabled = True
        Me.lstUnresolvedVariables.HorizontalScrollbar = True
        Me.lstUnresolvedVariables.ItemHeight = 16
        Me.lstUnresolvedVariables.Location = New System.Drawing.Point(588, 29)
        Me.lstUnresolvedVariables.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstUnresolvedVariables.Name = "lstUnresolvedVariables"
        Me.lstUnresolvedVariables.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstUnresolvedVariables.Size = New System.Drawing.Size(281, 276)
        Me.lstUnresolvedVariables.TabIndex = 6
        '
        'btnDeleteSelectedUnresolved
        '
        Me.btnDeleteSelectedUnresolved.Location = New System.Drawing.Point(875, 29)
        Me.btnDeleteSelectedUnresolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteSelectedUnresolved.Name = "btnDeleteSelectedUnresolved"
        Me.btnDeleteSelectedUnresolved.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteSelectedUnresolved.TabIndex = 8
        Me.btnDeleteSelectedUnresolved.Text = "Delete Selected Unresolved"
        Me.btnDeleteSelectedUnresolved.UseVisualStyleBackColor = True
        '
        'btnDeleteAllUnresolved
        '
        Me.btnDeleteAllUnresolved.Location = New System.Drawing.Point(875, 99)
        Me.btnDeleteAllUnresolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteAllUnresolved.Name = "btnDeleteAllUnresolved"
        Me.btnDeleteAllUnresolved.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteAllUnresolved.TabIndex = 9
        Me.btnDeleteAllUnresolved.Text = "Delete All Unresolved"
        Me.btnDeleteAllUnresolved.UseVisualStyleBackColor = True
        '
        'btnMarkSelectedResolved
        '
        Me.btnMarkSelectedResolved.Location = New System.Drawing.Point(875, 239)
        Me.btnMarkSelectedResolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMarkSelectedResolved.Name = "btnMarkSelectedResolved"
        Me.btnMarkSelectedResolved.Size = New System.Drawing.Size(87, 62)
        Me.btnMarkSelectedResolved.TabIndex = 10
        Me.btnMarkSelectedResolved.Text = "Mark Selected Resolved"
        Me.btnMarkSelectedResolved.UseVisualStyleBackColor = True
        '
        'btnMarkAllResolved
        '
        Me.btnMarkAllResolved.Location = New System.Drawing.Point(875, 169)
        Me.btnMarkAllResolved.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnMarkAllResolved.Name = "btnMarkAllResolved"
        Me.btnMarkAllResolved.Size = New System.Drawing.Size(87, 62)
        Me.btnMarkAllResolved.TabIndex = 11
        Me.btnMarkAllResolved.Text = "Mark All Resolved"
        Me.btnMarkAllResolved.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(585, 325)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(135, 16)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Unresolved Messages"
        '
        'lstUnresolvedMessages
        '
        Me.lstUnresolvedMessages.FormattingEnabled = True
        Me.lstUnresolvedMessages.HorizontalScrollbar = True
        Me.lstUnresolvedMessages.ItemHeight = 16
        Me.lstUnresolvedMessages.Location = New System.Drawing.Point(588, 345)
        Me.lstUnresolvedMessages.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstUnresolvedMessages.Name = "lstUnresolvedMessages"
        Me.lstUnresolvedMessages.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstUnresolvedMessages.Size = New System.Drawing.Size(281, 276)
        Me.lstUnresolvedMessages.TabIndex = 16
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(298, 325)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 16)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Messages Updated"
        '
        'lstMessagesUpdated
        '
        Me.lstMessagesUpdated.FormattingEnabled = True
        Me.lstMessagesUpdated.HorizontalScrollbar = True
        Me.lstMessagesUpdated.ItemHeight = 16
        Me.lstMessagesUpdated.Location = New System.Drawing.Point(301, 345)
        Me.lstMessagesUpdated.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstMessagesUpdated.Name = "lstMessagesUpdated"
        Me.lstMessagesUpdated.Size = New System.Drawing.Size(281, 276)
        Me.lstMessagesUpdated.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 325)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Messages Added"
        '
        'lstMessagesAdded
        '
        Me.lstMessagesAdded.FormattingEnabled = True
        Me.lstMessagesAdded.HorizontalScrollbar = True
        Me.lstMessagesAdded.ItemHeight = 16
        Me.lstMessagesAdded.Location = New System.Drawing.Point(14, 345)
        Me.lstMessagesAdded.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.lstMessagesAdded.Name = "lstMessagesAdded"
        Me.lstMessagesAdded.Size = New System.Drawing.Size(281, 276)
        Me.lstMessagesAdded.TabIndex = 12
        '
        'btnDeleteAllUnresolvedMessages
        '
        Me.btnDeleteAllUnresolvedMessages.Location = New System.Drawing.Point(875, 415)
        Me.btnDeleteAllUnresolvedMessages.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteAllUnresolvedMessages.Name = "btnDeleteAllUnresolvedMessages"
        Me.btnDeleteAllUnresolvedMessages.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteAllUnresolvedMessages.TabIndex = 19
        Me.btnDeleteAllUnresolvedMessages.Text = "Delete All Unresolved"
        Me.btnDeleteAllUnresolvedMessages.UseVisualStyleBackColor = True
        '
        'btnDeleteSelectedUnresolvedMessages
        '
        Me.btnDeleteSelectedUnresolvedMessages.Location = New System.Drawing.Point(875, 345)
        Me.btnDeleteSelectedUnresolvedMessages.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDeleteSelectedUnresolvedMessages.Name = "btnDeleteSelectedUnresolvedMessages"
        Me.btnDeleteSelectedUnresolvedMessages.Size = New System.Drawing.Size(87, 62)
        Me.btnDeleteSelectedUnresolvedMessages.TabIndex = 18
        Me.btnDeleteSelectedUnresolvedMessages.Text = "Delete Selected Unresolved"
        Me.btnDeleteSelectedUnresolvedMessages.UseVisualStyleBackColor = True
        '
        'frmImportAutoMAXResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(974, 671)
        Me.Controls.Add(Me.btnDeleteAllUnresolvedMessages)
        Me.Controls.Add(Me.btnDeleteSelectedUnresolvedMessages)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lstUnresolvedMessages)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lstMessagesUpdated)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lstMessagesAdded)
        Me.Controls.Add(Me.btnMarkAllResolved)
        Me.Controls.Add(Me.btnMarkSelectedResolved)
        Me.Controls.Add(Me.btnDeleteAllUnresolved)
        Me.Controls.Add(Me.btnDeleteSelectedUnresolved)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lstUnresolvedVariables)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstVariablesUpdated)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstVariablesAdded)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportAutoMAXResults"
        Me.Text = "Import AutoMAX Variables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As Button
    Friend WithEvents lstVariablesAdded As ListBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lstVariablesUpdated As ListBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lstUnresolvedVariables As ListBox
    Friend WithEvents btnDeleteSelectedUnresolved As Button
    Friend WithEvents btnDeleteAllUnresolved As Button
    Friend WithEvents btnMarkSelectedResolved As Button
    Friend WithEvents btnMarkAllResolved As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents lstUnresolvedMessages As ListBox
    Friend WithEvents Label5 As Label
    Friend WithEvents lstMessagesUpdated As ListBox
    Friend WithEvents Label6 As Label
    Friend WithEvents lstMessagesAdded As ListBox
    Friend WithEvents btnDeleteAllUnresolvedMessages As Button
    Friend WithEvents btnDeleteSelectedUnresolvedMessages As Button
End Class
