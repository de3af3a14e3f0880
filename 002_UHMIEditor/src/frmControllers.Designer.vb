<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmControllers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            dgvControllers.DataSource = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmControllers))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgvControllers = New System.Windows.Forms.DataGridView()
        Me.oBSControllers = New System.Windows.Forms.BindingSource(Me.components)
        Me.pbLogix = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        CType(Me.dgvControllers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.oBSControllers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLogix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 16)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "UHMI Controllers"
        '
        'dgvControllers
        '
        Me.dgvControllers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvControllers.Location = New System.Drawing.Point(11, 27)
        Me.dgvControllers.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.dgvControllers.MultiSelect = False
        Me.dgvControllers.Name = "dgvControllers"
        Me.dgvControllers.Size = New System.Drawing.Size(642, 217)
        Me.dgvControllers.TabIndex = 27
        '
        'oBSControllers
        '
        Me.oBSControllers.AllowNew = True
        '
        'pbLogix
        '
        Me.pbLogix.Image = CType(resources.GetObject("pbLogix.Image"), System.Drawing.Image)
        Me.pbLogix.Location = New System.Drawing.Point(38, 305)
        Me.pbLogix.Name = "pbLogix"
        Me.pbLogix.Size = New System.Drawing.Size(358, 169)
        Me.pbLogix.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogix.TabIndex = 29
        Me.pbLogix.TabStop = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 261)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(641, 41)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "Note: a UHMI appears on the Logix network as a CompactLogix Rack.  Here is what a" & _
    " Logix configuration with a UHMI might look like:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(35, 524)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(290, 16)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Name: The CompactLogix Controller's Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(35, 540)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(306, 16)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "PortName: The 1769-L35E Ethernet Port's Name"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(35, 556)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(220, 16)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "IP Address: the UHMI's IP Address"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(35, 586)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(331, 16)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "PLC Controller Name: The Logix Controller's Name"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(35, 602)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(404, 16)
        Me.Label7.TabIndex = 36
        Me.Label7.Text = "PLC Module Name: The 1756-ENBT Module's Name in the Rack"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(35, 618)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(464, 16)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "PLC Module IP Address: The 1756-ENBT Module's IP Address in the Rack"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(35, 634)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(380, 16)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "PLC Module Slot: The 1756-ENBT Module's Slot in the Rack"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(8, 492)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(249, 16)
        Me.Label10.TabIndex = 39
        Me.Label10.Text = "Legend for the controller table above:"
        '
        'frmControllers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 716)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pbLogix)
        Me.Controls.Add(Me.dgvControllers)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmControllers"
        Me.Text = "Controllers"
        CType(Me.dgvControllers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.oBSControllers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLogix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents oBSControllers As System.Windows.Forms.BindingSource
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvControllers As System.Windows.Forms.DataGridView
    Friend WithEvents pbLogix As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
