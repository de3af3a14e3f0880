Imports FendaToCommon
Imports FendaToCommon.CommonGlobal

Namespace UHMIControls

    ''' <summary>One layout entry of a word: a bit (or, for an integer code word, a code) and how it shows.</summary>
    Public Class UserDefinedWordLayout
        Public Index As Integer
        Public ClientLabel As String
        Public SetColor As String
        Public ClearColor As String
    End Class

    ''' <summary>One word of a user-defined drive diagnostics screen.</summary>
    Public Class UserDefinedWord
        Public Name As String
        Public Type As UserDefinedWordType
        Public ClientLabel As String
        Public FillInEmptyValues As Boolean
        Public Visible As Boolean
        Public ReadOnly Layout As New List(Of UserDefinedWordLayout)
    End Class

    ''' <summary>A user-defined drive diagnostics screen with its words in SortOrder.</summary>
    Public Class UserDefinedScreen
        Public Name As String
        Public ReadOnly Words As New List(Of UserDefinedWord)
    End Class

    ''' <summary>The user-defined drive diagnostics screens, read from the UserDefinedDriveDiagnostics* tables.</summary>
    Public Module DriveOverviewSupport

        ''' <summary>Screens loaded so far, by name (any case).</summary>
        Public ReadOnly oUserDefinedScreens As New Dictionary(Of String, UserDefinedScreen)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The editor's open preview window, if any.</summary>
        Public oUserDefinedPreview As frmUserDefined

        ''' <summary>
        ''' Reads the screen named sScreenName, its words (by SortOrder) and their layout entries (by
        ''' Index) into oUserDefinedScreens. A name with no screen row adds nothing.
        ''' </summary>
        Public Sub LoadUserDefinedScreen(ByVal sScreenName As String, ByVal sConnectionString As String)
            Using oConnection As New SqlConnection(sConnectionString)
                oConnection.Open()
                Dim oScreens As DataTable = GetTable(oConnection, "Select Id, Name From UserDefinedDriveDiagnosticsScreens Where Name=@p0", sScreenName)
                If oScreens.Rows.Count = 0 Then Exit Sub
                Dim oScreen As New UserDefinedScreen With {.Name = GetCleanValue(oScreens.Rows(0)("Name"))}
                Dim oWords As DataTable = GetTable(oConnection, "Select * From UserDefinedDriveDiagnosticsScreenWords Where UserDefinedDriveDiagnosticsScreenID=@p0 Order By SortOrder", oScreens.Rows(0)("Id"))
                For Each oRow As DataRow In oWords.Rows
                    Dim oWord As New UserDefinedWord With {
                        .Name = GetCleanValue(oRow("Name")), .Type = GetCleanIntegerValue(oRow("Type")),
                        .ClientLabel = GetCleanValue(oRow("ClientLabel")), .FillInEmptyValues = GetCleanBooleanValue(oRow("FillInEmptyValues")),
                        .Visible = IsDBNull(oRow("Visible")) OrElse GetCleanBooleanValue(oRow("Visible"))}
                    For Each oLayoutRow As DataRow In GetTable(oConnection, "Select * From UserDefinedDriveDiagnosticsWordLayout Where UserDefinedDriveDiagnosticsScreenWordID=@p0 Order By [Index]", oRow("Id")).Rows
                        oWord.Layout.Add(New UserDefinedWordLayout With {
                            .Index = GetCleanIntegerValue(oLayoutRow("Index")), .ClientLabel = GetCleanValue(oLayoutRow("ClientLabel")),
                            .SetColor = GetCleanValue(oLayoutRow("SetColor")), .ClearColor = GetCleanValue(oLayoutRow("ClearColor"))})
                    Next
                    oScreen.Words.Add(oWord)
                Next
                oUserDefinedScreens(oScreen.Name) = oScreen
            End Using
        End Sub

        Private Function GetTable(ByVal oConnection As SqlConnection, ByVal sSQL As String, ByVal oValue As Object) As DataTable
            Dim oCommand As New SqlCommand(sSQL, oConnection)
            oCommand.Parameters.AddWithValue("@p0", oValue)
            Dim oTable As New DataTable
            Using oReader As SqlDataReader = oCommand.ExecuteReader()
                oTable.Load(oReader)
            End Using
            Return oTable
        End Function

    End Module

    ''' <summary>
    ''' A user-defined drive diagnostics screen for one drive: a box per visible word. Bit words list
    ''' their bits (16 or 32 of them for word types, empty bits filled with "Bit n" where the word
    ''' asks for it), integer code words their codes with the code's colours. Without live values
    ''' (the editor's preview) every bit shows its clear colour. The debug details (word names,
    ''' bit and code numbers) show unless bHideDebug is set.
    ''' </summary>
    Public Class frmUserDefined
        Inherits Form

        Public ReadOnly oPanel As New FlowLayoutPanel

        Public Sub New(ByVal oDriveDiagnosticsInfo As DriveDiagnosticsInfoClass, ByVal bPreview As Boolean, ByVal bHideDebug As Boolean)
            Dim sScreenName As String = oDriveDiagnosticsInfo.DriveInfo.sUserDefinedScreenName
            Text = oDriveDiagnosticsInfo.SectionName & " - " & sScreenName & If(bPreview, " (Preview)", "")
            ClientSize = New Size(800, 600)
            oPanel.Dock = DockStyle.Fill
            oPanel.AutoScroll = True
            Controls.Add(oPanel)
            Dim oScreen As UserDefinedScreen = Nothing
            If Not oUserDefinedScreens.TryGetValue(sScreenName, oScreen) Then
                oPanel.Controls.Add(New Label With {.Text = "Screen '" & sScreenName & "' is not defined.", .AutoSize = True})
                Exit Sub
            End If
            For Each oWord As UserDefinedWord In oScreen.Words
                If oWord.Visible Then oPanel.Controls.Add(CreateWordBox(oWord, bHideDebug))
            Next
        End Sub

        Private Function CreateWordBox(ByVal oWord As UserDefinedWord, ByVal bHideDebug As Boolean) As GroupBox
            Dim oBox As New GroupBox With {.Text = If(oWord.ClientLabel <> "", oWord.ClientLabel, oWord.Name), .AutoSize = True, .MinimumSize = New Size(180, 0)}
            If Not bHideDebug Then oBox.Text &= " [" & oWord.Name & ", " & oWord.Type.ToString() & "]"
            Dim oList As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Dock = DockStyle.Fill, .WrapContents = False}
            oBox.Controls.Add(oList)
            Dim nBits As Integer = 0
            Select Case oWord.Type
                Case UserDefinedWordType.Word16Bit
                    nBits = 16
                Case UserDefinedWordType.Word32Bit
                    nBits = 32
            End Select
            If nBits > 0 Then
                For n As Integer = 0 To nBits - 1
                    Dim nBit As Integer = n
                    Dim oLayout As UserDefinedWordLayout = oWord.Layout.Find(Function(o) o.Index = nBit)
                    If oLayout IsNot Nothing Then
                        oList.Controls.Add(CreateLabel(oLayout.ClientLabel, nBit, "ControlText", oLayout.ClearColor, bHideDebug))
                    ElseIf oWord.FillInEmptyValues Then
                        oList.Controls.Add(CreateLabel("Bit " & nBit, nBit, "ControlText", "Control", bHideDebug))
                    End If
                Next
            Else
                ' A single bit shows its clear colour; an integer code shows each code in its own
                ' colours (SetColor foreground, ClearColor background).
                For Each oLayout As UserDefinedWordLayout In oWord.Layout
                    Dim sFore As String = If(oWord.Type = UserDefinedWordType.IntegerCode, oLayout.SetColor, "ControlText")
                    oList.Controls.Add(CreateLabel(oLayout.ClientLabel, oLayout.Index, sFore, oLayout.ClearColor, bHideDebug))
                Next
            End If
            Return oBox
        End Function

        Private Function CreateLabel(ByVal sText As String, ByVal nIndex As Integer, ByVal sForeColor As String, ByVal sBackColor As String, ByVal bHideDebug As Boolean) As Label
            Dim oLabel As New Label With {.Text = If(bHideDebug, "", nIndex & ": ") & sText, .AutoSize = False, .Width = 170, .Height = 20, .TextAlign = ContentAlignment.MiddleLeft}
            Dim oColor As Color = DeSerializeColor(sForeColor)
            If Not oColor.IsEmpty Then oLabel.ForeColor = oColor
            oColor = DeSerializeColor(sBackColor)
            If Not oColor.IsEmpty Then oLabel.BackColor = oColor
            Return oLabel
        End Function

    End Class

End Namespace
