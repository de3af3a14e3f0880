<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimeOfDayPopup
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
        Me.btnRemoveTime = New System.Windows.Forms.Button()
        Me.btnAddTime = New System.Windows.Forms.Button()
        Me.lstTimes = New System.Windows.Forms.ListBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnRemoveTime
        '
        Me.btnRemoveTime.Location = New System.Drawing.Point(210, 68)
        Me.btnRemoveTime.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnRemoveTime.Name = "btnRemoveTime"
        Me.btnRemoveTime.Size = New System.Drawing.Size(152, 43)
        Me.btnRemoveTime.TabIndex = 46
        Me.btnRemoveTime.Text = "Remove"
        Me.btnRemoveTime.UseVisualStyleBackColor = True
        '
        'btnAddTime
        '
        Me.btnAddTime.Location = New System.Drawing.Point(210, 17)
        Me.btnAddTime.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnAddTime.Name = "btnAddTime"
        Me.btnAddTime.Size = New System.Drawing.Size(152, 43)
        Me.btnAddTime.TabIndex = 45
        Me.btnAddTime.Text = "Add"
        Me.btnAddTime.UseVisualStyleBackColor = True
        '
        'lstTimes
        '
        Me.lstTimes.FormattingEnabled = True
        Me.lstTimes.ItemHeight = 18
        Me.lstTimes.Location = New System.Drawing.Point(21, 17)
        Me.lstTimes.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lstTimes.Name = "lstTimes"
        Me.lstTimes.Size = New System.Drawing.Size(178, 94)
        Me.lstTimes.TabIndex = 44
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(210, 119)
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
        Me.btnCancel.Location = New System.Drawing.Point(50, 119)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(152, 43)
        Me.btnCancel.TabIndex = 48
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmTimeOfDayPopup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(388, 181)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnRemoveTime)
        Me.Controls.Add(Me.btnAddTime)
        Me.Controls.Add(Me.lstTimes)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmTimeOfDayPopup"
        Me.Text = "Time(s) Of Day"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRemoveTime As System.Windows.Forms.Button
    Friend WithEvents btnAddTime As System.Windows.Forms.Button
    Friend WithEvents lstTimes As System.Windows.Forms.ListBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
