<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportSLC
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.btnOpenFolder = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblVerify = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboSigma = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboPcLink = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lvMessages = New System.Windows.Forms.ListView()
        Me.btnNone = New System.Windows.Forms.Button()
        Me.btnAll = New System.Windows.Forms.Button()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 14)
        Me.Label1.Size = New System.Drawing.Size(145, 16)
        Me.Label1.Text = "SIGMA System Folder:"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(164, 11)
        Me.txtFolder.Size = New System.Drawing.Size(498, 22)
        Me.txtFolder.ReadOnly = True
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.TabIndex = 1
        '
        'btnOpenFolder
        '
        Me.btnOpenFolder.Location = New System.Drawing.Point(668, 11)
        Me.btnOpenFolder.Size = New System.Drawing.Size(38, 22)
        Me.btnOpenFolder.Text = "..."
        Me.btnOpenFolder.UseVisualStyleBackColor = True
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 44)
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.Text = "Description:"
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 3
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(164, 44)
        Me.lblDescription.Size = New System.Drawing.Size(0, 16)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 68)
        Me.Label5.Size = New System.Drawing.Size(61, 16)
        Me.Label5.Text = "Verified:"
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 5
        '
        'lblVerify
        '
        Me.lblVerify.AutoSize = True
        Me.lblVerify.Location = New System.Drawing.Point(164, 68)
        Me.lblVerify.Size = New System.Drawing.Size(0, 16)
        Me.lblVerify.Name = "lblVerify"
        Me.lblVerify.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 97)
        Me.Label6.Size = New System.Drawing.Size(49, 16)
        Me.Label6.Text = "SIGMA:"
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 7
        '
        'cboSigma
        '
        Me.cboSigma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSigma.Location = New System.Drawing.Point(164, 94)
        Me.cboSigma.Size = New System.Drawing.Size(160, 24)
        Me.cboSigma.Name = "cboSigma"
        Me.cboSigma.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(346, 97)
        Me.Label7.Size = New System.Drawing.Size(98, 16)
        Me.Label7.Text = "PC-Link Card:"
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 9
        '
        'cboPcLink
        '
        Me.cboPcLink.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPcLink.Location = New System.Drawing.Point(450, 94)
        Me.cboPcLink.Size = New System.Drawing.Size(160, 24)
        Me.cboPcLink.Name = "cboPcLink"
        Me.cboPcLink.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 128)
        Me.Label2.Size = New System.Drawing.Size(179, 16)
        Me.Label2.Text = "SLC Messages To Import Into"
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 11
        '
        'lvMessages
        '
        Me.lvMessages.CheckBoxes = True
        Me.lvMessages.Location = New System.Drawing.Point(16, 147)
        Me.lvMessages.Size = New System.Drawing.Size(690, 170)
        Me.lvMessages.UseCompatibleStateImageBehavior = False
        Me.lvMessages.View = System.Windows.Forms.View.Details
        Me.lvMessages.Name = "lvMessages"
        Me.lvMessages.TabIndex = 12
        '
        'btnNone
        '
        Me.btnNone.Location = New System.Drawing.Point(16, 323)
        Me.btnNone.Size = New System.Drawing.Size(79, 28)
        Me.btnNone.Text = "None"
        Me.btnNone.UseVisualStyleBackColor = True
        Me.btnNone.Name = "btnNone"
        Me.btnNone.TabIndex = 13
        '
        'btnAll
        '
        Me.btnAll.Location = New System.Drawing.Point(101, 323)
        Me.btnAll.Size = New System.Drawing.Size(79, 28)
        Me.btnAll.Text = "All"
        Me.btnAll.UseVisualStyleBackColor = True
        Me.btnAll.Name = "btnAll"
        Me.btnAll.TabIndex = 14
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(627, 323)
        Me.btnGo.Size = New System.Drawing.Size(79, 28)
        Me.btnGo.Text = "Import"
        Me.btnGo.UseVisualStyleBackColor = True
        Me.btnGo.Name = "btnGo"
        Me.btnGo.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 362)
        Me.Label3.Size = New System.Drawing.Size(33, 16)
        Me.Label3.Text = "Log:"
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 16
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtLog)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(723, 647)
        Me.Panel1.TabIndex = 20
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(0, 384)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(723, 263)
        Me.txtLog.TabIndex = 22
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.txtFolder)
        Me.Panel2.Controls.Add(Me.btnOpenFolder)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.lblDescription)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.lblVerify)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.cboSigma)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.cboPcLink)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.lvMessages)
        Me.Panel2.Controls.Add(Me.btnNone)
        Me.Panel2.Controls.Add(Me.btnAll)
        Me.Panel2.Controls.Add(Me.btnGo)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(723, 384)
        Me.Panel2.TabIndex = 21
        '
        'frmImportSLC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 647)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmImportSLC"
        Me.Text = "Import from SLC Source Files"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnOpenFolder As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblVerify As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboSigma As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboPcLink As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lvMessages As System.Windows.Forms.ListView
    Friend WithEvents btnNone As System.Windows.Forms.Button
    Friend WithEvents btnAll As System.Windows.Forms.Button
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
End Class
