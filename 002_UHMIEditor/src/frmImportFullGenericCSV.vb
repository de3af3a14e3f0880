Imports System.ComponentModel
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Math
Imports System.Threading.Thread
Imports System.Xml.XPath
Imports FendaTo.Common.PO_Common
Imports FendaTo.Common.PO_Error
Imports FendaTo.UHMIControls
Imports FendaTo.CustomControls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False the call comes from the finalizer, and managed objects must
            ' not be touched then.
            If disposing AndAlso components IsNot Nothing Then
                ' Only components registered in the designer container are disposed here, while
                ' the child controls are disposed by the base Form through its Controls
                ' collection.
                components.Dispose()
            End If
        Finally
            ' The base form is disposed in Finally so its window handle is still released if
            ' disposing the component container throws.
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
        Me.chkFeedbackOverviews = New System.Windows.Forms.CheckBox()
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkBackup = New System.Windows.Forms.CheckBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.txtErrorCount = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.chkDriveOverviewInteractive = New System.Windows.Forms.CheckBox()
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
        Me.txtFileName.Size = New System.Drawing.Size(793, 22)
        Me.txtFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "File To Import:"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(91, 10)
        Me.btnGo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(79, 28)
        Me.btnGo.TabIndex = 5
        Me.btnGo.Text = "Import"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkDriveOverviewInteractive)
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
        Me.Panel1.Size = New System.Drawing.Size(1192, 139)
        Me.Panel1.TabIndex = 6
        '
        'chkFeedbackOverviews
        '
        Me.chkFeedbackOverviews.AutoSize = True
        Me.chkFeedbackOverviews.Location = New System.Drawing.Point(609, 106)
        Me.chkFeedbackOverviews.Name = "chkFeedbackOverviews"
        Me.chkFeedbackOverviews.Size = New System.Drawing.Size(181, 20)
        Me.chkFeedbackOverviews.TabIndex = 22
        Me.chkFeedbackOverviews.Text = "Feedback Values Overview"
        Me.chkFeedbackOverviews.UseVisualStyleBackColor = True
        '
        'chkMinMaxOverview
        '
        Me.chkMinMaxOverview.AutoSize = True
        Me.chkMinMaxOverview.Location = New System.Drawing.Point(609, 80)
        Me.chkMinMaxOverview.Name = "chkMinMaxOverview"
        Me.chkMinMaxOverview.Size = New System.Drawing.Size(131, 20)
        Me.chkMinMaxOverview.TabIndex = 21
        Me.chkMinMaxOverview.Text = "Min/Max Overview"
        Me.chkMinMaxOverview.UseVisualStyleBackColor = True
        '
        'chkUserDefinedDriveDiagnostics
        '
        Me.chkUserDefinedDriveDiagnostics.AutoSize = True
        Me.chkUserDefinedDriveDiagnostics.Location = New System.Drawing.Point(609, 54)
        Me.chkUserDefinedDriveDiagnostics.Name = "chkUserDefinedDriveDiagnostics"
        Me.chkUserDefinedDriveDiagnostics.Size = New System.Drawing.Size(205, 20)
        Me.chkUserDefinedDriveDiagnostics.TabIndex = 20
        Me.chkUserDefinedDriveDiagnostics.Text = "User Defined Drive Diagnostics"
        Me.chkUserDefinedDriveDiagnostics.UseVisualStyleBackColor = True
        '
        'chkTrends
        '
        Me.chkTrends.AutoSize = True
        Me.chkTrends.Location = New System.Drawing.Point(478, 80)
        Me.chkTrends.Name = "chkTrends"
        Me.chkTrends.Size = New System.Drawing.Size(66, 20)
        Me.chkTrends.TabIndex = 10
        Me.chkTrends.Text = "Trends"
        Me.chkTrends.UseVisualStyleBackColor = True
        '
        'chkUsers
        '
        Me.chkUsers.AutoSize = True
        Me.chkUsers.Location = New System.Drawing.Point(385, 80)
        Me.chkUsers.Name = "chkUsers"
        Me.chkUsers.Size = New System.Drawing.Size(61, 20)
        Me.chkUsers.TabIndex = 9
        Me.chkUsers.Text = "Users"
        Me.chkUsers.UseVisualStyleBackColor = True
        '
        'chkPermissives
        '
        Me.chkPermissives.AutoSize = True
        Me.chkPermissives.Location = New System.Drawing.Point(266, 80)
        Me.chkPermissives.Name = "chkPermissives"
        Me.chkPermissives.Size = New System.Drawing.Size(97, 20)
        Me.chkPermissives.TabIndex = 8
        Me.chkPermissives.Text = "Permissives"
        Me.chkPermissives.UseVisualStyleBackColor = True
        '
        'chkDriveOverview
        '
        Me.chkDriveOverview.AutoSize = True
        Me.chkDriveOverview.Checked = True
        Me.chkDriveOverview.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDriveOverview.Location = New System.Drawing.Point(128, 80)
        Me.chkDriveOverview.Name = "chkDriveOverview"
        Me.chkDriveOverview.Size = New System.Drawing.Size(109, 20)
        Me.chkDriveOverview.TabIndex = 7
        Me.chkDriveOverview.Text = "Drive Overview"
        Me.chkDriveOverview.UseVisualStyleBackColor = True
        '
        'chkEventCategories
        '
        Me.chkEventCategories.AutoSize = True
        Me.chkEventCategories.Location = New System.Drawing.Point(478, 54)
        Me.chkEventCategories.Name = "chkEventCategories"
        Me.chkEventCategories.Size = New System.Drawing.Size(125, 20)
        Me.chkEventCategories.TabIndex = 6
        Me.chkEventCategories.Text = "Event Categories"
        Me.chkEventCategories.UseVisualStyleBackColor = True
        '
        'chkMessages
        '
        Me.chkMessages.AutoSize = True
        Me.chkMessages.Location = New System.Drawing.Point(385, 54)
        Me.chkMessages.Name = "chkMessages"
        Me.chkMessages.Size = New System.Drawing.Size(87, 20)
        Me.chkMessages.TabIndex = 5
        Me.chkMessages.Text = "Messages"
        Me.chkMessages.UseVisualStyleBackColor = True
        '
        'chkGroups
        '
        Me.chkGroups.AutoSize = True
        Me.chkGroups.Location = New System.Drawing.Point(266, 54)
        Me.chkGroups.Name = "chkGroups"
        Me.chkGroups.Size = New System.Drawing.Size(69, 20)
        Me.chkGroups.TabIndex = 4
        Me.chkGroups.Text = "Groups"
        Me.chkGroups.UseVisualStyleBackColor = True
        '
        'chkTags
        '
        Me.chkTags.AutoSize = True
        Me.chkTags.Checked = True
        Me.chkTags.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTags.Location = New System.Drawing.Point(128, 54)
        Me.chkTags.Name = "chkTags"
        Me.chkTags.Size = New System.Drawing.Size(54, 20)
        Me.chkTags.TabIndex = 3
        Me.chkTags.Text = "Tags"
        Me.chkTags.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(103, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(793, 13)
        Me.Panel4.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(103, 137)
        Me.Panel3.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 35)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Objects To Import:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Controls.Add(Me.chkBackup)
        Me.Panel2.Controls.Add(Me.btnOpenFile)
        Me.Panel2.Controls.Add(Me.btnGo)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(896, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(294, 137)
        Me.Panel2.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(89, 46)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(79, 28)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkBackup
        '
        Me.chkBackup.AutoSize = True
        Me.chkBackup.Location = New System.Drawing.Point(189, 15)
        Me.chkBackup.Name = "chkBackup"
        Me.chkBackup.Size = New System.Drawing.Size(71, 20)
        Me.chkBackup.TabIndex = 6
        Me.chkBackup.Text = "Backup"
        Me.chkBackup.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 139)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1192, 47)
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
        Me.Panel6.Controls.Add(Me.txtErrorCount)
        Me.Panel6.Controls.Add(Me.Label4)
        Me.Panel6.Controls.Add(Me.Button1)
        Me.Panel6.Controls.Add(Me.Button2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(749, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(443, 47)
        Me.Panel6.TabIndex = 1
        '
        'txtErrorCount
        '
        Me.txtErrorCount.AutoSize = True
        Me.txtErrorCount.Location = New System.Drawing.Point(119, 13)
        Me.txtErrorCount.Name = "txtErrorCount"
        Me.txtErrorCount.Size = New System.Drawing.Size(15, 16)
        Me.txtErrorCount.TabIndex = 8
        Me.txtErrorCount.Text = "0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Error Count"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(199, 7)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(113, 28)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Next Error"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(318, 7)
        Me.Button2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(113, 28)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Previous Error"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(0, 186)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(1192, 306)
        Me.txtLog.TabIndex = 9
        Me.txtLog.Text = ""
        '
        'chkDriveOverviewInteractive
        '
        Me.chkDriveOverviewInteractive.AutoSize = True
        Me.chkDriveOverviewInteractive.Location = New System.Drawing.Point(151, 94)
        Me.chkDriveOverviewInteractive.Name = "chkDriveOverviewInteractive"
        Me.chkDriveOverviewInteractive.Size = New System.Drawing.Size(85, 20)
        Me.chkDriveOverviewInteractive.TabIndex = 23
        Me.chkDriveOverviewInteractive.Text = "Interactive"
        Me.chkDriveOverviewInteractive.UseVisualStyleBackColor = True
        '
        'frmImportFullGenericCSV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1192, 492)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmImportFullGenericCSV"
        Me.Text = "Import"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' The open, Import and Cancel buttons sit in Panel2, which is docked right and 294 pixels
    ''' wide, so they stay at the right edge whatever the file path length.
    ''' </summary>
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    ''' <summary>
    ''' Panel1 adds this box before Panel4, Panel3 and Panel2, and WinForms docks the later-added
    ''' controls first. So Panel2 takes the right, Panel3 the left 103 pixels, and Panel4 the top 13
    ''' pixels. Of the 1190-pixel client width inside the single border, that leaves 1190 - 103 -
    ''' 294 = 793 for this box, at (103, 13).
    ''' </summary>
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Button1 and Button2 keep their generic names; their captions make them Next Error and
    ''' Previous Error.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents chkBackup As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkEventCategories As System.Windows.Forms.CheckBox
    Friend WithEvents chkMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkGroups As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Tags and Drive Overview are the only object boxes that start checked; every other import
    ''' choice starts cleared.
    ''' </summary>
    Friend WithEvents chkTags As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrends As System.Windows.Forms.CheckBox
    Friend WithEvents chkUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkPermissives As System.Windows.Forms.CheckBox
    Friend WithEvents chkDriveOverview As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Cancel starts disabled, so it cannot be clicked until code enables it.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkUserDefinedDriveDiagnostics As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' This is a Label despite its prefix, and its text starts at "0".
    ''' </summary>
    Friend WithEvents txtErrorCount As System.Windows.Forms.Label
    ''' <summary>
    ''' The log is added to the form before Panel5 and Panel1, so it is docked last and fills the
    ''' rest. That is 492 - 139 - 47 = 306 pixels high.
    ''' </summary>
    Friend WithEvents txtLog As System.Windows.Forms.RichTextBox
    Friend WithEvents chkMinMaxOverview As CheckBox
    Friend WithEvents chkFeedbackOverviews As CheckBox
    ''' <summary>
    ''' This box is added first to Panel1 and placed indented under Drive Overview, at (151, 94).
    ''' </summary>
    Friend WithEvents chkDriveOverviewInteractive As CheckBox

#Region "Variables"

#End Region

End Class
