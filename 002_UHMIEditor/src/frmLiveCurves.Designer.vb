<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLiveCurves
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            dgvScreens.DataSource = Nothing
            dgvLiveCurves.DataSource = Nothing
            dgvLiveCurveReferences.DataSource = Nothing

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
        Me.components = New System.ComponentModel.Container
        Me.lblLiveCurveReferences = New System.Windows.Forms.Label
        Me.dgvLiveCurveReferences = New System.Windows.Forms.DataGridView
        Me.lblLiveCurves = New System.Windows.Forms.Label
        Me.dgvLiveCurves = New System.Windows.Forms.DataGridView
        Me.lblScreens = New System.Windows.Forms.Label
        Me.dgvScreens = New System.Windows.Forms.DataGridView
        Me.oBSScreens = New System.Windows.Forms.BindingSource(Me.components)
        Me.oBSLiveCurves = New System.Windows.Forms.BindingSource(Me.components)
        Me.oBSLiveCurveReferences = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.dgvLiveCurveReferences, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvLiveCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSLiveCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSLiveCurveReferences, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLiveCurveReferences
        '
        Me.lblLiveCurveReferences.AutoSize = True
        Me.lblLiveCurveReferences.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLiveCurveReferences.Location = New System.Drawing.Point(8, 545)
        Me.lblLiveCurveReferences.Name = "lblLiveCurveReferences"
        Me.lblLiveCurveReferences.Size = New System.Drawing.Size(151, 16)
        Me.lblLiveCurveReferences.TabIndex = 32
        Me.lblLiveCurveReferences.Text = "Live Curve References"
        '
        'dgvLiveCurveReferences
        '
        Me.dgvLiveCurveReferences.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLiveCurveReferences.Location = New System.Drawing.Point(11, 566)
        Me.dgvLiveCurveReferences.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvLiveCurveReferences.MultiSelect = False
        Me.dgvLiveCurveReferences.Name = "dgvLiveCurveReferences"
        Me.dgvLiveCurveReferences.Size = New System.Drawing.Size(642, 137)
        Me.dgvLiveCurveReferences.TabIndex = 31
        '
        'lblLiveCurves
        '
        Me.lblLiveCurves.AutoSize = True
        Me.lblLiveCurves.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLiveCurves.Location = New System.Drawing.Point(8, 184)
        Me.lblLiveCurves.Name = "lblLiveCurves"
        Me.lblLiveCurves.Size = New System.Drawing.Size(82, 16)
        Me.lblLiveCurves.TabIndex = 30
        Me.lblLiveCurves.Text = "Live Curves"
        '
        'dgvLiveCurves
        '
        Me.dgvLiveCurves.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLiveCurves.Location = New System.Drawing.Point(11, 205)
        Me.dgvLiveCurves.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvLiveCurves.MultiSelect = False
        Me.dgvLiveCurves.Name = "dgvLiveCurves"
        Me.dgvLiveCurves.Size = New System.Drawing.Size(642, 336)
        Me.dgvLiveCurves.TabIndex = 29
        '
        'lblScreens
        '
        Me.lblScreens.AutoSize = True
        Me.lblScreens.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScreens.Location = New System.Drawing.Point(8, 6)
        Me.lblScreens.Name = "lblScreens"
        Me.lblScreens.Size = New System.Drawing.Size(59, 16)
        Me.lblScreens.TabIndex = 28
        Me.lblScreens.Text = "Screens"
        '
        'dgvScreens
        '
        Me.dgvScreens.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvScreens.Location = New System.Drawing.Point(11, 27)
        Me.dgvScreens.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvScreens.MultiSelect = False
        Me.dgvScreens.Name = "dgvScreens"
        Me.dgvScreens.Size = New System.Drawing.Size(642, 137)
        Me.dgvScreens.TabIndex = 27
        '
        'oBSScreens
        '
        Me.oBSScreens.AllowNew = True
        '
        'oBSLiveCurves
        '
        Me.oBSLiveCurves.AllowNew = True
        '
        'oBSLiveCurveReferences
        '
        Me.oBSLiveCurveReferences.AllowNew = True
        '
        'frmLiveCurves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 716)
        Me.Controls.Add(Me.lblLiveCurveReferences)
        Me.Controls.Add(Me.dgvLiveCurveReferences)
        Me.Controls.Add(Me.dgvScreens)
        Me.Controls.Add(Me.lblLiveCurves)
        Me.Controls.Add(Me.lblScreens)
        Me.Controls.Add(Me.dgvLiveCurves)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmLiveCurves"
        Me.Tag = ""
        Me.Text = "Live Curve Configuration"
        CType(Me.dgvLiveCurveReferences, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvLiveCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvScreens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSScreens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSLiveCurves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSLiveCurveReferences, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents oBSScreens As System.Windows.Forms.BindingSource
    Friend WithEvents oBSLiveCurves As System.Windows.Forms.BindingSource
    Friend WithEvents oBSLiveCurveReferences As System.Windows.Forms.BindingSource
    Friend WithEvents lblLiveCurveReferences As System.Windows.Forms.Label
    Friend WithEvents dgvLiveCurveReferences As System.Windows.Forms.DataGridView
    Friend WithEvents lblLiveCurves As System.Windows.Forms.Label
    Friend WithEvents dgvLiveCurves As System.Windows.Forms.DataGridView
    Friend WithEvents dgvScreens As System.Windows.Forms.DataGridView
    Friend WithEvents lblScreens As System.Windows.Forms.Label

End Class
