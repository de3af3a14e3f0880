<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomEvents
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
        Me.cboEvents = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rdoExpression = New System.Windows.Forms.RadioButton()
        Me.rdoTimeOfDay = New System.Windows.Forms.RadioButton()
        Me.rdoInterval = New System.Windows.Forms.RadioButton()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.btnExpression = New System.Windows.Forms.Button()
        Me.cboTriggerCategory = New System.Windows.Forms.ComboBox()
        Me.lblTriggerCategory = New System.Windows.Forms.Label()
        Me.lblExpression = New System.Windows.Forms.Label()
        Me.lstTimes = New System.Windows.Forms.ListBox()
        Me.btnAddTime = New System.Windows.Forms.Button()
        Me.btnRemoveTime = New System.Windows.Forms.Button()
        Me.lblEvery = New System.Windows.Forms.Label()
        Me.txtInterval = New System.Windows.Forms.TextBox()
        Me.cboInterval = New System.Windows.Forms.ComboBox()
        Me.btnInsert = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.txtEventText = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkDisplay = New System.Windows.Forms.CheckBox()
        Me.chkSQLEvent = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkEventClass = New System.Windows.Forms.CheckedListBox()
        Me.lblEventClass = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cboEvents
        '
        Me.cboEvents.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEvents.FormattingEnabled = True
        Me.cboEvents.Location = New System.Drawing.Point(16, 52)
        Me.cboEvents.Name = "cboEvents"
        Me.cboEvents.Size = New System.Drawing.Size(591, 27)
        Me.cboEvents.TabIndex = 27
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(216, 19)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Configured Custom Events"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 19)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Name"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(222, 133)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(385, 26)
        Me.txtName.TabIndex = 30
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(222, 165)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(385, 26)
        Me.txtDescription.TabIndex = 32
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 168)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 19)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "Description"
        '
        'rdoExpression
        '
        Me.rdoExpression.AutoSize = True
        Me.rdoExpression.Location = New System.Drawing.Point(15, 434)
        Me.rdoExpression.Name = "rdoExpression"
        Me.rdoExpression.Size = New System.Drawing.Size(64, 23)
        Me.rdoExpression.TabIndex = 33
        Me.rdoExpression.TabStop = True
        Me.rdoExpression.Text = "Tags"
        Me.rdoExpression.UseVisualStyleBackColor = True
        '
        'rdoTimeOfDay
        '
        Me.rdoTimeOfDay.AutoSize = True
        Me.rdoTimeOfDay.Location = New System.Drawing.Point(15, 527)
        Me.rdoTimeOfDay.Name = "rdoTimeOfDay"
        Me.rdoTimeOfDay.Size = New System.Drawing.Size(153, 23)
        Me.rdoTimeOfDay.TabIndex = 34
        Me.rdoTimeOfDay.TabStop = True
        Me.rdoTimeOfDay.Text = "Time of Day (list)"
        Me.rdoTimeOfDay.UseVisualStyleBackColor = True
        '
        'rdoInterval
        '
        Me.rdoInterval.AutoSize = True
        Me.rdoInterval.Location = New System.Drawing.Point(15, 625)
        Me.rdoInterval.Name = "rdoInterval"
        Me.rdoInterval.Size = New System.Drawing.Size(83, 23)
        Me.rdoInterval.TabIndex = 35
        Me.rdoInterval.TabStop = True
        Me.rdoInterval.Text = "Interval"
        Me.rdoInterval.UseVisualStyleBackColor = True
        '
        'txtExpression
        '
        Me.txtExpression.Location = New System.Drawing.Point(221, 473)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(340, 26)
        Me.txtExpression.TabIndex = 36
        '
        'btnExpression
        '
        Me.btnExpression.Location = New System.Drawing.Point(567, 470)
        Me.btnExpression.Name = "btnExpression"
        Me.btnExpression.Size = New System.Drawing.Size(39, 31)
        Me.btnExpression.TabIndex = 37
        Me.btnExpression.Text = "..."
        Me.btnExpression.UseVisualStyleBackColor = True
        '
        'cboTriggerCategory
        '
        Me.cboTriggerCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTriggerCategory.FormattingEnabled = True
        Me.cboTriggerCategory.Location = New System.Drawing.Point(222, 197)
        Me.cboTriggerCategory.Name = "cboTriggerCategory"
        Me.cboTriggerCategory.Size = New System.Drawing.Size(385, 27)
        Me.cboTriggerCategory.TabIndex = 38
        '
        'lblTriggerCategory
        '
        Me.lblTriggerCategory.AutoSize = True
        Me.lblTriggerCategory.Location = New System.Drawing.Point(12, 200)
        Me.lblTriggerCategory.Name = "lblTriggerCategory"
        Me.lblTriggerCategory.Size = New System.Drawing.Size(137, 19)
        Me.lblTriggerCategory.TabIndex = 39
        Me.lblTriggerCategory.Text = "Trigger Category"
        '
        'lblExpression
        '
        Me.lblExpression.AutoSize = True
        Me.lblExpression.Location = New System.Drawing.Point(66, 476)
        Me.lblExpression.Name = "lblExpression"
        Me.lblExpression.Size = New System.Drawing.Size(96, 19)
        Me.lblExpression.TabIndex = 40
        Me.lblExpression.Text = "Expression"
        '
        'lstTimes
        '
        Me.lstTimes.FormattingEnabled = True
        Me.lstTimes.ItemHeight = 19
        Me.lstTimes.Location = New System.Drawing.Point(221, 527)
        Me.lstTimes.Name = "lstTimes"
        Me.lstTimes.Size = New System.Drawing.Size(120, 80)
        Me.lstTimes.TabIndex = 41
        '
        'btnAddTime
        '
        Me.btnAddTime.Location = New System.Drawing.Point(347, 527)
        Me.btnAddTime.Name = "btnAddTime"
        Me.btnAddTime.Size = New System.Drawing.Size(101, 31)
        Me.btnAddTime.TabIndex = 42
        Me.btnAddTime.Text = "Add"
        Me.btnAddTime.UseVisualStyleBackColor = True
        '
        'btnRemoveTime
        '
        Me.btnRemoveTime.Location = New System.Drawing.Point(347, 564)
        Me.btnRemoveTime.Name = "btnRemoveTime"
        Me.btnRemoveTime.Size = New System.Drawing.Size(101, 31)
        Me.btnRemoveTime.TabIndex = 43
        Me.btnRemoveTime.Text = "Remove"
        Me.btnRemoveTime.UseVisualStyleBackColor = True
        '
        'lblEvery
        '
        Me.lblEvery.AutoSize = True
        Me.lblEvery.Location = New System.Drawing.Point(217, 627)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.Size = New System.Drawing.Size(53, 19)
        Me.lblEvery.TabIndex = 44
        Me.lblEvery.Text = "Every"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(288, 624)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(108, 26)
        Me.txtInterval.TabIndex = 45
        '
        'cboInterval
        '
        Me.cboInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterval.FormattingEnabled = True
        Me.cboInterval.Location = New System.Drawing.Point(421, 624)
        Me.cboInterval.Name = "cboInterval"
        Me.cboInterval.Size = New System.Drawing.Size(185, 27)
        Me.cboInterval.TabIndex = 46
        '
        'btnInsert
        '
        Me.btnInsert.Location = New System.Drawing.Point(16, 85)
        Me.btnInsert.Name = "btnInsert"
        Me.btnInsert.Size = New System.Drawing.Size(101, 31)
        Me.btnInsert.TabIndex = 47
        Me.btnInsert.Text = "Insert"
        Me.btnInsert.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(123, 85)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(101, 31)
        Me.btnSave.TabIndex = 48
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(230, 85)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(101, 31)
        Me.btnDelete.TabIndex = 49
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'txtEventText
        '
        Me.txtEventText.Location = New System.Drawing.Point(221, 395)
        Me.txtEventText.Name = "txtEventText"
        Me.txtEventText.Size = New System.Drawing.Size(385, 26)
        Me.txtEventText.TabIndex = 51
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 398)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 19)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Event Text"
        '
        'chkDisplay
        '
        Me.chkDisplay.AutoSize = True
        Me.chkDisplay.Location = New System.Drawing.Point(11, 343)
        Me.chkDisplay.Name = "chkDisplay"
        Me.chkDisplay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkDisplay.Size = New System.Drawing.Size(213, 23)
        Me.chkDisplay.TabIndex = 52
        Me.chkDisplay.Text = "Hide on Runtime Screen"
        Me.chkDisplay.UseVisualStyleBackColor = True
        '
        'chkSQLEvent
        '
        Me.chkSQLEvent.AutoSize = True
        Me.chkSQLEvent.Location = New System.Drawing.Point(208, 373)
        Me.chkSQLEvent.Name = "chkSQLEvent"
        Me.chkSQLEvent.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkSQLEvent.Size = New System.Drawing.Size(15, 14)
        Me.chkSQLEvent.TabIndex = 53
        Me.chkSQLEvent.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 373)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 19)
        Me.Label5.TabIndex = 54
        Me.Label5.Text = "SQL Event"
        '
        'chkEventClass
        '
        Me.chkEventClass.Enabled = False
        Me.chkEventClass.Location = New System.Drawing.Point(222, 230)
        Me.chkEventClass.Name = "chkEventClass"
        Me.chkEventClass.Size = New System.Drawing.Size(385, 88)
        Me.chkEventClass.TabIndex = 107
        '
        'lblEventClass
        '
        Me.lblEventClass.AutoSize = True
        Me.lblEventClass.Enabled = False
        Me.lblEventClass.Location = New System.Drawing.Point(12, 230)
        Me.lblEventClass.Name = "lblEventClass"
        Me.lblEventClass.Size = New System.Drawing.Size(100, 19)
        Me.lblEventClass.TabIndex = 106
        Me.lblEventClass.Text = "Event Class"
        '
        'frmCustomEvents
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 688)
        Me.Controls.Add(Me.chkEventClass)
        Me.Controls.Add(Me.lblEventClass)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkSQLEvent)
        Me.Controls.Add(Me.chkDisplay)
        Me.Controls.Add(Me.txtEventText)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnInsert)
        Me.Controls.Add(Me.cboInterval)
        Me.Controls.Add(Me.txtInterval)
        Me.Controls.Add(Me.lblEvery)
        Me.Controls.Add(Me.btnRemoveTime)
        Me.Controls.Add(Me.btnAddTime)
        Me.Controls.Add(Me.lstTimes)
        Me.Controls.Add(Me.lblExpression)
        Me.Controls.Add(Me.lblTriggerCategory)
        Me.Controls.Add(Me.cboTriggerCategory)
        Me.Controls.Add(Me.btnExpression)
        Me.Controls.Add(Me.txtExpression)
        Me.Controls.Add(Me.rdoInterval)
        Me.Controls.Add(Me.rdoTimeOfDay)
        Me.Controls.Add(Me.rdoExpression)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboEvents)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "frmCustomEvents"
        Me.Text = "Custom Events"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cboEvents As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rdoExpression As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTimeOfDay As System.Windows.Forms.RadioButton
    Friend WithEvents rdoInterval As System.Windows.Forms.RadioButton
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents btnExpression As System.Windows.Forms.Button
    Friend WithEvents cboTriggerCategory As System.Windows.Forms.ComboBox
    Friend WithEvents lblTriggerCategory As System.Windows.Forms.Label
    Friend WithEvents lblExpression As System.Windows.Forms.Label
    Friend WithEvents lstTimes As System.Windows.Forms.ListBox
    Friend WithEvents btnAddTime As System.Windows.Forms.Button
    Friend WithEvents btnRemoveTime As System.Windows.Forms.Button
    Friend WithEvents lblEvery As System.Windows.Forms.Label
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents cboInterval As System.Windows.Forms.ComboBox
    Friend WithEvents btnInsert As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents txtEventText As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents chkSQLEvent As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkEventClass As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblEventClass As System.Windows.Forms.Label
End Class
