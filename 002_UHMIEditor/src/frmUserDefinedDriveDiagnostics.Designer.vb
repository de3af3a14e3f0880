<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserDefinedDriveDiagnostics
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            dgvScreens.DataSource = Nothing
            dgvWords.DataSource = Nothing
            dgvWordLayout.DataSource = Nothing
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
        Me.lblWordLayout = New System.Windows.Forms.Label()
        Me.dgvWordLayout = New System.Windows.Forms.DataGridView()
        Me.lblWords = New System.Windows.Forms.Label()
        Me.dgvWords = New System.Windows.Forms.DataGridView()
        Me.dgvScreens = New System.Windows.Forms.DataGridView()
        Me.oBSScreens = New System.Windows.Forms.BindingSource(Me.components)
        Me.oBSWords = New System.Windows.Forms.BindingSource(Me.components)
        Me.oBSWordLayout = New System.Windows.Forms.BindingSource(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkHideDebug = New System.Windows.Forms.CheckBox()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        CType(Me.dgvWordLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvWords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSWords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSWordLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblWordLayout
        '
        Me.lblWordLayout.AutoSize = True
        Me.lblWordLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblWordLayout.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWordLayout.Location = New System.Drawing.Point(0, 0)
        Me.lblWordLayout.Name = "lblWordLayout"
        Me.lblWordLayout.Size = New System.Drawing.Size(89, 16)
        Me.lblWordLayout.TabIndex = 32
        Me.lblWordLayout.Text = "Word Layout"
        '
        'dgvWordLayout
        '
        Me.dgvWordLayout.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWordLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWordLayout.Location = New System.Drawing.Point(0, 16)
        Me.dgvWordLayout.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvWordLayout.MultiSelect = False
        Me.dgvWordLayout.Name = "dgvWordLayout"
        Me.dgvWordLayout.Size = New System.Drawing.Size(612, 161)
        Me.dgvWordLayout.TabIndex = 31
        '
        'lblWords
        '
        Me.lblWords.AutoSize = True
        Me.lblWords.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblWords.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWords.Location = New System.Drawing.Point(0, 0)
        Me.lblWords.Name = "lblWords"
        Me.lblWords.Size = New System.Drawing.Size(48, 16)
        Me.lblWords.TabIndex = 30
        Me.lblWords.Text = "Words"
        '
        'dgvWords
        '
        Me.dgvWords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWords.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvWords.Location = New System.Drawing.Point(0, 16)
        Me.dgvWords.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvWords.MultiSelect = False
        Me.dgvWords.Name = "dgvWords"
        Me.dgvWords.Size = New System.Drawing.Size(612, 304)
        Me.dgvWords.TabIndex = 29
        '
        'dgvScreens
        '
        Me.dgvScreens.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvScreens.Location = New System.Drawing.Point(0, 28)
        Me.dgvScreens.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvScreens.MultiSelect = False
        Me.dgvScreens.Name = "dgvScreens"
        Me.dgvScreens.Size = New System.Drawing.Size(612, 66)
        Me.dgvScreens.TabIndex = 27
        '
        'oBSScreens
        '
        Me.oBSScreens.AllowNew = True
        '
        'oBSWords
        '
        Me.oBSWords.AllowNew = True
        '
        'oBSWordLayout
        '
        Me.oBSWordLayout.AllowNew = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgvScreens)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(612, 599)
        Me.SplitContainer1.SplitterDistance = 94
        Me.SplitContainer1.TabIndex = 33
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkHideDebug)
        Me.Panel1.Controls.Add(Me.btnPreview)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(612, 28)
        Me.Panel1.TabIndex = 29
        '
        'chkHideDebug
        '
        Me.chkHideDebug.AutoSize = True
        Me.chkHideDebug.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkHideDebug.Location = New System.Drawing.Point(443, 0)
        Me.chkHideDebug.Name = "chkHideDebug"
        Me.chkHideDebug.Size = New System.Drawing.Size(94, 28)
        Me.chkHideDebug.TabIndex = 2
        Me.chkHideDebug.Text = "Hide Debug"
        Me.chkHideDebug.UseVisualStyleBackColor = True
        '
        'btnPreview
        '
        Me.btnPreview.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnPreview.Location = New System.Drawing.Point(537, 0)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(75, 28)
        Me.btnPreview.TabIndex = 1
        Me.btnPreview.Text = "Preview"
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Screens"
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.dgvWords)
        Me.SplitContainer2.Panel1.Controls.Add(Me.lblWords)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.dgvWordLayout)
        Me.SplitContainer2.Panel2.Controls.Add(Me.lblWordLayout)
        Me.SplitContainer2.Size = New System.Drawing.Size(612, 501)
        Me.SplitContainer2.SplitterDistance = 320
        Me.SplitContainer2.TabIndex = 0
        '
        'frmUserDefinedDriveDiagnostics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 599)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmUserDefinedDriveDiagnostics"
        Me.Tag = ""
        Me.Text = "Custom Drive Diagnostics"
        CType(Me.dgvWordLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvWords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvScreens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSScreens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSWords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSWordLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents oBSScreens As System.Windows.Forms.BindingSource
    Friend WithEvents oBSWords As System.Windows.Forms.BindingSource
    Friend WithEvents oBSWordLayout As System.Windows.Forms.BindingSource
    Friend WithEvents lblWordLayout As System.Windows.Forms.Label
    Friend WithEvents dgvWordLayout As System.Windows.Forms.DataGridView
    Friend WithEvents lblWords As System.Windows.Forms.Label
    Friend WithEvents dgvWords As System.Windows.Forms.DataGridView
    Friend WithEvents dgvScreens As System.Windows.Forms.DataGridView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkHideDebug As System.Windows.Forms.CheckBox
End Class
