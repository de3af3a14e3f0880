<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportFullGenericCSV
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
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkMinMaxOverview = New System.Windows.Forms.CheckBox()
        Me.chkUserDefinedDriveDiagnostics = New System.Windows.Forms.CheckBox()
        Me.chkTrends = New System.Windows.Forms.CheckBox()
        Me.chkUsers = New System.Windows.Forms.CheckBox()
        Me.chkPermissives = New System.Windows.Forms.CheckBox()
        Me.chkDriveOverview = New System.Windows.Forms.CheckBox()
        Me.chkEventCategories = New System.Windows.Forms.CheckBox()
        Me.chkMessages = New System.Windows.Forms.CheckBox()
        Me.chkGroups = New System.Windows.Forms.CheckBox()
        Me.chkTags = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.chkFeedbackOverviews = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(6, 10)
        Me.btnOpenFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(79, 28)
        Me.btnOpenFile.TabIndex = 0
        Me.btnOpenFile.Text = "..."
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        Me.txtFileName.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtFileName.Location = New System.Drawing.Point(103, 13)
        Me.txtFileName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(803, 22)
        Me.txtFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "File To Export:"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(91, 10)
        Me.btnGo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(79, 28)
        Me.btnGo.TabIndex = 5
        Me.btnGo.Text = "Export"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkFeedbackOverviews)
        Me.Panel1.Controls.Add(Me.chkMinMaxOverview)
        Me.Panel1.Controls.Add(Me.chkUserDefinedDriveDiagnostics)
        Me.Panel1.Controls.Add(Me.chkTrends)
        Me.Panel1.Controls.Add(Me.chkUsers)
        Me.Panel1.Controls.Add(Me.chkPermissives)
        Me.Panel1.Controls.Add(Me.chkDriveOverview)
        Me.Panel1.Controls.Add(Me.chkEventCategories)
        Me.Panel1.Controls.Add(Me.chkMessages)
        Me.Panel1.Controls.Add(Me.chkGroups)
        Me.Panel1.Controls.Add(Me.chkTags)
        Me.Panel1.Controls.Add(Me.txtFileName)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1086, 134)
        Me.Panel1.TabIndex = 6
        '
        'chkMinMaxOverview
        '
        Me.chkMinMaxOverview.AutoSize = True
        Me.chkMinMaxOverview.Location = New System.Drawing.Point(600, 79)
        Me.chkMinMaxOverview.Name = "chkMinMaxOverview"
        Me.chkMinMaxOverview.Size = New System.Drawing.Size(131, 20)
        Me.chkMinMaxOverview.TabIndex = 20
        Me.chkMinMaxOverview.Text = "Min/Max Overview"
        Me.chkMinMaxOverview.UseVisualStyleBackColor = True
        '
        'chkUserDefinedDriveDiagnostics
        '
        Me.chkUserDefinedDriveDiagnostics.AutoSize = True
        Me.chkUserDefinedDriveDiagnostics.Location = New System.Drawing.Point(600, 53)
        Me.chkUserDefinedDriveDiagnostics.Name = "chkUserDefinedDriveDiagnostics"
        Me.chkUserDefinedDriveDiagnostics.Size = New System.Drawing.Size(205, 20)
        Me.chkUserDefinedDriveDiagnostics.TabIndex = 19
        Me.chkUserDefinedDriveDiagnostics.Text = "User Defined Drive Diagnostics"
        Me.chkUserDefinedDriveDiagnostics.UseVisualStyleBackColor = True
        '
        'chkTrends
        '
        Me.chkTrends.AutoSize = True
        Me.chkTrends.Location = New System.Drawing.Point(469, 79)
        Me.chkTrends.Name = "chkTrends"
        Me.chkTrends.Size = New System.Drawing.Size(66, 20)
        Me.chkTrends.TabIndex = 18
        Me.chkTrends.Text = "Trends"
        Me.chkTrends.UseVisualStyleBackColor = True
        '
        'chkUsers
        '
        Me.chkUsers.AutoSize = True
        Me.chkUsers.Location = New System.Drawing.Point(376, 79)
        Me.chkUsers.Name = "chkUsers"
        Me.chkUsers.Size = New System.Drawing.Size(61, 20)
        Me.chkUsers.TabIndex = 17
        Me.chkUsers.Text = "Users"
        Me.chkUsers.UseVisualStyleBackColor = True
        '
        'chkPermissives
        '
        Me.chkPermissives.AutoSize = True
        Me.chkPermissives.Location = New System.Drawing.Point(257, 79)
        Me.chkPermissives.Name = "chkPermissives"
        Me.chkPermissives.Size = New System.Drawing.Size(97, 20)
        Me.chkPermissives.TabIndex = 16
        Me.chkPermissives.Text = "Permissives"
        Me.chkPermissives.UseVisualStyleBackColor = True
        '
        'chkDriveOverview
        '
        Me.chkDriveOverview.AutoSize = True
        Me.chkDriveOverview.Checked = True
        Me.chkDriveOverview.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDriveOverview.Location = New System.Drawing.Point(119, 79)
        Me.chkDriveOverview.Name = "chkDriveOverview"
        Me.chkDriveOverview.Size = New System.Drawing.Size(109, 20)
        Me.chkDriveOverview.TabIndex = 15
        Me.chkDriveOverview.Text = "Drive Overview"
        Me.chkDriveOverview.UseVisualStyleBackColor = True
        '
        'chkEventCategories
        '
        Me.chkEventCategories.AutoSize = True
        Me.chkEventCategories.Location = New System.Drawing.Point(469, 53)
        Me.chkEventCategories.Name = "chkEventCategories"
        Me.chkEventCategories.Size = New System.Drawing.Size(125, 20)
        Me.chkEventCategories.TabIndex = 14
        Me.chkEventCategories.Text = "Event Categories"
        Me.chkEventCategories.UseVisualStyleBackColor = True
        '
        'chkMessages
        '
        Me.chkMessages.AutoSize = True
        Me.chkMessages.Location = New System.Drawing.Point(376, 53)
        Me.chkMessages.Name = "chkMessages"
        Me.chkMessages.Size = New System.Drawing.Size(87, 20)
        Me.chkMessages.TabIndex = 13
        Me.chkMessages.Text = "Messages"
        Me.chkMessages.UseVisualStyleBackColor = True
        '
        'chkGroups
        '
        Me.chkGroups.AutoSize = True
        Me.chkGroups.Location = New System.Drawing.Point(257, 53)
        Me.chkGroups.Name = "chkGroups"
        Me.chkGroups.Size = New System.Drawing.Size(69, 20)
        Me.chkGroups.TabIndex = 12
        Me.chkGroups.Text = "Groups"
        Me.chkGroups.UseVisualStyleBackColor = True
        '
        'chkTags
        '
        Me.chkTags.AutoSize = True
        Me.chkTags.Checked = True
        Me.chkTags.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTags.Location = New System.Drawing.Point(119, 53)
        Me.chkTags.Name = "chkTags"
        Me.chkTags.Size = New System.Drawing.Size(54, 20)
        Me.chkTags.TabIndex = 11
        Me.chkTags.Text = "Tags"
        Me.chkTags.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(103, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(803, 13)
        Me.Panel4.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(103, 132)
        Me.Panel3.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 35)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Objects To Export:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOpenFile)
        Me.Panel2.Controls.Add(Me.btnGo)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(906, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(178, 132)
        Me.Panel2.TabIndex = 0
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(0, 181)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(1086, 139)
        Me.txtLog.TabIndex = 7
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 134)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1086, 47)
        Me.Panel5.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Log:"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Button1)
        Me.Panel6.Controls.Add(Me.Button2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(840, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(246, 47)
        Me.Panel6.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(6, 10)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(113, 28)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Next Error"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(125, 10)
        Me.Button2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(113, 28)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Previous Error"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'chkFeedbackOverviews
        '
        Me.chkFeedbackOverviews.AutoSize = True
        Me.chkFeedbackOverviews.Location = New System.Drawing.Point(600, 105)
        Me.chkFeedbackOverviews.Name = "chkFeedbackOverviews"
        Me.chkFeedbackOverviews.Size = New System.Drawing.Size(181, 20)
        Me.chkFeedbackOverviews.TabIndex = 21
        Me.chkFeedbackOverviews.Text = "Feedback Values Overview"
        Me.chkFeedbackOverviews.UseVisualStyleBackColor = True
        '
        'frmExportFullGenericCSV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1086, 320)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmExportFullGenericCSV"
        Me.Text = "Export"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents chkTrends As System.Windows.Forms.CheckBox
    Friend WithEvents chkUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkPermissives As System.Windows.Forms.CheckBox
    Friend WithEvents chkDriveOverview As System.Windows.Forms.CheckBox
    Friend WithEvents chkEventCategories As System.Windows.Forms.CheckBox
    Friend WithEvents chkMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkGroups As System.Windows.Forms.CheckBox
    Friend WithEvents chkTags As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkUserDefinedDriveDiagnostics As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinMaxOverview As System.Windows.Forms.CheckBox
    Friend WithEvents chkFeedbackOverviews As System.Windows.Forms.CheckBox
End Class
