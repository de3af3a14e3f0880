<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEventTrendConfig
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
        Me.components = New System.ComponentModel.Container()
        Me.tvUHMITags = New System.Windows.Forms.TreeView()
        Me.lblUHMITags = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tvTrendTags = New System.Windows.Forms.TreeView()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.lstExpressions = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnAdd2 = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'tvUHMITags
        '
        Me.tvUHMITags.HideSelection = False
        Me.tvUHMITags.Location = New System.Drawing.Point(12, 28)
        Me.tvUHMITags.Name = "tvUHMITags"
        Me.tvUHMITags.Size = New System.Drawing.Size(259, 410)
        Me.tvUHMITags.TabIndex = 7
        '
        'lblUHMITags
        '
        Me.lblUHMITags.AutoSize = True
        Me.lblUHMITags.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUHMITags.Location = New System.Drawing.Point(12, 9)
        Me.lblUHMITags.Name = "lblUHMITags"
        Me.lblUHMITags.Size = New System.Drawing.Size(49, 16)
        Me.lblUHMITags.TabIndex = 13
        Me.lblUHMITags.Text = "Events"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(735, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 16)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Trend Expression"
        '
        'tvTrendTags
        '
        Me.tvTrendTags.HideSelection = False
        Me.tvTrendTags.Location = New System.Drawing.Point(738, 54)
        Me.tvTrendTags.Name = "tvTrendTags"
        Me.tvTrendTags.Size = New System.Drawing.Size(259, 384)
        Me.tvTrendTags.TabIndex = 14
        '
        'txtExpression
        '
        Me.txtExpression.Location = New System.Drawing.Point(738, 28)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(256, 20)
        Me.txtExpression.TabIndex = 16
        '
        'lstExpressions
        '
        Me.lstExpressions.FormattingEnabled = True
        Me.lstExpressions.Location = New System.Drawing.Point(301, 28)
        Me.lstExpressions.Name = "lstExpressions"
        Me.lstExpressions.Size = New System.Drawing.Size(286, 407)
        Me.lstExpressions.TabIndex = 17
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(298, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(210, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Trend Expressions for this Event"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(1009, 25)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 19
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnAdd2
        '
        Me.btnAdd2.Location = New System.Drawing.Point(1009, 54)
        Me.btnAdd2.Name = "btnAdd2"
        Me.btnAdd2.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd2.TabIndex = 20
        Me.btnAdd2.Text = "Add"
        Me.btnAdd2.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(604, 28)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 23)
        Me.btnRemove.TabIndex = 21
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'frmEventTrendConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1093, 529)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd2)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstExpressions)
        Me.Controls.Add(Me.txtExpression)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tvTrendTags)
        Me.Controls.Add(Me.lblUHMITags)
        Me.Controls.Add(Me.tvUHMITags)
        Me.Name = "frmEventTrendConfig"
        Me.Text = "Event Trend Config"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvUHMITags As System.Windows.Forms.TreeView
    Friend WithEvents lblUHMITags As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tvTrendTags As System.Windows.Forms.TreeView
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents lstExpressions As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnAdd2 As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
