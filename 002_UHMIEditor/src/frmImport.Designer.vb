<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkWrite = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rdoCustomStandard = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rdoCustomSimple = New System.Windows.Forms.RadioButton()
        Me.chkSkipRow = New System.Windows.Forms.CheckBox()
        Me.rdoStandard = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(953, 7)
        Me.btnOpenFile.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(54, 26)
        Me.btnOpenFile.TabIndex = 0
        Me.btnOpenFile.Text = "..."
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(187, 7)
        Me.txtFileName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(755, 26)
        Me.txtFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 19)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Tag File To Import:"
        '
        'chkWrite
        '
        Me.chkWrite.AutoSize = True
        Me.chkWrite.Location = New System.Drawing.Point(159, 425)
        Me.chkWrite.Margin = New System.Windows.Forms.Padding(4)
        Me.chkWrite.Name = "chkWrite"
        Me.chkWrite.Size = New System.Drawing.Size(251, 23)
        Me.chkWrite.TabIndex = 3
        Me.chkWrite.Text = "These tags are UHMI Writable"
        Me.chkWrite.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(520, 53)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(113, 33)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOk.Location = New System.Drawing.Point(399, 53)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(113, 33)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 426)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 19)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Options:"
        '
        'rdoCustomStandard
        '
        Me.rdoCustomStandard.AutoSize = True
        Me.rdoCustomStandard.Checked = True
        Me.rdoCustomStandard.Location = New System.Drawing.Point(159, 318)
        Me.rdoCustomStandard.Margin = New System.Windows.Forms.Padding(4)
        Me.rdoCustomStandard.Name = "rdoCustomStandard"
        Me.rdoCustomStandard.Size = New System.Drawing.Size(683, 23)
        Me.rdoCustomStandard.TabIndex = 7
        Me.rdoCustomStandard.TabStop = True
        Me.rdoCustomStandard.Text = ".CSV (Custom RSLogix Tag Export) TYPE,SCOPE,NAME,DESCRIPTION,TREND,UNITS"
        Me.rdoCustomStandard.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 290)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 19)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "File Format:"
        '
        'rdoCustomSimple
        '
        Me.rdoCustomSimple.AutoSize = True
        Me.rdoCustomSimple.Location = New System.Drawing.Point(159, 349)
        Me.rdoCustomSimple.Margin = New System.Windows.Forms.Padding(4)
        Me.rdoCustomSimple.Name = "rdoCustomSimple"
        Me.rdoCustomSimple.Size = New System.Drawing.Size(576, 23)
        Me.rdoCustomSimple.TabIndex = 11
        Me.rdoCustomSimple.Text = ".CSV (Custom RSLogix Tag Export) NAME,DESCRIPTION,TREND,UNITS"
        Me.rdoCustomSimple.UseVisualStyleBackColor = True
        '
        'chkSkipRow
        '
        Me.chkSkipRow.AutoSize = True
        Me.chkSkipRow.Location = New System.Drawing.Point(190, 380)
        Me.chkSkipRow.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSkipRow.Name = "chkSkipRow"
        Me.chkSkipRow.Size = New System.Drawing.Size(402, 23)
        Me.chkSkipRow.TabIndex = 12
        Me.chkSkipRow.Text = "Start import at row 2 (row 1 is header information)"
        Me.chkSkipRow.UseVisualStyleBackColor = True
        '
        'rdoStandard
        '
        Me.rdoStandard.AutoSize = True
        Me.rdoStandard.Location = New System.Drawing.Point(159, 287)
        Me.rdoStandard.Margin = New System.Windows.Forms.Padding(4)
        Me.rdoStandard.Name = "rdoStandard"
        Me.rdoStandard.Size = New System.Drawing.Size(506, 23)
        Me.rdoStandard.TabIndex = 13
        Me.rdoStandard.Text = ".CSV (Standard RSLogix Tag Export) Unwanted Tags Removed"
        Me.rdoStandard.UseVisualStyleBackColor = True
        '
        'frmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1039, 532)
        Me.Controls.Add(Me.rdoStandard)
        Me.Controls.Add(Me.chkSkipRow)
        Me.Controls.Add(Me.rdoCustomSimple)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.rdoCustomStandard)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.chkWrite)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmImport"
        Me.Text = "Import"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOpenFile As Button
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents chkWrite As CheckBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents rdoCustomStandard As RadioButton
    Friend WithEvents Label3 As Label
    Friend WithEvents rdoCustomSimple As RadioButton
    Friend WithEvents chkSkipRow As CheckBox
    Friend WithEvents rdoStandard As RadioButton
End Class
