<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectServer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If bDirty AndAlso oTreeNodeServerCurrent IsNot Nothing Then
                    oTreeNodeServerCurrent.Save()
                End If
            End If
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
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tvServers = New System.Windows.Forms.TreeView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.lblDataDirectories = New System.Windows.Forms.Label()
        Me.lblEvent = New System.Windows.Forms.Label()
        Me.txtEventDirectory = New System.Windows.Forms.TextBox()
        Me.lblTrendConfig = New System.Windows.Forms.Label()
        Me.txtTrendConfigDirectory = New System.Windows.Forms.TextBox()
        Me.lblReducedTrend = New System.Windows.Forms.Label()
        Me.txtReducedTrendDirectory = New System.Windows.Forms.TextBox()
        Me.lblRawTrend = New System.Windows.Forms.Label()
        Me.txtRawTrendDirectory = New System.Windows.Forms.TextBox()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.btnRawTrend = New System.Windows.Forms.Button()
        Me.btnReducedTrend = New System.Windows.Forms.Button()
        Me.btnTrendConfig = New System.Windows.Forms.Button()
        Me.btnEvents = New System.Windows.Forms.Button()
        Me.lblEventCount = New System.Windows.Forms.Label()
        Me.txtEventCount = New System.Windows.Forms.TextBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.lblShortName = New System.Windows.Forms.Label()
        Me.txtShortName = New System.Windows.Forms.TextBox()
        Me.btnSnapshot = New System.Windows.Forms.Button()
        Me.lblSnapshot = New System.Windows.Forms.Label()
        Me.txtSnapshotDirectory = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(16, 677)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 26)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "Select"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'tvServers
        '
        Me.tvServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvServers.HideSelection = False
        Me.tvServers.LabelEdit = True
        Me.tvServers.Location = New System.Drawing.Point(0, 0)
        Me.tvServers.Name = "tvServers"
        Me.tvServers.Size = New System.Drawing.Size(328, 340)
        Me.tvServers.TabIndex = 20
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(149, 19)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Current Database:"
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(167, 9)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(81, 19)
        Me.lblDatabase.TabIndex = 22
        Me.lblDatabase.Text = "Database"
        '
        'lblDataDirectories
        '
        Me.lblDataDirectories.AutoSize = True
        Me.lblDataDirectories.Location = New System.Drawing.Point(12, 86)
        Me.lblDataDirectories.Name = "lblDataDirectories"
        Me.lblDataDirectories.Size = New System.Drawing.Size(131, 19)
        Me.lblDataDirectories.TabIndex = 54
        Me.lblDataDirectories.Text = "Data Directories"
        '
        'lblEvent
        '
        Me.lblEvent.AutoSize = True
        Me.lblEvent.Location = New System.Drawing.Point(33, 211)
        Me.lblEvent.Name = "lblEvent"
        Me.lblEvent.Size = New System.Drawing.Size(53, 19)
        Me.lblEvent.TabIndex = 53
        Me.lblEvent.Text = "Event"
        '
        'txtEventDirectory
        '
        Me.txtEventDirectory.Location = New System.Drawing.Point(171, 208)
        Me.txtEventDirectory.Name = "txtEventDirectory"
        Me.txtEventDirectory.Size = New System.Drawing.Size(355, 26)
        Me.txtEventDirectory.TabIndex = 5
        '
        'lblTrendConfig
        '
        Me.lblTrendConfig.AutoSize = True
        Me.lblTrendConfig.Location = New System.Drawing.Point(33, 179)
        Me.lblTrendConfig.Name = "lblTrendConfig"
        Me.lblTrendConfig.Size = New System.Drawing.Size(108, 19)
        Me.lblTrendConfig.TabIndex = 51
        Me.lblTrendConfig.Text = "Trend Config"
        '
        'txtTrendConfigDirectory
        '
        Me.txtTrendConfigDirectory.Location = New System.Drawing.Point(171, 176)
        Me.txtTrendConfigDirectory.Name = "txtTrendConfigDirectory"
        Me.txtTrendConfigDirectory.Size = New System.Drawing.Size(355, 26)
        Me.txtTrendConfigDirectory.TabIndex = 4
        '
        'lblReducedTrend
        '
        Me.lblReducedTrend.AutoSize = True
        Me.lblReducedTrend.Location = New System.Drawing.Point(33, 147)
        Me.lblReducedTrend.Name = "lblReducedTrend"
        Me.lblReducedTrend.Size = New System.Drawing.Size(126, 19)
        Me.lblReducedTrend.TabIndex = 49
        Me.lblReducedTrend.Text = "Reduced Trend"
        '
        'txtReducedTrendDirectory
        '
        Me.txtReducedTrendDirectory.Location = New System.Drawing.Point(171, 144)
        Me.txtReducedTrendDirectory.Name = "txtReducedTrendDirectory"
        Me.txtReducedTrendDirectory.Size = New System.Drawing.Size(355, 26)
        Me.txtReducedTrendDirectory.TabIndex = 3
        '
        'lblRawTrend
        '
        Me.lblRawTrend.AutoSize = True
        Me.lblRawTrend.Location = New System.Drawing.Point(33, 119)
        Me.lblRawTrend.Name = "lblRawTrend"
        Me.lblRawTrend.Size = New System.Drawing.Size(91, 19)
        Me.lblRawTrend.TabIndex = 47
        Me.lblRawTrend.Text = "Raw Trend"
        '
        'txtRawTrendDirectory
        '
        Me.txtRawTrendDirectory.Location = New System.Drawing.Point(171, 112)
        Me.txtRawTrendDirectory.Name = "txtRawTrendDirectory"
        Me.txtRawTrendDirectory.Size = New System.Drawing.Size(355, 26)
        Me.txtRawTrendDirectory.TabIndex = 2
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(171, 11)
        Me.txtServerName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(355, 26)
        Me.txtServerName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(12, 14)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(53, 19)
        Me.lblName.TabIndex = 44
        Me.lblName.Text = "Name"
        '
        'btnRawTrend
        '
        Me.btnRawTrend.Location = New System.Drawing.Point(532, 113)
        Me.btnRawTrend.Name = "btnRawTrend"
        Me.btnRawTrend.Size = New System.Drawing.Size(39, 23)
        Me.btnRawTrend.TabIndex = 55
        Me.btnRawTrend.Text = "..."
        Me.btnRawTrend.UseVisualStyleBackColor = True
        Me.btnRawTrend.Visible = False
        '
        'btnReducedTrend
        '
        Me.btnReducedTrend.Location = New System.Drawing.Point(532, 145)
        Me.btnReducedTrend.Name = "btnReducedTrend"
        Me.btnReducedTrend.Size = New System.Drawing.Size(39, 23)
        Me.btnReducedTrend.TabIndex = 56
        Me.btnReducedTrend.Text = "..."
        Me.btnReducedTrend.UseVisualStyleBackColor = True
        Me.btnReducedTrend.Visible = False
        '
        'btnTrendConfig
        '
        Me.btnTrendConfig.Location = New System.Drawing.Point(532, 177)
        Me.btnTrendConfig.Name = "btnTrendConfig"
        Me.btnTrendConfig.Size = New System.Drawing.Size(39, 23)
        Me.btnTrendConfig.TabIndex = 57
        Me.btnTrendConfig.Text = "..."
        Me.btnTrendConfig.UseVisualStyleBackColor = True
        Me.btnTrendConfig.Visible = False
        '
        'btnEvents
        '
        Me.btnEvents.Location = New System.Drawing.Point(532, 209)
        Me.btnEvents.Name = "btnEvents"
        Me.btnEvents.Size = New System.Drawing.Size(39, 23)
        Me.btnEvents.TabIndex = 58
        Me.btnEvents.Text = "..."
        Me.btnEvents.UseVisualStyleBackColor = True
        Me.btnEvents.Visible = False
        '
        'lblEventCount
        '
        Me.lblEventCount.AutoSize = True
        Me.lblEventCount.Location = New System.Drawing.Point(12, 275)
        Me.lblEventCount.Name = "lblEventCount"
        Me.lblEventCount.Size = New System.Drawing.Size(104, 19)
        Me.lblEventCount.TabIndex = 59
        Me.lblEventCount.Text = "Event Count"
        '
        'txtEventCount
        '
        Me.txtEventCount.Location = New System.Drawing.Point(171, 272)
        Me.txtEventCount.Name = "txtEventCount"
        Me.txtEventCount.Size = New System.Drawing.Size(145, 26)
        Me.txtEventCount.TabIndex = 7
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(16, 55)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tvServers)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlInfo)
        Me.SplitContainer1.Size = New System.Drawing.Size(985, 340)
        Me.SplitContainer1.SplitterDistance = 328
        Me.SplitContainer1.TabIndex = 61
        '
        'pnlInfo
        '
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlInfo.Controls.Add(Me.lblShortName)
        Me.pnlInfo.Controls.Add(Me.txtShortName)
        Me.pnlInfo.Controls.Add(Me.btnSnapshot)
        Me.pnlInfo.Controls.Add(Me.lblSnapshot)
        Me.pnlInfo.Controls.Add(Me.txtSnapshotDirectory)
        Me.pnlInfo.Controls.Add(Me.lblName)
        Me.pnlInfo.Controls.Add(Me.txtEventCount)
        Me.pnlInfo.Controls.Add(Me.btnRawTrend)
        Me.pnlInfo.Controls.Add(Me.lblReducedTrend)
        Me.pnlInfo.Controls.Add(Me.txtServerName)
        Me.pnlInfo.Controls.Add(Me.txtTrendConfigDirectory)
        Me.pnlInfo.Controls.Add(Me.btnReducedTrend)
        Me.pnlInfo.Controls.Add(Me.lblEventCount)
        Me.pnlInfo.Controls.Add(Me.lblDataDirectories)
        Me.pnlInfo.Controls.Add(Me.txtReducedTrendDirectory)
        Me.pnlInfo.Controls.Add(Me.txtRawTrendDirectory)
        Me.pnlInfo.Controls.Add(Me.lblTrendConfig)
        Me.pnlInfo.Controls.Add(Me.btnTrendConfig)
        Me.pnlInfo.Controls.Add(Me.btnEvents)
        Me.pnlInfo.Controls.Add(Me.lblEvent)
        Me.pnlInfo.Controls.Add(Me.txtEventDirectory)
        Me.pnlInfo.Controls.Add(Me.lblRawTrend)
        Me.pnlInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInfo.Location = New System.Drawing.Point(0, 0)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(653, 340)
        Me.pnlInfo.TabIndex = 0
        '
        'lblShortName
        '
        Me.lblShortName.AutoSize = True
        Me.lblShortName.Location = New System.Drawing.Point(12, 48)
        Me.lblShortName.Name = "lblShortName"
        Me.lblShortName.Size = New System.Drawing.Size(99, 19)
        Me.lblShortName.TabIndex = 64
        Me.lblShortName.Text = "Short Name"
        '
        'txtShortName
        '
        Me.txtShortName.Location = New System.Drawing.Point(171, 45)
        Me.txtShortName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtShortName.Name = "txtShortName"
        Me.txtShortName.Size = New System.Drawing.Size(355, 26)
        Me.txtShortName.TabIndex = 1
        '
        'btnSnapshot
        '
        Me.btnSnapshot.Location = New System.Drawing.Point(532, 241)
        Me.btnSnapshot.Name = "btnSnapshot"
        Me.btnSnapshot.Size = New System.Drawing.Size(39, 23)
        Me.btnSnapshot.TabIndex = 63
        Me.btnSnapshot.Text = "..."
        Me.btnSnapshot.UseVisualStyleBackColor = True
        Me.btnSnapshot.Visible = False
        '
        'lblSnapshot
        '
        Me.lblSnapshot.AutoSize = True
        Me.lblSnapshot.Location = New System.Drawing.Point(33, 243)
        Me.lblSnapshot.Name = "lblSnapshot"
        Me.lblSnapshot.Size = New System.Drawing.Size(83, 19)
        Me.lblSnapshot.TabIndex = 62
        Me.lblSnapshot.Text = "Snapshot"
        '
        'txtSnapshotDirectory
        '
        Me.txtSnapshotDirectory.Location = New System.Drawing.Point(171, 240)
        Me.txtSnapshotDirectory.Name = "txtSnapshotDirectory"
        Me.txtSnapshotDirectory.Size = New System.Drawing.Size(355, 26)
        Me.txtSnapshotDirectory.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(504, 19)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "Navigate to the server you want and then click the 'Select' button."
        '
        'frmSelectServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1047, 715)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnOk)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmSelectServer"
        Me.Text = "Select Server"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOk As Windows.Forms.Button
    Friend WithEvents tvServers As TreeView
    Friend WithEvents Label6 As Label
    Friend WithEvents lblDatabase As Label
    Friend WithEvents lblDataDirectories As Label
    Friend WithEvents lblEvent As Label
    Friend WithEvents txtEventDirectory As TextBox
    Friend WithEvents lblTrendConfig As Label
    Friend WithEvents txtTrendConfigDirectory As TextBox
    Friend WithEvents lblReducedTrend As Label
    Friend WithEvents txtReducedTrendDirectory As TextBox
    Friend WithEvents lblRawTrend As Label
    Friend WithEvents txtRawTrendDirectory As TextBox
    Friend WithEvents txtServerName As TextBox
    Friend WithEvents lblName As Label
    Friend WithEvents btnRawTrend As Button
    Friend WithEvents btnReducedTrend As Button
    Friend WithEvents btnTrendConfig As Button
    Friend WithEvents btnEvents As Button
    Friend WithEvents lblEventCount As Label
    Friend WithEvents txtEventCount As TextBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents pnlInfo As Panel
    Friend WithEvents btnSnapshot As Button
    Friend WithEvents lblSnapshot As Label
    Friend WithEvents txtSnapshotDirectory As TextBox
    Friend WithEvents lblShortName As Label
    Friend WithEvents txtShortName As TextBox
    Friend WithEvents Label1 As Label
End Class
