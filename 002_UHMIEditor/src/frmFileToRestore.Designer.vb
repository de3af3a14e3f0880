<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileToRestore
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
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rdoCurrent = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rdoBackup = New System.Windows.Forms.RadioButton()
        Me.rdoNew = New System.Windows.Forms.RadioButton()
        Me.txtNew = New System.Windows.Forms.TextBox()
        Me.rdoOther = New System.Windows.Forms.RadioButton()
        Me.cboOther = New System.Windows.Forms.ComboBox()
        Me.btnSelectSQLServer = New System.Windows.Forms.Button()
        Me.chkConnect = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnRestore
        '
        Me.btnRestore.Location = New System.Drawing.Point(22, 222)
        Me.btnRestore.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(111, 34)
        Me.btnRestore.TabIndex = 0
        Me.btnRestore.Text = "Restore"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(168, 19)
        Me.txtFileName.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(775, 26)
        Me.txtFileName.TabIndex = 4
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(953, 19)
        Me.btnOpenFile.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(63, 32)
        Me.btnOpenFile.TabIndex = 3
        Me.btnOpenFile.Text = "..."
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 23)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 19)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "File To Restore:"
        '
        'rdoCurrent
        '
        Me.rdoCurrent.AutoSize = True
        Me.rdoCurrent.Checked = True
        Me.rdoCurrent.Location = New System.Drawing.Point(216, 72)
        Me.rdoCurrent.Name = "rdoCurrent"
        Me.rdoCurrent.Size = New System.Drawing.Size(99, 23)
        Me.rdoCurrent.TabIndex = 6
        Me.rdoCurrent.TabStop = True
        Me.rdoCurrent.Text = "Current ()"
        Me.rdoCurrent.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 74)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(178, 19)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Destination Database:"
        '
        'rdoBackup
        '
        Me.rdoBackup.AutoSize = True
        Me.rdoBackup.Location = New System.Drawing.Point(216, 101)
        Me.rdoBackup.Name = "rdoBackup"
        Me.rdoBackup.Size = New System.Drawing.Size(202, 23)
        Me.rdoBackup.TabIndex = 8
        Me.rdoBackup.TabStop = True
        Me.rdoBackup.Text = "From Backup File (N/A)"
        Me.rdoBackup.UseVisualStyleBackColor = True
        '
        'rdoNew
        '
        Me.rdoNew.AutoSize = True
        Me.rdoNew.Location = New System.Drawing.Point(219, 158)
        Me.rdoNew.Name = "rdoNew"
        Me.rdoNew.Size = New System.Drawing.Size(61, 23)
        Me.rdoNew.TabIndex = 9
        Me.rdoNew.TabStop = True
        Me.rdoNew.Text = "New"
        Me.rdoNew.UseVisualStyleBackColor = True
        '
        'txtNew
        '
        Me.txtNew.Location = New System.Drawing.Point(295, 157)
        Me.txtNew.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.txtNew.Name = "txtNew"
        Me.txtNew.Size = New System.Drawing.Size(325, 26)
        Me.txtNew.TabIndex = 10
        '
        'rdoOther
        '
        Me.rdoOther.AutoSize = True
        Me.rdoOther.Location = New System.Drawing.Point(219, 130)
        Me.rdoOther.Name = "rdoOther"
        Me.rdoOther.Size = New System.Drawing.Size(69, 23)
        Me.rdoOther.TabIndex = 11
        Me.rdoOther.TabStop = True
        Me.rdoOther.Text = "Other"
        Me.rdoOther.UseVisualStyleBackColor = True
        '
        'cboOther
        '
        Me.cboOther.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOther.FormattingEnabled = True
        Me.cboOther.Location = New System.Drawing.Point(295, 127)
        Me.cboOther.Name = "cboOther"
        Me.cboOther.Size = New System.Drawing.Size(325, 27)
        Me.cboOther.TabIndex = 12
        '
        'btnSelectSQLServer
        '
        Me.btnSelectSQLServer.Location = New System.Drawing.Point(798, 61)
        Me.btnSelectSQLServer.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btnSelectSQLServer.Name = "btnSelectSQLServer"
        Me.btnSelectSQLServer.Size = New System.Drawing.Size(218, 34)
        Me.btnSelectSQLServer.TabIndex = 13
        Me.btnSelectSQLServer.Text = "Select SQL Server"
        Me.btnSelectSQLServer.Visible = False
        '
        'chkConnect
        '
        Me.chkConnect.AutoSize = True
        Me.chkConnect.Checked = True
        Me.chkConnect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConnect.Location = New System.Drawing.Point(22, 192)
        Me.chkConnect.Name = "chkConnect"
        Me.chkConnect.Size = New System.Drawing.Size(282, 23)
        Me.chkConnect.TabIndex = 14
        Me.chkConnect.Text = "Connect to database after restore"
        Me.chkConnect.UseVisualStyleBackColor = True
        '
        'frmFileToRestore
        '
        Me.AcceptButton = Me.btnRestore
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1037, 279)
        Me.Controls.Add(Me.chkConnect)
        Me.Controls.Add(Me.btnSelectSQLServer)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.cboOther)
        Me.Controls.Add(Me.rdoOther)
        Me.Controls.Add(Me.txtNew)
        Me.Controls.Add(Me.rdoNew)
        Me.Controls.Add(Me.rdoBackup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.rdoCurrent)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFileToRestore"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File To Restore"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rdoBackup As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNew As System.Windows.Forms.RadioButton
    Friend WithEvents txtNew As System.Windows.Forms.TextBox
    Friend WithEvents rdoOther As System.Windows.Forms.RadioButton
    Friend WithEvents cboOther As System.Windows.Forms.ComboBox
    Friend WithEvents btnSelectSQLServer As System.Windows.Forms.Button
    Friend WithEvents chkConnect As System.Windows.Forms.CheckBox

End Class
