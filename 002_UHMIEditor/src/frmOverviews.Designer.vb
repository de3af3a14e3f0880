<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOverviews
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            dgvScreens.DataSource = Nothing
            dgvSections.DataSource = Nothing
            dgvColumns.DataSource = Nothing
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
        components = New System.ComponentModel.Container()
        lblColumns = New Label()
        dgvColumns = New DataGridView()
        lblSections = New Label()
        dgvSections = New DataGridView()
        lblScreens = New Label()
        dgvScreens = New DataGridView()
        oBSScreens = New BindingSource(components)
        oBSSections = New BindingSource(components)
        oBSColumns = New BindingSource(components)
        CType(dgvColumns, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvSections, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvScreens, ComponentModel.ISupportInitialize).BeginInit()
        CType(oBSScreens, ComponentModel.ISupportInitialize).BeginInit()
        CType(oBSSections, ComponentModel.ISupportInitialize).BeginInit()
        CType(oBSColumns, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' lblColumns
        ' 
        lblColumns.AutoSize = True
        lblColumns.Font = New Font("Arial", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblColumns.Location = New Point(8, 545)
        lblColumns.Name = "lblColumns"
        lblColumns.Size = New Size(63, 16)
        lblColumns.TabIndex = 32
        lblColumns.Text = "Columns"
        ' 
        ' dgvColumns
        ' 
        dgvColumns.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvColumns.Location = New Point(11, 566)
        dgvColumns.Margin = New Padding(2, 4, 2, 4)
        dgvColumns.MultiSelect = False
        dgvColumns.Name = "dgvColumns"
        dgvColumns.Size = New Size(642, 137)
        dgvColumns.TabIndex = 31
        ' 
        ' lblSections
        ' 
        lblSections.AutoSize = True
        lblSections.Font = New Font("Arial", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblSections.Location = New Point(8, 184)
        lblSections.Name = "lblSections"
        lblSections.Size = New Size(62, 16)
        lblSections.TabIndex = 30
        lblSections.Text = "Sections"
        ' 
        ' dgvSections
        ' 
        dgvSections.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvSections.Location = New Point(11, 205)
        dgvSections.Margin = New Padding(2, 4, 2, 4)
        dgvSections.MultiSelect = False
        dgvSections.Name = "dgvSections"
        dgvSections.Size = New Size(642, 336)
        dgvSections.TabIndex = 29
        ' 
        ' lblScreens
        ' 
        lblScreens.AutoSize = True
        lblScreens.Font = New Font("Arial", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblScreens.Location = New Point(8, 6)
        lblScreens.Name = "lblScreens"
        lblScreens.Size = New Size(59, 16)
        lblScreens.TabIndex = 28
        lblScreens.Text = "Screens"
        ' 
        ' dgvScreens
        ' 
        dgvScreens.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvScreens.Location = New Point(11, 27)
        dgvScreens.Margin = New Padding(2, 4, 2, 4)
        dgvScreens.MultiSelect = False
        dgvScreens.Name = "dgvScreens"
        dgvScreens.Size = New Size(642, 137)
        dgvScreens.TabIndex = 27
        ' 
        ' oBSScreens
        ' 
        oBSScreens.AllowNew = True
        ' 
        ' oBSSections
        ' 
        oBSSections.AllowNew = True
        ' 
        ' oBSColumns
        ' 
        oBSColumns.AllowNew = True
        ' 
        ' frmOverviews
        ' 
        AutoScaleDimensions = New SizeF(7F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(670, 716)
        Controls.Add(Me.lblColumns)
        Controls.Add(Me.dgvColumns)
        Controls.Add(Me.dgvScreens)
        Controls.Add(Me.lblSections)
        Controls.Add(Me.lblScreens)
        Controls.Add(Me.dgvSections)
        Font = New Font("Arial", 9.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Margin = New Padding(3, 4, 3, 4)
        Name = "frmOverviews"
        Tag = ""
        Text = "Overviews"
        CType(dgvColumns, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvSections, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvScreens, ComponentModel.ISupportInitialize).EndInit()
        CType(oBSScreens, ComponentModel.ISupportInitialize).EndInit()
        CType(oBSSections, ComponentModel.ISupportInitialize).EndInit()
        CType(oBSColumns, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()

    End Sub

    Friend WithEvents oBSScreens As BindingSource
    Friend WithEvents oBSSections As BindingSource
    Friend WithEvents oBSColumns As BindingSource
    Friend WithEvents lblColumns As Label
    Friend WithEvents dgvColumns As DataGridView
    Friend WithEvents lblSections As Label
    Friend WithEvents dgvSections As DataGridView
    Friend WithEvents dgvScreens As DataGridView
    Friend WithEvents lblScreens As Label
End Class
