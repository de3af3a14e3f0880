<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVerify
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
        Me.prbVerify = New System.Windows.Forms.ProgressBar()
        Me.txtCount = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtMessageCount = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtGroups = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTrended = New System.Windows.Forms.TextBox()
        Me.txtEvents = New System.Windows.Forms.TextBox()
        Me.tabVerify = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lstInvalidDatatype = New System.Windows.Forms.ListBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lstInvalidEvents = New System.Windows.Forms.ListBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lstInvalidMessage = New System.Windows.Forms.ListBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lstBadFormat = New System.Windows.Forms.ListBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lstNoGroup = New System.Windows.Forms.ListBox()
        Me.chkDupVars = New System.Windows.Forms.CheckBox()
        Me.lstDuplicates = New System.Windows.Forms.ListBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lstMessageOverlap = New System.Windows.Forms.ListBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lstMessageEmpty = New System.Windows.Forms.ListBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkMessages = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenLogfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.dlgOpenLogfile = New System.Windows.Forms.OpenFileDialog()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtRawTrendSize = New System.Windows.Forms.TextBox()
        Me.txtReducedTrendSize = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtRqrdFree = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.tabVerify.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'prbVerify
        '
        Me.prbVerify.Location = New System.Drawing.Point(39, 27)
        Me.prbVerify.Name = "prbVerify"
        Me.prbVerify.Size = New System.Drawing.Size(839, 23)
        Me.prbVerify.TabIndex = 0
        '
        'txtCount
        '
        Me.txtCount.Location = New System.Drawing.Point(33, 34)
        Me.txtCount.Name = "txtCount"
        Me.txtCount.ReadOnly = True
        Me.txtCount.Size = New System.Drawing.Size(57, 26)
        Me.txtCount.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(30, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Total Variables"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(109, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Event Variables"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(194, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Trended Variables"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtMessageCount)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtGroups)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtTrended)
        Me.GroupBox1.Controls.Add(Me.txtEvents)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtCount)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(153, 51)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 70)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Database Counts"
        '
        'txtMessageCount
        '
        Me.txtMessageCount.Location = New System.Drawing.Point(390, 33)
        Me.txtMessageCount.Name = "txtMessageCount"
        Me.txtMessageCount.ReadOnly = True
        Me.txtMessageCount.Size = New System.Drawing.Size(60, 26)
        Me.txtMessageCount.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(395, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Messages"
        '
        'txtGroups
        '
        Me.txtGroups.Location = New System.Drawing.Point(305, 33)
        Me.txtGroups.Name = "txtGroups"
        Me.txtGroups.ReadOnly = True
        Me.txtGroups.Size = New System.Drawing.Size(60, 26)
        Me.txtGroups.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(293, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(82, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Variable Groups"
        '
        'txtTrended
        '
        Me.txtTrended.Location = New System.Drawing.Point(212, 34)
        Me.txtTrended.Name = "txtTrended"
        Me.txtTrended.ReadOnly = True
        Me.txtTrended.Size = New System.Drawing.Size(60, 26)
        Me.txtTrended.TabIndex = 9
        '
        'txtEvents
        '
        Me.txtEvents.Location = New System.Drawing.Point(122, 34)
        Me.txtEvents.Name = "txtEvents"
        Me.txtEvents.ReadOnly = True
        Me.txtEvents.Size = New System.Drawing.Size(50, 26)
        Me.txtEvents.TabIndex = 8
        '
        'tabVerify
        '
        Me.tabVerify.Controls.Add(Me.TabPage1)
        Me.tabVerify.Controls.Add(Me.TabPage2)
        Me.tabVerify.Controls.Add(Me.TabPage3)
        Me.tabVerify.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabVerify.Location = New System.Drawing.Point(39, 127)
        Me.tabVerify.Name = "tabVerify"
        Me.tabVerify.SelectedIndex = 0
        Me.tabVerify.Size = New System.Drawing.Size(843, 323)
        Me.tabVerify.TabIndex = 12
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstInvalidDatatype)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.lstInvalidEvents)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.lstInvalidMessage)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.lstBadFormat)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.lstNoGroup)
        Me.TabPage1.Controls.Add(Me.chkDupVars)
        Me.TabPage1.Controls.Add(Me.lstDuplicates)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(835, 290)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Variables"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lstInvalidDatatype
        '
        Me.lstInvalidDatatype.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstInvalidDatatype.FormattingEnabled = True
        Me.lstInvalidDatatype.Location = New System.Drawing.Point(494, 203)
        Me.lstInvalidDatatype.Name = "lstInvalidDatatype"
        Me.lstInvalidDatatype.Size = New System.Drawing.Size(243, 69)
        Me.lstInvalidDatatype.TabIndex = 33
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(413, 203)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(75, 32)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "DataType Invalid"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(50, 37)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(62, 30)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "Duplicate Names"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstInvalidEvents
        '
        Me.lstInvalidEvents.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstInvalidEvents.FormattingEnabled = True
        Me.lstInvalidEvents.Location = New System.Drawing.Point(118, 203)
        Me.lstInvalidEvents.Name = "lstInvalidEvents"
        Me.lstInvalidEvents.Size = New System.Drawing.Size(243, 69)
        Me.lstInvalidEvents.TabIndex = 30
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(26, 204)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 32)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Event Category Invalid"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstInvalidMessage
        '
        Me.lstInvalidMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstInvalidMessage.FormattingEnabled = True
        Me.lstInvalidMessage.Location = New System.Drawing.Point(494, 118)
        Me.lstInvalidMessage.Name = "lstInvalidMessage"
        Me.lstInvalidMessage.Size = New System.Drawing.Size(243, 69)
        Me.lstInvalidMessage.TabIndex = 28
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(413, 117)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(75, 32)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Message Invalid"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstBadFormat
        '
        Me.lstBadFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstBadFormat.FormattingEnabled = True
        Me.lstBadFormat.Location = New System.Drawing.Point(494, 39)
        Me.lstBadFormat.Name = "lstBadFormat"
        Me.lstBadFormat.Size = New System.Drawing.Size(243, 69)
        Me.lstBadFormat.TabIndex = 26
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(421, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 32)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Bad Variable Format"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(50, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 13)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "UnGrouped"
        '
        'lstNoGroup
        '
        Me.lstNoGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstNoGroup.FormattingEnabled = True
        Me.lstNoGroup.Location = New System.Drawing.Point(118, 118)
        Me.lstNoGroup.Name = "lstNoGroup"
        Me.lstNoGroup.Size = New System.Drawing.Size(243, 69)
        Me.lstNoGroup.TabIndex = 23
        '
        'chkDupVars
        '
        Me.chkDupVars.AutoSize = True
        Me.chkDupVars.Checked = True
        Me.chkDupVars.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDupVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDupVars.Location = New System.Drawing.Point(6, 7)
        Me.chkDupVars.Name = "chkDupVars"
        Me.chkDupVars.Size = New System.Drawing.Size(103, 17)
        Me.chkDupVars.TabIndex = 22
        Me.chkDupVars.Text = "Check Variables"
        Me.chkDupVars.UseVisualStyleBackColor = True
        '
        'lstDuplicates
        '
        Me.lstDuplicates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstDuplicates.FormattingEnabled = True
        Me.lstDuplicates.Location = New System.Drawing.Point(118, 37)
        Me.lstDuplicates.Name = "lstDuplicates"
        Me.lstDuplicates.Size = New System.Drawing.Size(243, 69)
        Me.lstDuplicates.TabIndex = 21
        '
        'TabPage2
        '
        Me.TabPage2.AutoScroll = True
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.lstMessageOverlap)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.lstMessageEmpty)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.chkMessages)
        Me.TabPage2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(835, 290)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Messages"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(415, 11)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(87, 30)
        Me.Label15.TabIndex = 36
        Me.Label15.Text = "Variable Overlap in Message"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstMessageOverlap
        '
        Me.lstMessageOverlap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMessageOverlap.FormattingEnabled = True
        Me.lstMessageOverlap.Location = New System.Drawing.Point(508, 11)
        Me.lstMessageOverlap.Name = "lstMessageOverlap"
        Me.lstMessageOverlap.Size = New System.Drawing.Size(193, 43)
        Me.lstMessageOverlap.TabIndex = 35
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(707, 10)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(267, 65)
        Me.Label13.TabIndex = 34
        Me.Label13.Text = "Still to do:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  1. Check if RPI is resonable?" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  2. Check if the target variable is resonable and unique" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  3. Warn if trend rate and RPI don't match." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  4. Work on ""Produced"" messages"
        '
        'lstMessageEmpty
        '
        Me.lstMessageEmpty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMessageEmpty.FormattingEnabled = True
        Me.lstMessageEmpty.Location = New System.Drawing.Point(168, 10)
        Me.lstMessageEmpty.Name = "lstMessageEmpty"
        Me.lstMessageEmpty.Size = New System.Drawing.Size(193, 43)
        Me.lstMessageEmpty.TabIndex = 33
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(97, 11)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 30)
        Me.Label11.TabIndex = 32
        Me.Label11.Text = "Message Empty"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkMessages
        '
        Me.chkMessages.AutoSize = True
        Me.chkMessages.Checked = True
        Me.chkMessages.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMessages.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMessages.Location = New System.Drawing.Point(17, 10)
        Me.chkMessages.Name = "chkMessages"
        Me.chkMessages.Size = New System.Drawing.Size(74, 17)
        Me.chkMessages.TabIndex = 0
        Me.chkMessages.Text = "Messages"
        Me.chkMessages.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtRqrdFree)
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.txtReducedTrendSize)
        Me.TabPage3.Controls.Add(Me.txtRawTrendSize)
        Me.TabPage3.Controls.Add(Me.Label18)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.Label16)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Location = New System.Drawing.Point(4, 29)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(835, 290)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Trend"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(108, 188)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(251, 39)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Still to do:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  1.  Estimate Trend file sizes for multiple trend rates." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  2.  Check of an" & _
    "y other setting, maybe Sam knows."
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(49, 68)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(89, 36)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "Start"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(918, 24)
        Me.MenuStrip1.TabIndex = 14
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenLogfile})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(35, 20)
        Me.mnuFile.Text = "File"
        '
        'mnuOpenLogfile
        '
        Me.mnuOpenLogfile.Name = "mnuOpenLogfile"
        Me.mnuOpenLogfile.Size = New System.Drawing.Size(100, 22)
        Me.mnuOpenLogfile.Text = "Open"
        '
        'dlgOpenLogfile
        '
        Me.dlgOpenLogfile.FileName = "Verify.log"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(63, 31)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(157, 20)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Estimated File Sizes:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(107, 65)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(125, 20)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Raw Trend Data"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(285, 65)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(158, 20)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Reduced Trend Data"
        '
        'txtRawTrendSize
        '
        Me.txtRawTrendSize.AcceptsReturn = True
        Me.txtRawTrendSize.Location = New System.Drawing.Point(50, 98)
        Me.txtRawTrendSize.Name = "txtRawTrendSize"
        Me.txtRawTrendSize.ReadOnly = True
        Me.txtRawTrendSize.Size = New System.Drawing.Size(180, 26)
        Me.txtRawTrendSize.TabIndex = 4
        Me.txtRawTrendSize.Text = "0000"
        Me.txtRawTrendSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtRawTrendSize.WordWrap = False
        '
        'txtReducedTrendSize
        '
        Me.txtReducedTrendSize.AcceptsReturn = True
        Me.txtReducedTrendSize.Location = New System.Drawing.Point(263, 98)
        Me.txtReducedTrendSize.Name = "txtReducedTrendSize"
        Me.txtReducedTrendSize.ReadOnly = True
        Me.txtReducedTrendSize.Size = New System.Drawing.Size(180, 26)
        Me.txtReducedTrendSize.TabIndex = 5
        Me.txtReducedTrendSize.Text = "0000"
        Me.txtReducedTrendSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtReducedTrendSize.WordWrap = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(504, 65)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(191, 20)
        Me.Label19.TabIndex = 6
        Me.Label19.Text = "Total Free Space Needed"
        '
        'txtRqrdFree
        '
        Me.txtRqrdFree.AcceptsReturn = True
        Me.txtRqrdFree.Location = New System.Drawing.Point(500, 98)
        Me.txtRqrdFree.Name = "txtRqrdFree"
        Me.txtRqrdFree.ReadOnly = True
        Me.txtRqrdFree.Size = New System.Drawing.Size(186, 26)
        Me.txtRqrdFree.TabIndex = 7
        Me.txtRqrdFree.Text = "0000"
        Me.txtRqrdFree.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtRqrdFree.WordWrap = False
        '
        'frmVerify
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(918, 462)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.tabVerify)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.prbVerify)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmVerify"
        Me.Text = "frmVerify"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabVerify.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prbVerify As System.Windows.Forms.ProgressBar
    Friend WithEvents txtCount As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtTrended As System.Windows.Forms.TextBox
    Friend WithEvents txtEvents As System.Windows.Forms.TextBox
    Friend WithEvents txtGroups As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMessageCount As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tabVerify As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lstInvalidEvents As System.Windows.Forms.ListBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lstInvalidMessage As System.Windows.Forms.ListBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lstBadFormat As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lstNoGroup As System.Windows.Forms.ListBox
    Friend WithEvents chkDupVars As System.Windows.Forms.CheckBox
    Friend WithEvents lstDuplicates As System.Windows.Forms.ListBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkMessages As System.Windows.Forms.CheckBox
    Friend WithEvents lstMessageEmpty As System.Windows.Forms.ListBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lstInvalidDatatype As System.Windows.Forms.ListBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lstMessageOverlap As System.Windows.Forms.ListBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenLogfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgOpenLogfile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtRawTrendSize As System.Windows.Forms.TextBox
    Friend WithEvents txtReducedTrendSize As System.Windows.Forms.TextBox
    Friend WithEvents txtRqrdFree As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
End Class
