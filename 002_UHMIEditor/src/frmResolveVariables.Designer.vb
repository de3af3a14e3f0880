<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResolveVariables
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
        Me.components = New System.ComponentModel.Container()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.dgvTags = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.oBSTags = New System.Windows.Forms.BindingSource(Me.components)
        Me.btnKeepAll = New System.Windows.Forms.Button()
        Me.btnKeepNone = New System.Windows.Forms.Button()
        Me.btnWriteNone = New System.Windows.Forms.Button()
        Me.btnWriteAll = New System.Windows.Forms.Button()
        CType(Me.dgvTags, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSTags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(795, 494)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(87, 28)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'dgvTags
        '
        Me.dgvTags.AllowUserToAddRows = False
        Me.dgvTags.AllowUserToDeleteRows = False
        Me.dgvTags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTags.Location = New System.Drawing.Point(11, 68)
        Me.dgvTags.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvTags.Name = "dgvTags"
        Me.dgvTags.Size = New System.Drawing.Size(249, 409)
        Me.dgvTags.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(753, 16)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "There are variables in the database that do not exist in the L5K file.  You need " & _
            "to decide wether you want to keep these variables."
        '
        'oBSTags
        '
        Me.oBSTags.AllowNew = True
        '
        'btnKeepAll
        '
        Me.btnKeepAll.Location = New System.Drawing.Point(11, 494)
        Me.btnKeepAll.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnKeepAll.Name = "btnKeepAll"
        Me.btnKeepAll.Size = New System.Drawing.Size(87, 28)
        Me.btnKeepAll.TabIndex = 21
        Me.btnKeepAll.Text = "Keep All"
        Me.btnKeepAll.UseVisualStyleBackColor = True
        '
        'btnKeepNone
        '
        Me.btnKeepNone.Location = New System.Drawing.Point(104, 494)
        Me.btnKeepNone.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnKeepNone.Name = "btnKeepNone"
        Me.btnKeepNone.Size = New System.Drawing.Size(87, 28)
        Me.btnKeepNone.TabIndex = 22
        Me.btnKeepNone.Text = "Keep None"
        Me.btnKeepNone.UseVisualStyleBackColor = True
        '
        'btnWriteNone
        '
        Me.btnWriteNone.Location = New System.Drawing.Point(290, 494)
        Me.btnWriteNone.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnWriteNone.Name = "btnWriteNone"
        Me.btnWriteNone.Size = New System.Drawing.Size(87, 28)
        Me.btnWriteNone.TabIndex = 24
        Me.btnWriteNone.Text = "Write None"
        Me.btnWriteNone.UseVisualStyleBackColor = True
        '
        'btnWriteAll
        '
        Me.btnWriteAll.Location = New System.Drawing.Point(197, 494)
        Me.btnWriteAll.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnWriteAll.Name = "btnWriteAll"
        Me.btnWriteAll.Size = New System.Drawing.Size(87, 28)
        Me.btnWriteAll.TabIndex = 23
        Me.btnWriteAll.Text = "Write All"
        Me.btnWriteAll.UseVisualStyleBackColor = True
        '
        'frmResolveVariables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(894, 535)
        Me.Controls.Add(Me.btnWriteNone)
        Me.Controls.Add(Me.btnWriteAll)
        Me.Controls.Add(Me.btnKeepNone)
        Me.Controls.Add(Me.btnKeepAll)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgvTags)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmResolveVariables"
        Me.Text = "Resolve Variables"
        CType(Me.dgvTags, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSTags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents dgvTags As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents oBSTags As System.Windows.Forms.BindingSource
    Friend WithEvents btnKeepAll As System.Windows.Forms.Button
    Friend WithEvents btnKeepNone As System.Windows.Forms.Button
    Friend WithEvents btnWriteNone As System.Windows.Forms.Button
    Friend WithEvents btnWriteAll As System.Windows.Forms.Button
End Class
