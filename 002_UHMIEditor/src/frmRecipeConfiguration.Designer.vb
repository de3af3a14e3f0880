<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRecipeConfiguration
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkSigmaFormatString = New System.Windows.Forms.CheckBox()
        Me.btnAddDataColumn = New System.Windows.Forms.Button()
        Me.lblMaxDataColumns = New System.Windows.Forms.Label()
        Me.btnSaveGeneral = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAutoMAXDownloadBit = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDownloadButtonLabel = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCaptureButtonLabel = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtReferenceColumnLabel = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSetpointColumnLabel = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtLoadNextButtonLabel = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtNextColumnLabel = New System.Windows.Forms.TextBox()
        Me.txtRecipeManagerTitle = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtRecipeEditorTitle = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtAutoMAXHandshakeBit = New System.Windows.Forms.TextBox()
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'oDataGridView
        '
        Me.oDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.oDataGridView.Location = New System.Drawing.Point(15, 309)
        Me.oDataGridView.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.oDataGridView.MultiSelect = False
        Me.oDataGridView.Name = "oDataGridView"
        Me.oDataGridView.Size = New System.Drawing.Size(642, 137)
        Me.oDataGridView.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 280)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(137, 19)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Recipe Elements"
        '
        'oBindingSource
        '
        Me.oBindingSource.AllowNew = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(234, 278)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(230, 19)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Max Database Field Columns"
        '
        'chkSigmaFormatString
        '
        Me.chkSigmaFormatString.AutoSize = True
        Me.chkSigmaFormatString.Location = New System.Drawing.Point(443, 211)
        Me.chkSigmaFormatString.Name = "chkSigmaFormatString"
        Me.chkSigmaFormatString.Size = New System.Drawing.Size(186, 23)
        Me.chkSigmaFormatString.TabIndex = 33
        Me.chkSigmaFormatString.Text = "SIGMA Format String"
        Me.chkSigmaFormatString.UseVisualStyleBackColor = True
        '
        'btnAddDataColumn
        '
        Me.btnAddDataColumn.Location = New System.Drawing.Point(560, 275)
        Me.btnAddDataColumn.Name = "btnAddDataColumn"
        Me.btnAddDataColumn.Size = New System.Drawing.Size(75, 29)
        Me.btnAddDataColumn.TabIndex = 34
        Me.btnAddDataColumn.Text = "Add"
        Me.btnAddDataColumn.UseVisualStyleBackColor = True
        '
        'lblMaxDataColumns
        '
        Me.lblMaxDataColumns.AutoSize = True
        Me.lblMaxDataColumns.Location = New System.Drawing.Point(487, 278)
        Me.lblMaxDataColumns.Name = "lblMaxDataColumns"
        Me.lblMaxDataColumns.Size = New System.Drawing.Size(18, 19)
        Me.lblMaxDataColumns.TabIndex = 35
        Me.lblMaxDataColumns.Text = "0"
        '
        'btnSaveGeneral
        '
        Me.btnSaveGeneral.Location = New System.Drawing.Point(895, 205)
        Me.btnSaveGeneral.Name = "btnSaveGeneral"
        Me.btnSaveGeneral.Size = New System.Drawing.Size(139, 29)
        Me.btnSaveGeneral.TabIndex = 36
        Me.btnSaveGeneral.Text = "Save General"
        Me.btnSaveGeneral.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 19)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "General"
        '
        'txtAutoMAXDownloadBit
        '
        Me.txtAutoMAXDownloadBit.Location = New System.Drawing.Point(269, 31)
        Me.txtAutoMAXDownloadBit.Name = "txtAutoMAXDownloadBit"
        Me.txtAutoMAXDownloadBit.Size = New System.Drawing.Size(236, 26)
        Me.txtAutoMAXDownloadBit.TabIndex = 38
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(169, 19)
        Me.Label4.TabIndex = 39
        Me.Label4.Text = "Recipe Download Bit"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(26, 130)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(189, 19)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Load Next Button Label"
        '
        'txtDownloadButtonLabel
        '
        Me.txtDownloadButtonLabel.Location = New System.Drawing.Point(269, 95)
        Me.txtDownloadButtonLabel.Name = "txtDownloadButtonLabel"
        Me.txtDownloadButtonLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtDownloadButtonLabel.TabIndex = 44
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(27, 98)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(189, 19)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Download Button Label"
        '
        'txtCaptureButtonLabel
        '
        Me.txtCaptureButtonLabel.Location = New System.Drawing.Point(269, 63)
        Me.txtCaptureButtonLabel.Name = "txtCaptureButtonLabel"
        Me.txtCaptureButtonLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtCaptureButtonLabel.TabIndex = 42
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(556, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(154, 19)
        Me.Label8.TabIndex = 53
        Me.Label8.Text = "Next Column Label"
        '
        'txtReferenceColumnLabel
        '
        Me.txtReferenceColumnLabel.Location = New System.Drawing.Point(798, 31)
        Me.txtReferenceColumnLabel.Name = "txtReferenceColumnLabel"
        Me.txtReferenceColumnLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtReferenceColumnLabel.TabIndex = 52
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(26, 165)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(183, 19)
        Me.Label9.TabIndex = 51
        Me.Label9.Text = "Setpoint Column Label"
        '
        'txtSetpointColumnLabel
        '
        Me.txtSetpointColumnLabel.Location = New System.Drawing.Point(269, 162)
        Me.txtSetpointColumnLabel.Name = "txtSetpointColumnLabel"
        Me.txtSetpointColumnLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtSetpointColumnLabel.TabIndex = 50
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(27, 66)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(172, 19)
        Me.Label11.TabIndex = 47
        Me.Label11.Text = "Capture Button Label"
        '
        'txtLoadNextButtonLabel
        '
        Me.txtLoadNextButtonLabel.Location = New System.Drawing.Point(269, 127)
        Me.txtLoadNextButtonLabel.Name = "txtLoadNextButtonLabel"
        Me.txtLoadNextButtonLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtLoadNextButtonLabel.TabIndex = 46
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(556, 34)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(197, 19)
        Me.Label12.TabIndex = 55
        Me.Label12.Text = "Reference Column Label"
        '
        'txtNextColumnLabel
        '
        Me.txtNextColumnLabel.Location = New System.Drawing.Point(798, 63)
        Me.txtNextColumnLabel.Name = "txtNextColumnLabel"
        Me.txtNextColumnLabel.Size = New System.Drawing.Size(236, 26)
        Me.txtNextColumnLabel.TabIndex = 54
        '
        'txtRecipeManagerTitle
        '
        Me.txtRecipeManagerTitle.Location = New System.Drawing.Point(798, 95)
        Me.txtRecipeManagerTitle.Name = "txtRecipeManagerTitle"
        Me.txtRecipeManagerTitle.Size = New System.Drawing.Size(236, 26)
        Me.txtRecipeManagerTitle.TabIndex = 40
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(555, 98)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(209, 19)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Recipe Manager Title (N/A)"
        '
        'txtRecipeEditorTitle
        '
        Me.txtRecipeEditorTitle.Location = New System.Drawing.Point(798, 127)
        Me.txtRecipeEditorTitle.Name = "txtRecipeEditorTitle"
        Me.txtRecipeEditorTitle.Size = New System.Drawing.Size(236, 26)
        Me.txtRecipeEditorTitle.TabIndex = 48
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(555, 130)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(189, 19)
        Me.Label10.TabIndex = 49
        Me.Label10.Text = "Recipe Editor Title (N/A)"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(555, 162)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(237, 19)
        Me.Label13.TabIndex = 57
        Me.Label13.Text = "AutoMAX Handshake Bit (N/A)"
        '
        'txtAutoMAXHandshakeBit
        '
        Me.txtAutoMAXHandshakeBit.Location = New System.Drawing.Point(798, 159)
        Me.txtAutoMAXHandshakeBit.Name = "txtAutoMAXHandshakeBit"
        Me.txtAutoMAXHandshakeBit.Size = New System.Drawing.Size(236, 26)
        Me.txtAutoMAXHandshakeBit.TabIndex = 56
        '
        'frmRecipeConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1106, 518)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.txtAutoMAXHandshakeBit)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtNextColumnLabel)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtReferenceColumnLabel)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtSetpointColumnLabel)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtRecipeEditorTitle)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtLoadNextButtonLabel)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtDownloadButtonLabel)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtCaptureButtonLabel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtRecipeManagerTitle)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtAutoMAXDownloadBit)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnSaveGeneral)
        Me.Controls.Add(Me.lblMaxDataColumns)
        Me.Controls.Add(Me.btnAddDataColumn)
        Me.Controls.Add(Me.chkSigmaFormatString)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.oDataGridView)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmRecipeConfiguration"
        Me.Text = "Recipe Configuration"
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents oDataGridView As DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents oBindingSource As BindingSource
    Friend WithEvents Label2 As Label
    Friend WithEvents chkSigmaFormatString As CheckBox
    Friend WithEvents btnAddDataColumn As Button
    Friend WithEvents lblMaxDataColumns As Label
    Friend WithEvents btnSaveGeneral As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents txtAutoMAXDownloadBit As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtDownloadButtonLabel As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtCaptureButtonLabel As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtReferenceColumnLabel As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtSetpointColumnLabel As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents txtLoadNextButtonLabel As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents txtNextColumnLabel As TextBox
    Friend WithEvents txtRecipeManagerTitle As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtRecipeEditorTitle As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents txtAutoMAXHandshakeBit As TextBox
End Class
