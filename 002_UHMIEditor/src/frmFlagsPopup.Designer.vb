<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlagsPopup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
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
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkSQLEvent = New System.Windows.Forms.CheckBox()
        Me.chkDisplay = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(173, 97)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(152, 43)
        Me.btnOk.TabIndex = 47
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(13, 97)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(152, 43)
        Me.btnCancel.TabIndex = 48
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 58)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 18)
        Me.Label5.TabIndex = 57
        Me.Label5.Text = "SQL Event"
        '
        'chkSQLEvent
        '
        Me.chkSQLEvent.AutoSize = True
        Me.chkSQLEvent.Location = New System.Drawing.Point(199, 58)
        Me.chkSQLEvent.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkSQLEvent.Name = "chkSQLEvent"
        Me.chkSQLEvent.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSQLEvent.Size = New System.Drawing.Size(15, 14)
        Me.chkSQLEvent.TabIndex = 56
        Me.chkSQLEvent.UseVisualStyleBackColor = True
        '
        'chkDisplay
        '
        Me.chkDisplay.AutoSize = True
        Me.chkDisplay.Location = New System.Drawing.Point(18, 17)
        Me.chkDisplay.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkDisplay.Name = "chkDisplay"
        Me.chkDisplay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkDisplay.Size = New System.Drawing.Size(196, 22)
        Me.chkDisplay.TabIndex = 55
        Me.chkDisplay.Text = "Hide on Runtime Screen"
        Me.chkDisplay.UseVisualStyleBackColor = True
        '
        'frmFlagsPopup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(338, 162)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkSQLEvent)
        Me.Controls.Add(Me.chkDisplay)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmFlagsPopup"
        Me.Text = "Custom Event Flags"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents chkSQLEvent As CheckBox
    Friend WithEvents chkDisplay As CheckBox
End Class
