<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomEventActions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            oDataGridView.DataSource = Nothing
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
        Me.oDataGridView = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.oBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'oDataGridView
        '
        Me.oDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.oDataGridView.Location = New System.Drawing.Point(15, 30)
        Me.oDataGridView.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.oDataGridView.MultiSelect = False
        Me.oDataGridView.Name = "oDataGridView"
        Me.oDataGridView.Size = New System.Drawing.Size(642, 137)
        Me.oDataGridView.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Custom Event Actions"
        '
        'oBindingSource
        '
        Me.oBindingSource.AllowNew = True
        '
        'frmCustomEventActions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(893, 400)
        Me.Controls.Add(Me.oDataGridView)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmCustomEventActions"
        Me.Text = "Custom Event Actions"
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents oDataGridView As DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents oBindingSource As BindingSource
End Class
