Namespace UHMIControls

    ''' <summary>
    ''' File / Select Database: SQL Server, SQL login and database of the UHMI configuration.
    ''' ConnectionString is read into the boxes when set and built from them on OK, with the keywords
    ''' Data Source, Initial Catalog, User ID and Password.
    ''' </summary>
    Public Class frmSelectDatabaseForClientSettings
        Inherits Form

        ''' <summary>
        ''' Public so callers can preset or read single fields. ConnectionString reads and writes
        ''' all four together.
        ''' </summary>
        Public ReadOnly txtServer As New TextBox
        Public ReadOnly txtUserId As New TextBox
        Public ReadOnly txtPassword As New TextBox
        Public ReadOnly txtDatabase As New TextBox

        Public Sub New()
            Text = "Select Database"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ' Sized to the layout below, with rows at 10, 40, 70 and 100 and buttons at 135.
            ' AddRow makes each box 360 - 115 = 245 wide.
            ClientSize = New Size(360, 170)
            txtPassword.UseSystemPasswordChar = True
            frmLogin.AddRow(Me, "SQL Server", txtServer, 10)
            frmLogin.AddRow(Me, "Login", txtUserId, 40)
            frmLogin.AddRow(Me, "Password", txtPassword, 70)
            frmLogin.AddRow(Me, "Database", txtDatabase, 100)
            frmLogin.AddButtons(Me, 135)
        End Sub

        Public Property ConnectionString As String
            Get
                ' A new builder is made on each read, so the text always reflects the boxes as
                ' they are now. The builder quotes values that need it, such as a password holding
                ' ";".
                Dim oBuilder As New SqlConnectionStringBuilder
                oBuilder.DataSource = Trim(txtServer.Text)
                oBuilder.InitialCatalog = Trim(txtDatabase.Text)
                oBuilder.UserID = Trim(txtUserId.Text)
                ' The password is not trimmed, so leading or trailing spaces stay part of it.
                oBuilder.Password = txtPassword.Text
                Return oBuilder.ConnectionString
            End Get
            Set(ByVal value As String)
                ' Only the four keywords shown are copied into the boxes. Any other keywords in
                ' value, such as a timeout, are not kept and are missing from the string the
                ' getter builds.
                Dim oBuilder As New SqlConnectionStringBuilder
                Try
                    oBuilder.ConnectionString = If(value, "")
                Catch ex As ArgumentException
                    ' Text that is no connection string leaves the boxes empty.
                End Try
                ' The builder gives empty strings for keywords absent from value, so those boxes
                ' are cleared.
                txtServer.Text = oBuilder.DataSource
                txtDatabase.Text = oBuilder.InitialCatalog
                txtUserId.Text = oBuilder.UserID
                txtPassword.Text = oBuilder.Password
            End Set
        End Property

    End Class

    ''' <summary>Help / About: the program's title and version, with the copyright and rights lines passed in.</summary>
    Public Class AboutBox2
        Inherits Form

        Public Sub New(ByVal sCopyright As String, ByVal sRights As String)
            ' GetEntryAssembly can return Nothing when there is no managed entry point; the title
            ' and version then come from this assembly.
            Dim oAssembly As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
            Dim oTitle As Reflection.AssemblyTitleAttribute = Attribute.GetCustomAttribute(oAssembly, GetType(Reflection.AssemblyTitleAttribute))
            ' Without a non-empty title attribute, the assembly's simple name is used.
            Dim sTitle As String = If(oTitle IsNot Nothing AndAlso oTitle.Title <> "", oTitle.Title, oAssembly.GetName().Name)
            Text = "About " & sTitle
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(360, 160)
            Dim nTop As Integer = 10
            For Each sLine As String In {sTitle, "Version " & oAssembly.GetName().Version.ToString(), sCopyright, sRights}
                Controls.Add(New Label With {.Text = sLine, .Left = 10, .Top = nTop, .Width = 340})
                nTop += 28
            Next
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 275, .Top = 125, .Width = 75}
            Controls.Add(btnOK)
            AcceptButton = btnOK
            ' Enter and Esc both press the single OK button.
            CancelButton = btnOK
        End Sub

    End Class

End Namespace
