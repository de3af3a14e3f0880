' A form that imports a generic CSV and shows its progress in a log. On load it first calls
' several database update routines, then restores each import checkbox and the last file path from
' the user's registry settings, fills the data-type name table and loads interfaces. When the
' window handle is destroyed, the same settings are written back under the same registry key.
' BuildList and DumpList read and log id/name pairs from a table. Two buttons step forwards and
' backwards through error positions in the log text box, held in oErrorOffsets.
Imports FendaToCommon.ADOSupport
Imports FendaToCommon.RegistryFunctions
Imports System.Drawing.Printing
Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml

Partial Public Class frmImportFullGenericCSV
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' btnCancel_Click sets this to True.
    ''' </summary>
    Private bCancel As Boolean = False
    ''' <summary>
    ''' Key is an error's index and value is a character offset in txtLog. The navigation buttons
    ''' look entries up by key with Item(nVisibleError), so keys must run 0 to Count-1 without gaps
    ''' for wrapping to work.
    ''' </summary>
    Private oErrorOffsets As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' -1 until the user first steps through errors; otherwise an index into oErrorOffsets.
    ''' </summary>
    Private nVisibleError As Integer = -1

    Private oTags As New List(Of String)
    Private bDuplicateTag As Boolean = False
    Private oDuplicateTags As New List(Of DuplicateTagClass)
    ''' <summary>
    ''' Pairs a tag name with the line number it was found on.
    ''' </summary>
    Private Class DuplicateTagClass
        Public Name As String
        Public LineNumber As Integer
        Public Sub New(ByVal sName As String, ByVal nLine As Integer)
            Name = sName
            LineNumber = nLine
        End Sub
    End Class
    Private oMessages As New SortedDictionary(Of String, Integer)
    Private oTrends As New SortedDictionary(Of String, Integer)
    Private oEventCategories As New SortedDictionary(Of String, Integer)
    Private oDataTypes As New SortedDictionary(Of String, Integer)
    Private oScreens As New SortedDictionary(Of String, Integer)
    ''' <summary>
    ''' Outer key is an integer, and each inner dictionary maps names to integers.
    ''' </summary>
    Private oSections As New SortedDictionary(Of Integer, SortedDictionary(Of String, Integer))
    Private oColumns As New SortedDictionary(Of Integer, SortedDictionary(Of String, Integer))
    Private oSectionsById As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Integer))
    Private oColumnsById As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Integer))
    Private oPermissiveScreens As New SortedDictionary(Of String, Integer)
    Private oPermissives As New SortedDictionary(Of String, Integer)
    Private nImportFileVersion As Integer = 1

    ''' <summary>
    ''' Keyed by screen name; each Screen also keeps its own Words keyed by name.
    ''' </summary>
    Private oUserDefinedDriveDiagnosticsInsert As New Dictionary(Of String, Screen)

    Private Class Word
        Public Name As String
        Public Id As Integer
        Public Type As Integer
    End Class

    Private Class Screen
        Public Name As String
        Public Id As Integer
        Public Words As New Dictionary(Of String, Word)
    End Class

    Private oMinMaxOverviewInsert As New Dictionary(Of String, MinMaxScreen)
    Private oFeedbackValuesOverviewInsert As New Dictionary(Of String, FeedbackValuesScreen)

    Private Class MinMaxScreen
        Public Name As String
        Public Id As Integer
    End Class

    Private Class FeedbackValuesScreen
        Public Name As String
        Public Id As Integer
    End Class

    Private sInterfaceXML As String = ""
    Private oInterfaces As New Dictionary(Of Integer, InterfaceClass)

    ''' <summary>
    ''' One id/name row read by BuildList; BuildList never sets bResolved, so it stays False.
    ''' </summary>
    Private Class UnresolvedInfo
        Public nId As Integer
        Public sName As String
        Public bResolved As Boolean
    End Class

    Private Class InterfaceClass
        Public oXMLItemList As XmlNodeList
        Public nId As Integer
        Public sName As String
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Writes the table name as a heading, then one "id,name" line indented by two spaces for each
    ''' entry, in the dictionary's enumeration order.
    ''' </summary>
    Private Sub DumpList(ByVal oUnresolvedList As Dictionary(Of Integer, UnresolvedInfo), ByVal sTable As String)
        Log(sTable & ":", False)
        For Each oInfo As KeyValuePair(Of Integer, UnresolvedInfo) In oUnresolvedList
            Log("  " & oInfo.Value.nId & "," & oInfo.Value.sName, False)
        Next
    End Sub

    ''' <summary>
    ''' Clears the list first, so a second call replaces the contents instead of adding to them.
    ''' Rows are keyed by id, so a repeated id makes Add throw. The empty Catch ends the read
    ''' quietly and keeps whatever rows were read before that point.
    ''' </summary>
    Private Sub BuildList(ByVal oUnresolvedList As Dictionary(Of Integer, UnresolvedInfo), ByVal sTable As String, ByVal sNameKey As String, ByVal sIdKey As String)
        Dim sdr As SqlDataReader = Nothing
        Dim sColumns As String = sNameKey & "," & sIdKey

        oUnresolvedList.Clear()
        Try
            sdr = ExecuteSQLWithReturnLog("Select " & sColumns & " From " & sTable, gsConnectionString, 30)
            Do While sdr.Read
                Dim oInfo As New UnresolvedInfo
                oInfo.nId = GetCleanIDValue(sdr(sIdKey))
                oInfo.sName = GetCleanValue(sdr(sNameKey))
                oUnresolvedList.Add(oInfo.nId, oInfo)
            Loop
        Catch ex As Exception
        Finally
            ' Sits in Finally so the reader is closed after an exception as well. It is only
            ' closed if it was opened and is still open.
            If sdr IsNot Nothing AndAlso sdr.IsClosed = False Then sdr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The database update routines run before the settings are restored and before LoadInterfaces.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateUserDefinedDriveDiagnosticsDatabase()

        UpdateMinMaxOverviewDatabase()

        UpdateScreenSortOrder()

        FixDriveInfoLengthColumn()

        ' A box is checked only when the stored value is exactly "1". With no stored value, Tags
        ' and Drive Overview default to checked and the others default to unchecked.
        chkTags.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkTags", "1", False) = "1", True, False)
        chkGroups.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkGroups", "0", False) = "1", True, False)
        chkDriveOverview.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkDriveOverview", "1", False) = "1", True, False)
        chkTrends.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkTrends", "0", False) = "1", True, False)
        chkEventCategories.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkEventCategories", "0", False) = "1", True, False)
        chkPermissives.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkPermissives", "0", False) = "1", True, False)
        chkUsers.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkUsers", "0", False) = "1", True, False)
        chkMessages.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkMessages", "0", False) = "1", True, False)

        chkUserDefinedDriveDiagnostics.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkUserDefinedDriveDiagnostics", "0", False) = "1", True, False)
        chkMinMaxOverview.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkMinMaxOverview", "0", False) = "1", True, False)
        chkFeedbackOverviews.Checked = IIf(GetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkFeedbackOverviews", "0", False) = "1", True, False)

        ' Maps lowercase type names to type codes, and several aliases share one code. For example
        ' "float", "single", "real" and "real32" all give 5. The default string comparer is
        ' case-sensitive, so a lookup such as "Int16" will not match.
        oDataTypes.Add("int16", 1)
        oDataTypes.Add("int32", 2)
        oDataTypes.Add("bit", 3)
        oDataTypes.Add("byte", 4)
        oDataTypes.Add("real32", 5)
        oDataTypes.Add("real64", 6)
        'Add our options ....
        oDataTypes.Add("bool", 3)
        oDataTypes.Add("boolean", 3)
        oDataTypes.Add("int", 2)
        oDataTypes.Add("dword", 2)
        oDataTypes.Add("real", 5)
        oDataTypes.Add("float", 5)
        oDataTypes.Add("single", 5)
        oDataTypes.Add("double", 6)

        LoadInterfaces()
        ' Restores the last file path, falling back to "C:\A.csv".
        txtFileName.Text = GetUserRegistryValue("UHMI\Editor\GenericFullImport", "File", "C:\A.csv", False)

    End Sub

    ''' <summary>
    ''' Saves each checkbox as 1 or 0, which matches the "1" test in _Load.
    ''' </summary>
    Private Sub _HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkTags", IIf(chkTags.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkGroups", IIf(chkGroups.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkDriveOverview", IIf(chkDriveOverview.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkTrends", IIf(chkTrends.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkEventCategories", IIf(chkEventCategories.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkPermissives", IIf(chkPermissives.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkUsers", IIf(chkUsers.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkMessages", IIf(chkMessages.Checked, 1, 0))

        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkUserDefinedDriveDiagnostics", IIf(chkUserDefinedDriveDiagnostics.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkMinMaxOverview", IIf(chkMinMaxOverview.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "chkFeedbackOverviews", IIf(chkFeedbackOverviews.Checked, 1, 0))
        SetUserRegistryValue("UHMI\Editor\GenericFullImport", "File", txtFileName.Text)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        bCancel = True
    End Sub

    ''' <summary>
    ''' Steps to the next error. The first press goes to index 0, and after that the index wraps
    ''' with Mod. For example, with 3 errors the index after 2 is (2+1) Mod 3 = 0. This expects
    ''' oErrorOffsets to hold at least one entry.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If nVisibleError = -1 Then
            nVisibleError = 0
        Else
            nVisibleError = (nVisibleError + 1) Mod oErrorOffsets.Count
        End If
        ' Placing the caret at the stored offset and then scrolling to it brings that error into
        ' view.
        txtLog.SelectionStart = oErrorOffsets.Item(nVisibleError)
        txtLog.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Steps to the previous error. The first press goes to the last entry, and stepping below 0
    ''' wraps to the end. For example, with 3 errors the index before 0 is 2.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If nVisibleError = -1 Then
            nVisibleError = oErrorOffsets.Count - 1
        Else
            nVisibleError -= 1
            If nVisibleError < 0 Then nVisibleError = oErrorOffsets.Count - 1
        End If

        ' Uses the same caret-and-scroll approach as Button1, so it has the same requirement that
        ' oErrorOffsets holds at least one entry.
        txtLog.SelectionStart = oErrorOffsets.Item(nVisibleError)
        txtLog.ScrollToCaret()
    End Sub

End Class
