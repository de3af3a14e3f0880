<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddTagv2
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tvTags = New System.Windows.Forms.TreeView()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.lblExpression = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtColumnName = New System.Windows.Forms.TextBox()
        Me.lblColumnName = New System.Windows.Forms.Label()
        Me.lstOperators = New System.Windows.Forms.ListBox()
        Me.lblOperators = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(230, 340)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(101, 31)
        Me.btnCancel.TabIndex = 50
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(337, 340)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(101, 31)
        Me.btnOK.TabIndex = 49
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tvTags
        '
        Me.tvTags.HideSelection = False
        Me.tvTags.Location = New System.Drawing.Point(32, 30)
        Me.tvTags.Name = "tvTags"
        Me.tvTags.Size = New System.Drawing.Size(465, 195)
        Me.tvTags.TabIndex = 52
        '
        'txtExpression
        '
        Me.txtExpression.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpression.HideSelection = False
        Me.txtExpression.Location = New System.Drawing.Point(32, 252)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(625, 22)
        Me.txtExpression.TabIndex = 53
        '
        'lblExpression
        '
        Me.lblExpression.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpression.Location = New System.Drawing.Point(12, 228)
        Me.lblExpression.Name = "lblExpression"
        Me.lblExpression.Size = New System.Drawing.Size(100, 23)
        Me.lblExpression.TabIndex = 54
        Me.lblExpression.Text = "Expression"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 55
        Me.Label1.Text = "Available Tags"
        '
        'txtColumnName
        '
        Me.txtColumnName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtColumnName.HideSelection = False
        Me.txtColumnName.Location = New System.Drawing.Point(32, 312)
        Me.txtColumnName.Name = "txtColumnName"
        Me.txtColumnName.Size = New System.Drawing.Size(625, 22)
        Me.txtColumnName.TabIndex = 56
        '
        'lblColumnName
        '
        Me.lblColumnName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColumnName.Location = New System.Drawing.Point(12, 286)
        Me.lblColumnName.Name = "lblColumnName"
        Me.lblColumnName.Size = New System.Drawing.Size(645, 23)
        Me.lblColumnName.TabIndex = 57
        Me.lblColumnName.Text = "Column Name for 'Create Table' (defaults to Expression if single tag; actual dat" & _
    "a inserts are done via position)"
        '
        'lstOperators
        '
        Me.lstOperators.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOperators.ItemHeight = 16
        Me.lstOperators.Location = New System.Drawing.Point(537, 30)
        Me.lstOperators.Name = "lstOperators"
        Me.lstOperators.Size = New System.Drawing.Size(120, 196)
        Me.lstOperators.TabIndex = 59
        '
        'lblOperators
        '
        Me.lblOperators.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOperators.Location = New System.Drawing.Point(516, 4)
        Me.lblOperators.Name = "lblOperators"
        Me.lblOperators.Size = New System.Drawing.Size(100, 18)
        Me.lblOperators.TabIndex = 58
        Me.lblOperators.Text = "Operators"
        '
        'frmAddTagv2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(669, 386)
        Me.Controls.Add(Me.lstOperators)
        Me.Controls.Add(Me.lblOperators)
        Me.Controls.Add(Me.txtColumnName)
        Me.Controls.Add(Me.lblColumnName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtExpression)
        Me.Controls.Add(Me.lblExpression)
        Me.Controls.Add(Me.tvTags)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmAddTagv2"
        Me.Text = "Tag / Expression"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tvTags As System.Windows.Forms.TreeView
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents lblExpression As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtColumnName As System.Windows.Forms.TextBox
    Friend WithEvents lblColumnName As System.Windows.Forms.Label
    Friend WithEvents lstOperators As System.Windows.Forms.ListBox
    Friend WithEvents lblOperators As System.Windows.Forms.Label
End Class
