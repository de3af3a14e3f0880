<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents pnlDongleStatus As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkDemoOk As System.Windows.Forms.CheckBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblMessages As System.Windows.Forms.Label
    Friend WithEvents btnRefreshMessages As System.Windows.Forms.Button
    Friend WithEvents lvMessages As System.Windows.Forms.ListView
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents btnPing As System.Windows.Forms.Button
    Friend WithEvents oDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents oBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lvServerInfo As System.Windows.Forms.ListView
    Friend WithEvents oTimer As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.pnlDongleStatus = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkDemoOk = New System.Windows.Forms.CheckBox()
        Me.oTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblMessages = New System.Windows.Forms.Label()
        Me.btnRefreshMessages = New System.Windows.Forms.Button()
        Me.lvMessages = New System.Windows.Forms.ListView()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.btnPing = New System.Windows.Forms.Button()
        Me.oDataGridView = New System.Windows.Forms.DataGridView()
        Me.oBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lvServerInfo = New System.Windows.Forms.ListView()
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(336, 8)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 6
        Me.btnRefresh.Text = "Refresh"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(248, 8)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 7
        Me.btnAdd.Text = "Add"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(160, 8)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRemove.TabIndex = 8
        Me.btnRemove.Text = "Remove"
        '
        'pnlDongleStatus
        '
        Me.pnlDongleStatus.Location = New System.Drawing.Point(120, 7)
        Me.pnlDongleStatus.Name = "pnlDongleStatus"
        Me.pnlDongleStatus.Size = New System.Drawing.Size(32, 24)
        Me.pnlDongleStatus.TabIndex = 9
        Me.pnlDongleStatus.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dongle Status"
        Me.Label1.Visible = False
        '
        'chkDemoOk
        '
        Me.chkDemoOk.Location = New System.Drawing.Point(547, 12)
        Me.chkDemoOk.Name = "chkDemoOk"
        Me.chkDemoOk.Size = New System.Drawing.Size(192, 24)
        Me.chkDemoOk.TabIndex = 10
        Me.chkDemoOk.Text = "Ok to Enter Demo Mode"
        Me.chkDemoOk.Visible = False
        '
        'oTimer
        '
        Me.oTimer.Interval = 1000
        '
        'lblMessages
        '
        Me.lblMessages.AutoSize = True
        Me.lblMessages.Location = New System.Drawing.Point(5, 269)
        Me.lblMessages.Name = "lblMessages"
        Me.lblMessages.Size = New System.Drawing.Size(68, 16)
        Me.lblMessages.TabIndex = 14
        Me.lblMessages.Text = "Messages"
        '
        'btnRefreshMessages
        '
        Me.btnRefreshMessages.Location = New System.Drawing.Point(357, 262)
        Me.btnRefreshMessages.Name = "btnRefreshMessages"
        Me.btnRefreshMessages.Size = New System.Drawing.Size(75, 23)
        Me.btnRefreshMessages.TabIndex = 15
        Me.btnRefreshMessages.Text = "Refresh"
        '
        'lvMessages
        '
        Me.lvMessages.Location = New System.Drawing.Point(8, 340)
        Me.lvMessages.MultiSelect = False
        Me.lvMessages.Name = "lvMessages"
        Me.lvMessages.Size = New System.Drawing.Size(424, 170)
        Me.lvMessages.TabIndex = 16
        Me.lvMessages.UseCompatibleStateImageBehavior = False
        Me.lvMessages.View = System.Windows.Forms.View.Details
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(417, 8)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(75, 23)
        Me.btnLog.TabIndex = 17
        Me.btnLog.Text = "Log"
        '
        'btnPing
        '
        Me.btnPing.Location = New System.Drawing.Point(498, 8)
        Me.btnPing.Name = "btnPing"
        Me.btnPing.Size = New System.Drawing.Size(75, 23)
        Me.btnPing.TabIndex = 18
        Me.btnPing.Text = "Ping"
        '
        'oDataGridView
        '
        Me.oDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.oDataGridView.Location = New System.Drawing.Point(8, 38)
        Me.oDataGridView.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.oDataGridView.MultiSelect = False
        Me.oDataGridView.Name = "oDataGridView"
        Me.oDataGridView.Size = New System.Drawing.Size(642, 137)
        Me.oDataGridView.TabIndex = 30
        '
        'oBindingSource
        '
        Me.oBindingSource.AllowNew = True
        '
        'lvServerInfo
        '
        Me.lvServerInfo.Location = New System.Drawing.Point(170, 302)
        Me.lvServerInfo.MultiSelect = False
        Me.lvServerInfo.Name = "lvServerInfo"
        Me.lvServerInfo.Size = New System.Drawing.Size(424, 170)
        Me.lvServerInfo.TabIndex = 31
        Me.lvServerInfo.UseCompatibleStateImageBehavior = False
        Me.lvServerInfo.View = System.Windows.Forms.View.Details
        Me.lvServerInfo.Visible = False
        '
        'ServerInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(1024, 542)
        Me.Controls.Add(Me.lvServerInfo)
        Me.Controls.Add(Me.oDataGridView)
        Me.Controls.Add(Me.btnPing)
        Me.Controls.Add(Me.btnLog)
        Me.Controls.Add(Me.lvMessages)
        Me.Controls.Add(Me.btnRefreshMessages)
        Me.Controls.Add(Me.lblMessages)
        Me.Controls.Add(Me.chkDemoOk)
        Me.Controls.Add(Me.pnlDongleStatus)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.Name = "ServerInfo"
        Me.Text = "Server Info"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.oDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
