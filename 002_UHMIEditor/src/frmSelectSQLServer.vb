' Lets the user pick a SQL Server instance, choose SQL Server or Windows authentication, enter
' credentials and an optional port, and test the connection. Every input-change handler rebuilds
' the connection string into txtConnectionString and disables btnOK. As a result, OK becomes
' enabled only after btnTest succeeds with the current inputs. Servers are enumerated on demand
' when a browse entry is chosen in the server list. The authentication combo's text decides both
' which credential fields are enabled and which connection-string form is built.
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class frmSelectSQLServer

    ''' <summary>
    ''' Formats each found server as "Server" or "Server\Instance" and selects the first entry. It
    ''' then appends a browse entry at the end so the user can enumerate again; any error is shown
    ''' in a message box.
    ''' </summary>
    Private Sub ListSQLServers()
        Dim crs As Cursor = Me.Cursor
        Try
            cboServerList.Items.Clear()
            Dim srv As String
            ' The enumerator queries the network and can take several seconds; its table has
            ' ServerName and InstanceName columns.
            Dim table As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()
            For iX As Integer = 0 To table.Rows.Count - 1
                srv = CType(table.Rows(iX)("ServerName"), String)
                ' A default instance has a DBNull InstanceName, so only named instances get the
                ' suffix; for example, "DB1" with "SQLEXPRESS" gives "DB1\SQLEXPRESS".
                If Not table.Rows(iX)("InstanceName") Is Nothing Then
                    If Not IsDBNull(table.Rows(iX)("InstanceName")) Then
                        srv &= "\" & table.Rows(iX)("InstanceName")
                    End If
                End If
                cboServerList.Items.Add(srv)
            Next
            ' Setting SelectedIndex raises SelectedIndexChanged, which rebuilds the connection
            ' string for the first found server.
            If cboServerList.Items.Count > 0 Then
                cboServerList.SelectedIndex = 0
            End If
            cboServerList.Items.Add("<Browse for more...>")
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.Cursor = crs
            Application.DoEvents()
        End Try
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Show()
    End Sub

    Private Sub cboAuthentication_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAuthentication.SelectedIndexChanged
        ' Matching uses the display text, so these literals must stay identical to the items added
        ' in the constructor and to the cases in BuildConnectionStringNoDatabase.
        Select Case cboAuthentication.Text
            Case "SQL Server Authentication"
                Me.lblUser.Enabled = True
                Me.lblPassword.Enabled = True
                Me.txtUserName.Enabled = True
                Me.txtPassword.Enabled = True
            Case "Windows Authentication"
                Me.lblUser.Enabled = False
                Me.lblPassword.Enabled = False
                Me.txtUserName.Enabled = False
                Me.txtPassword.Enabled = False
            Case Else
        End Select
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

    Private Sub cboServerList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboServerList.SelectedIndexChanged
        ' Both the placeholder added in the constructor and the trailing entry added by
        ' ListSQLServers start a fresh enumeration.
        If cboServerList.Text = "<Browse for more...>" OrElse cboServerList.Text = "<Browse for SQL Servers...>" Then
            ListSQLServers()
        End If
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cboServerList.Items.Add("<Browse for SQL Servers...>")

        cboAuthentication.Items.Add("SQL Server Authentication")
        cboAuthentication.Items.Add("Windows Authentication")
        ' Setting SelectedIndex fires cboAuthentication_SelectedIndexChanged, which enables the
        ' credential fields and builds the first connection string.
        cboAuthentication.SelectedIndex = 0

    End Sub

    Private Sub txtPortNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPortNumber.TextChanged
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds a string with no Initial Catalog. A non-empty port is appended after a comma, so
    ''' "DB1" with port "1433" gives Data Source "DB1,1433". If the authentication text matches
    ''' neither case, the result is an empty string.
    ''' </summary>
    Private Sub BuildConnectionStringNoDatabase()
        Dim connStr As String = ""
        Dim Server As String = cboServerList.Text
        Dim csb As New SqlConnectionStringBuilder()

        Select Case cboAuthentication.Text
            Case "SQL Server Authentication"
                ' No Database
                csb.DataSource = Server & IIf(txtPortNumber.Text = "", "", "," + txtPortNumber.Text)
                csb.UserID = txtUserName.Text
                csb.Password = txtPassword.Text
                connStr = csb.ConnectionString

            Case "Windows Authentication"
                ' No Database
                csb.DataSource = Server & IIf(txtPortNumber.Text = "", "", "," + txtPortNumber.Text)
                csb.IntegratedSecurity = True
                connStr = csb.ConnectionString

            Case Else
        End Select

        'SQL Express workaround. 
        Try
            ' Overwrites the selected list item with the combo's current text; any exception from
            ' this assignment is discarded by the empty Catch.
            If (cboServerList.SelectedIndex <> -1) Then
                cboServerList.Items(cboServerList.SelectedIndex) = Server
            End If
        Catch ex As Exception
        End Try

        txtConnectionString.Text = connStr

    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Try
            ' Build connection string
            BuildConnectionStringNoDatabase()

            ' Create and connect to the initial connection
            Dim connStr As String = txtConnectionString.Text
            ' Opening the connection and reading the Databases schema proves the login can query
            ' the server. Only this success path enables btnOK; any failure shows the exception
            ' text and leaves OK disabled.
            Using sqlConn As New SqlConnection(connStr)

                ' Test connection and populate databases
                Dim databases As DataTable
                sqlConn.Open()
                databases = sqlConn.GetSchema("Databases")
                sqlConn.Close()
            End Using
            btnOK.Enabled = True
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Application.DoEvents()
        End Try


    End Sub

    Private Sub cboServerList_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboServerList.TextChanged
        ' Typing a server name directly also invalidates an earlier successful test.
        BuildConnectionStringNoDatabase()
        btnOK.Enabled = False
    End Sub

End Class
