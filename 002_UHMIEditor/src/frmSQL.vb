Imports System.Data.SqlClient

''' <summary>
''' A plain SQL window on the current database: the statement box, Run, and the first result set
''' in the grid (or the count of rows a statement changed).
''' </summary>
Public Class frmSQL
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtSQL As System.Windows.Forms.TextBox
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents dgvResult As System.Windows.Forms.DataGridView
    Friend WithEvents pnlTop As System.Windows.Forms.Panel

    ''' <summary>
    ''' Docking is laid out from the last-added control first. Adding pnlTop after dgvResult lets
    ''' the panel claim the top strip, and the Fill grid takes what is left instead of lying under
    ''' the panel.
    ''' </summary>
    Public Sub New()
        pnlTop = New System.Windows.Forms.Panel()
        txtSQL = New System.Windows.Forms.TextBox()
        btnRun = New System.Windows.Forms.Button()
        lblResult = New System.Windows.Forms.Label()
        dgvResult = New System.Windows.Forms.DataGridView()

        txtSQL.Multiline = True
        txtSQL.ScrollBars = ScrollBars.Both
        txtSQL.Font = New Font(FontFamily.GenericMonospace, 10)
        txtSQL.Location = New Point(8, 8)
        txtSQL.Size = New Size(600, 120)
        ' The statement box widens with the form while its height stays at 120.
        txtSQL.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtSQL.Name = "txtSQL"
        btnRun.Text = "Run"
        btnRun.Location = New Point(8, 134)
        btnRun.Name = "btnRun"
        lblResult.AutoSize = True
        lblResult.Location = New Point(90, 139)
        lblResult.Name = "lblResult"
        pnlTop.Controls.AddRange(New Control() {txtSQL, btnRun, lblResult})
        pnlTop.Dock = DockStyle.Top
        ' A height of 164 leaves room below the Run button, which starts at y 134.
        pnlTop.Height = 164
        dgvResult.Dock = DockStyle.Fill
        dgvResult.ReadOnly = True
        dgvResult.AllowUserToAddRows = False
        dgvResult.Name = "dgvResult"
        Me.Controls.Add(dgvResult)
        Me.Controls.Add(pnlTop)
        Me.ClientSize = New Size(616, 480)
        Me.Name = "frmSQL"
        Me.Text = "SQL"
    End Sub

    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        Dim oTable As New DataTable
        Dim nRecordsAffected As Integer
        Try
            ' Using closes the connection even when Open, the command or Load throws.
            Using oConnection As New SqlConnection(gsConnectionString)
                Dim oCommand As New SqlCommand(txtSQL.Text, oConnection)
                oConnection.Open()
                ' ExecuteReader serves both queries and statements that change data.
                ' DataTable.Load fills oTable from the first result set only.
                Using oReader As SqlDataReader = oCommand.ExecuteReader()
                    oTable.Load(oReader)
                    nRecordsAffected = oReader.RecordsAffected
                End Using
            End Using
            dgvResult.DataSource = oTable
            ' A statement with no result set leaves oTable with no columns. An UPDATE of 3 rows
            ' shows "3 row(s) affected", while a SELECT returning nothing still has columns and
            ' shows "0 row(s)".
            If oTable.Columns.Count > 0 Then
                lblResult.Text = oTable.Rows.Count & " row(s)"
            Else
                lblResult.Text = nRecordsAffected & " row(s) affected"
            End If
        Catch ex As Exception
            ' Any error clears the grid and shows only the exception message. Nothing is rethrown.
            dgvResult.DataSource = Nothing
            lblResult.Text = ex.Message
        End Try
    End Sub
End Class
