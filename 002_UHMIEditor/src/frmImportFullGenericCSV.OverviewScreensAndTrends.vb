' Inserts records parsed from a generic CSV import into SQL Server tables: min/max and
' feedback-values overview screens and their items, user-defined drive diagnostics screens with
' their words and word layouts, and trends; it also deletes rows left unresolved. Each insert
' method pads or length-checks the field array, collects validation messages and a fatal flag,
' logs them, and skips the insert only on fatal problems. The insert SQL is built as text and ends
' with SELECT SCOPE_IDENTITY(), and the new id is read back. Screens, words and trends are cached
' by lower-cased name in the form's dictionaries, so parent records must be processed before the
' rows that refer to them.
Imports System.Data.SqlClient

Partial Public Class frmImportFullGenericCSV
  Inherits System.Windows.Forms.Form

#Region "Inserting Screens"
  ''' <summary>
  ''' Inserts one screen row for the current server. It then caches a MinMaxScreen, holding the new
  ''' id, in oMinMaxOverviewInsert under the lower-cased sLine(1), so later Min/Max item records can
  ''' resolve the screen id by name.
  ''' </summary>
  Private Sub InsertMinMaxOverviewScreen(ByVal nLine As Integer, ByVal sScreenName As String, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False

    Dim nIndex As Integer
    ' Padding makes sLine(1) exist. The loop fills only the newly added slots with "", so a
    ' one-element line gets sLine(1) = "" instead of Nothing before the checks below.
    If sLine.Length < 2 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(1)
      For i As Integer = nIndex To 1
        sLine(i) = ""
      Next

    End If

    ' Both the passed screen name and field 1 must be non-empty; the row stores sScreenName while
    ' the cache key comes from sLine(1).
    If sLine(1) = "" Or sScreenName = "" Then
      sError = "No name"
      bFatal = True
    End If

    ' bFatal is passed to Log, and a fatal error returns before any SQL is built.
    If sError <> "" Then
      Log("Error: Bad 'Min/Max Overview Screen' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
      If bFatal Then Return
    End If


    Dim sSQLInsert As String : sSQLInsert = ""
    sSQLInsert = "Insert MinMaxOverviewScreens (ServerId,Name) Values ("
    sSQLInsert &= gnServerId & ","
    ' Doubling single quotes keeps the name a single T-SQL literal, e.g. O'Neil becomes 'O''Neil'.
    sSQLInsert &= "'" & Replace(sScreenName, "'", "''") & "'"
    ' The second statement returns the identity of the row just inserted as the first column of
    ' the result, which reader(0) reads.
    sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

    Log("Inserting Min/Max Overview Screen '" & sScreenName & "'", False)

    Dim reader As SqlDataReader : reader = Nothing
    Try
      reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

      ' The screen is cached only when the identity row is read; if execution throws, the empty
      ' Catch leaves it uncached, and later items for it log "not in file".
      If reader.Read() Then
        Dim oScreen As frmImportFullGenericCSV.MinMaxScreen = New frmImportFullGenericCSV.MinMaxScreen
        oScreen.Name = sScreenName
        oScreen.Id = reader(0)

        ' Dictionary.Add throws on a duplicate key, so a second screen with the same name in any
        ' letter case is inserted but not cached; the exception is swallowed by the Catch.
        oMinMaxOverviewInsert.Add(LCase(sLine(1)), oScreen)
      End If

    Catch ex As Exception

    Finally
      ' The reader is closed whether the read, the cast of the id or the cache insert succeeded or
      ' threw.
      If reader IsNot Nothing Then
        If Not reader.IsClosed Then reader.Close()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Uses the same pattern as the Min/Max screen but inserts no ServerId. The cached Screen's Words
  ''' dictionary is filled later by word records for this screen.
  ''' </summary>
  Private Sub InsertUserDefinedDriveDiagnosticsScreen(ByVal nLine As Integer, ByVal sScreenName As String, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False

    Dim nIndex As Integer
    If sLine.Length < 2 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(1)
      For i As Integer = nIndex To 1
        sLine(i) = ""
      Next

    End If

    If sLine(1) = "" Or sScreenName = "" Then
      sError = "No name"
      bFatal = True
    End If

    If sError <> "" Then
      Log("Error: Bad 'User Defined Drive Diagnostics Screen' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
      If bFatal Then Return
    End If


    Dim sSQLInsert As String : sSQLInsert = ""
    sSQLInsert = "Insert UserDefinedDriveDiagnosticsScreens (Name) Values ("
    sSQLInsert &= "'" & Replace(sScreenName, "'", "''") & "'"
    sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

    Log("Inserting User Defined Drive Diagnostics Screen '" & sScreenName & "'", False)

    Dim reader As SqlDataReader : reader = Nothing
    Try
      reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

      If reader.Read() Then
        Dim oScreen As frmImportFullGenericCSV.Screen = New frmImportFullGenericCSV.Screen
        oScreen.Name = sScreenName
        oScreen.Id = reader(0)

        ' Key is the lower-cased field 1, matching the lookups done by the word and layout
        ' methods.
        oUserDefinedDriveDiagnosticsInsert.Add(LCase(sLine(1)), oScreen)
      End If

    Catch ex As Exception

    Finally
      If reader IsNot Nothing Then
        If Not reader.IsClosed Then reader.Close()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Fields are 1 screen name, 2 title, 3 expression, 4 format string, 5 units and 6 sort order;
  ''' the array is padded to seven elements. The parent screen id comes from
  ''' oFeedbackValuesOverviewInsert.
  ''' </summary>
  Private Sub InsertFeedbackValuesOverviewItem(ByVal nLine As Integer, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False

    Dim nIndex As Integer
    If sLine.Length < 7 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(6)
      For i As Integer = nIndex To 6
        sLine(i) = ""
      Next

    End If
    Dim orScreen As frmImportFullGenericCSV.FeedbackValuesScreen = Nothing
    Dim nScreenId As Integer = 0

    If sLine(1) = "" Then
      sError &= "No name"
      bFatal = True
    Else
      ' An unknown screen is fatal because the item would need a parent id.
      If Not oFeedbackValuesOverviewInsert.ContainsKey(LCase(sLine(1))) Then
        sError = "Screen '" & sLine(1) & "' not in file."
        bFatal = True
      Else
        orScreen = oFeedbackValuesOverviewInsert(LCase(sLine(1)))
        nScreenId = orScreen.Id
      End If
    End If

    If sLine(2) = "" Then
      sError &= "Bad Title"
      bFatal = True
    End If

    ' A blank expression is reported but not fatal, so the row is still inserted with an empty
    ' expression.
    If sLine(3) = "" Then
      If sError <> "" Then sError &= ","
      sError &= "Blank Expression"
    End If

    ' Sort order stays SQL NULL when blank or non-numeric; a non-numeric value is dropped without
    ' any message. "3" becomes 3 through ToSqlNumber.
    Dim sSortOrder As String = "NULL"
    If sLine(6) <> "" Then
      If IsNumeric(sLine(6)) Then sSortOrder = ToSqlNumber(sLine(6))
    End If
    If sError <> "" Then
      Log("Error: Bad 'Feedback Values Overview' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
      If bFatal Then Return
    End If


    Dim sSQLInsert As String : sSQLInsert = ""
    ' Values follow the column list: fields 2 to 5 become quoted strings and SortOrder is a bare
    ' number or NULL.
    sSQLInsert = "Insert FeedbackValuesOverviewScreenItems (ServerId,FeedbackValuesOverviewScreenId,Title,Expression,FormatString,Units,SortOrder) Values ("
    sSQLInsert &= gnServerId & ","
    sSQLInsert &= nScreenId & ","
    sSQLInsert &= "'" & Replace(sLine(2), "'", "''") & "',"
    sSQLInsert &= "'" & Replace(sLine(3), "'", "''") & "',"
    sSQLInsert &= "'" & Replace(sLine(4), "'", "''") & "',"
    sSQLInsert &= "'" & Replace(sLine(5), "'", "''") & "',"
    sSQLInsert &= sSortOrder & ""
    sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

    Log("Inserting Feedback Values Overview Item '" & sLine(1) & "', '" & sLine(2) & "'", False)

    Dim reader As SqlDataReader : reader = Nothing
    Try
      reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

      ' The returned identity is not kept, since no later record refers to items.
      If reader.Read() Then

      End If

    Catch ex As Exception

    Finally
      If reader IsNot Nothing Then
        If Not reader.IsClosed Then reader.Close()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Fields are 1 screen, 2 title, 3/4 min value and label, 5/6 max value and label, 7 expression,
  ''' 8 format string, 9 show caption, 10 in-range caption, 11/12 in-range colors, 13 out-range
  ''' caption, 14/15 out-range colors and 16 sort order. The array is padded to 17 elements.
  ''' </summary>
  Private Sub InsertMinMaxOverviewItem(ByVal nLine As Integer, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False

    Dim nIndex As Integer
    If sLine.Length < 17 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(16)
      For i As Integer = nIndex To 16
        sLine(i) = ""
      Next

    End If
    Dim orScreen As frmImportFullGenericCSV.MinMaxScreen = Nothing
    Dim nScreenId As Integer = 0

    If sLine(1) = "" Then
      sError &= "No name"
      bFatal = True
    Else
      If Not oMinMaxOverviewInsert.ContainsKey(LCase(sLine(1))) Then
        sError = "Screen '" & sLine(1) & "' not in file."
        bFatal = True
      Else
        orScreen = oMinMaxOverviewInsert(LCase(sLine(1)))
        nScreenId = orScreen.Id
      End If
    End If

    If sLine(2) = "" Then
      sError &= "Bad Title"
      bFatal = True
    End If

    If sLine(7) = "" Then
      If sError <> "" Then sError &= ","
      sError &= "Blank Expression"
    End If

    ' Only text that IsBoolean accepts is considered; any such value other than "false"
    ' (case-insensitive) becomes 1. For example, "True" gives 1, while blank or invalid text gives
    ' 0 without a message.
    Dim sShowCaption As String = "0"
    If IsBoolean(sLine(9)) Then sShowCaption = IIf(LCase(sLine(9)) <> "false", "1", "0")

    ' The four color checks are non-fatal: a blank or invalid color is logged but still inserted
    ' as the given text. OrElse keeps IsColor from being called on blank text.
    If sLine(11) = "" OrElse Not IsColor(sLine(11)) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad In Range Foreground Color"
    End If

    If sLine(12) = "" OrElse Not IsColor(sLine(12)) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad In Range Background Color"
    End If

    If sLine(14) = "" OrElse Not IsColor(sLine(14)) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Out Range Foreground Color"
    End If

    If sLine(15) = "" OrElse Not IsColor(sLine(15)) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Out Range Background Color"
    End If

    Dim sSortOrder As String = "NULL"
      If sLine(16) <> "" Then
        If IsNumeric(sLine(16)) Then sSortOrder = ToSqlNumber(sLine(16))
      End If

      ' Only a missing name, an unknown screen or a missing title abort the insert; color and
      ' expression problems are logged and the row is still written.
      If sError <> "" Then
        Log("Error: Bad 'Min/Max Overview' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
        If bFatal Then Return
      End If


      Dim sSQLInsert As String : sSQLInsert = ""
      sSQLInsert = "Insert MinMaxOverviewScreenItems (ServerId,MinMaxOverviewScreenId,Title,MinValue,MinLabel,MaxValue,MaxLabel,Expression,FormatString,ShowCaption,InRangeCaption,InRangeForeColor,InRangeBackColor,OutRangeCaption,OutRangeForeColor,OutRangeBackColor,SortOrder) Values ("
      sSQLInsert &= gnServerId & ","
      sSQLInsert &= nScreenId & ","
      sSQLInsert &= "'" & Replace(sLine(2), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(3), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(4), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(5), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(6), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(7), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(8), "'", "''") & "',"
      ' ShowCaption is inserted unquoted as 0 or 1, while every other text field, including the
      ' min and max values, is a quoted literal.
      sSQLInsert &= sShowCaption & ","
      sSQLInsert &= "'" & Replace(sLine(10), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(11), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(12), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(13), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(14), "'", "''") & "',"
      sSQLInsert &= "'" & Replace(sLine(15), "'", "''") & "',"
      sSQLInsert &= sSortOrder & ""
      sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

      Log("Inserting Min/Max Overview Item '" & sLine(1) & "', '" & sLine(2) & "'", False)

      Dim reader As SqlDataReader : reader = Nothing
      Try
        reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

        If reader.Read() Then

        End If

      Catch ex As Exception

      Finally
        If reader IsNot Nothing Then
          If Not reader.IsClosed Then reader.Close()
        End If
      End Try

  End Sub

#End Region

#Region "Inserting Words/Layout"
  ''' <summary>
  ''' Creates a word on a drive diagnostics screen and caches it, with its id and type, in that
  ''' screen's Words dictionary under the lower-cased word name. Layout records look the word up
  ''' there.
  ''' </summary>
  Private Sub InsertUserDefinedDriveDiagnosticsScreenWord(ByVal nLine As Integer, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False
    'Line #,	Screen, 	WordName,	Type, 	ClientLabel, 	FillInEmptyValues,	Visible,	SortOrder )

    Dim nIndex As Integer
    If sLine.Length < 8 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(7)
      For i As Integer = nIndex To 7
        sLine(i) = ""
      Next

    End If

    Dim nScreenId As Integer = 0
    Dim orScreen As frmImportFullGenericCSV.Screen = Nothing
    If sLine(1) = "" Then
      sError &= "No name"
      bFatal = True
    Else
      If Not oUserDefinedDriveDiagnosticsInsert.ContainsKey(LCase(sLine(1))) Then
        sError = "Screen '" & sLine(1) & "' not in file."
        bFatal = True
      Else
        orScreen = oUserDefinedDriveDiagnosticsInsert(LCase(sLine(1)))
        nScreenId = orScreen.Id
      End If
    End If

    Dim sWordName As String = ""
    If sLine(2) = "" Then
      sError &= "Bad Word Name"
      bFatal = True
    Else
      ' sWordName already holds the quoted SQL literal, and this quoted form is also what the
      ' cached Word's Name receives.
      sWordName = "'" & Replace(sLine(2), "'", "''") & "'"
    End If


    Dim nType As Integer = 0
    If sLine(3) = "" Then
      sError &= "No Type"
      bFatal = True
    Else
      ' A type must be numeric and equal to one of the four UserDefinedWordType members; any other
      ' number is fatal.
      If Not IsNumeric(sLine(3)) Then
        sError &= "Type must be 1, 16, 32, or 255"
        bFatal = True
      Else
        nType = Val(sLine(3))
        Select Case nType
          ' The accepted values fall into this empty branch and need no further action.
          Case CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.Bit), CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.Word16Bit), CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.Word32Bit), CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode)
          Case Else
            sError &= "Type must be 1, 16, 32, or 255"
            bFatal = True
        End Select
      End If

    End If

    Dim sClientLabel As String = ""
    ' When no client label is given, the word name is used as the label.
    If sLine(4) = "" Then
      sClientLabel = "'" & Replace(sLine(2), "'", "''") & "'"
    Else
      sClientLabel = "'" & Replace(sLine(4), "'", "''") & "'"
    End If

    Dim sFillInEmptyValues As String = "0"
    ' FillInEmptyValues and Visible follow the same rule as ShowCaption: any accepted boolean
    ' except "false" gives 1, and anything else gives 0.
    If IsBoolean(sLine(5)) Then sFillInEmptyValues = IIf(LCase(sLine(5)) <> "false", "1", "0")

    Dim sVisible As String = "0"
    If IsBoolean(sLine(6)) Then
      sVisible = IIf(LCase(sLine(6)) <> "false", "1", "0")
    End If

    Dim sSortOrder As String = "NULL"
      If sLine(7) <> "" Then
        If IsNumeric(sLine(7)) Then sSortOrder = ToSqlNumber(sLine(7))
      End If

    ' Without an explicit sort order, the word gets the count of words already cached for its
    ' screen, so unnumbered words take 0, 1, 2 in file order. For example, the third cached word
    ' gets 2.
    If sSortOrder = "NULL" AndAlso orScreen IsNot Nothing Then sSortOrder = orScreen.Words.Count

      If sError <> "" Then
        Log("Error: Bad 'User Defined Drive Diagnostics Screen Word' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
        If bFatal Then Return
      End If


      Dim sSQLInsert As String : sSQLInsert = ""
      sSQLInsert = "Insert UserDefinedDriveDiagnosticsScreenWords (UserDefinedDriveDiagnosticsScreenID,Name,Type,ClientLabel,FillInEmptyValues,Visible,SortOrder) Values ("
      sSQLInsert &= nScreenId & ","
      sSQLInsert &= sWordName & ","
      sSQLInsert &= nType & ","
      sSQLInsert &= sClientLabel & ","
      sSQLInsert &= sFillInEmptyValues & ","
      sSQLInsert &= sVisible & ","
      sSQLInsert &= sSortOrder
      sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

      Log("Inserting User Defined Drive Diagnostics Screen Word '" & sLine(1) & "', '" & sLine(2) & "'", False)

      Dim reader As SqlDataReader : reader = Nothing
      Try
        reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

        If reader.Read() Then
          Dim oWord As frmImportFullGenericCSV.Word = New frmImportFullGenericCSV.Word
          oWord.Name = sWordName
          oWord.Id = reader(0)
          oWord.Type = nType

          ' The word is cached only if the identity was read. A duplicate name on the same screen
          ' makes Add throw after the row is inserted, and the Catch swallows the exception.
          orScreen.Words.Add(LCase(sLine(2)), oWord)
        End If

      Catch ex As Exception

      Finally
        If reader IsNot Nothing Then
          If Not reader.IsClosed Then reader.Close()
        End If
      End Try
  End Sub

  ''' <summary>
  ''' Adds one indexed value layout to a word. Both the screen and the word must already be cached,
  ''' and the word's cached Type selects the color defaults and checks below.
  ''' </summary>
  Private Sub InsertUserDefinedDriveDiagnosticsScreenWordLayout(ByVal nLine As Integer, ByVal sLine() As String)
    Dim sError As String = ""
    Dim bFatal As Boolean = False
    'Line #,  Screen, 	WordName,	Index,	ClientLabel,	SetColor, 	BackgroundColor)

    Dim nIndex As Integer
    If sLine.Length < 7 Then
      nIndex = sLine.Length
      ReDim Preserve sLine(6)
      For i As Integer = nIndex To 6
        sLine(i) = ""
      Next

    End If
    Dim orScreen As frmImportFullGenericCSV.Screen = Nothing
    Dim orWord As frmImportFullGenericCSV.Word = Nothing
    Dim nScreenId As Integer = 0
    Dim nWordId As Integer = 0
    Dim nWordType As Integer = 0

    If sLine(1) = "" Then
      sError &= "No name"
      bFatal = True
    Else
      If Not oUserDefinedDriveDiagnosticsInsert.ContainsKey(LCase(sLine(1))) Then
        sError = "Screen '" & sLine(1) & "' not in file."
        bFatal = True
      Else
        orScreen = oUserDefinedDriveDiagnosticsInsert(LCase(sLine(1)))
        nScreenId = orScreen.Id

        If sLine(2) = "" Then
          sError &= "No word name"
          bFatal = True
        Else
          ' Word names are looked up only inside the resolved screen, so the same word name can
          ' exist on different screens.
          If Not orScreen.Words.ContainsKey(LCase(sLine(2))) Then
            sError = "Word '" & sLine(2) & "' not in file."
            bFatal = True
          Else
            orWord = orScreen.Words(LCase(sLine(2)))
            nWordId = orWord.Id
            nWordType = orWord.Type
          End If
        End If
      End If
    End If


    Dim nIndexValue As Integer = 0
    If sLine(3) = "" Then
      sError &= "No Index"
      bFatal = True
    Else
      If Not IsNumeric(sLine(3)) Then
        sError &= "Index must be numeric"
        bFatal = True
      Else
        ' Val reads the numeric field for the index stored in the [Index] column.
        nIndexValue = Val(sLine(3))
      End If
    End If

    Dim sClientLabel As String = ""
    If sLine(4) = "" Then
      ' The default label is built from the index, e.g. index 3 gives 'Value 3'.
      sClientLabel = "'Value " & nIndexValue & "'"
    Else
      sClientLabel = "'" & Replace(sLine(4), "'", "''") & "'"
    End If

    ' IntegerCode words default to 'ControlText' and other types to 'Lime'. A given value that is
    ' not a valid color is reported and the default is kept.
    Dim sSetColor As String = IIf(nWordType = CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode), "'ControlText'", "'Lime'")
    If sLine(5) <> "" Then
        If IsColor(sLine(5)) Then
          sSetColor = "'" & Replace(sLine(5), "'", "''") & "'"
        Else
          If sError <> "" Then sError &= ","
          sError &= "Bad Set Color"
        End If
      End If

    ' An invalid background color keeps 'Control'. It is reported only for words that are not
    ' IntegerCode; for IntegerCode words it is ignored without a message.
    Dim sClearColor As String = "'Control'"
    If sLine(6) <> "" Then
      If IsColor(sLine(6)) Then
        sClearColor = "'" & Replace(sLine(6), "'", "''") & "'"
      Else
        If nWordType <> CInt(FendaToCommon.CommonGlobal.UserDefinedWordType.IntegerCode) Then
          If sError <> "" Then sError &= ","
          sError &= "Bad Background Color"
        End If
      End If
    End If

      If sError <> "" Then
        Log("Error: Bad 'User Defined Drive Diagnostics Screen Word Layout' record at line # " & nLine & vbCrLf & "  " & sError, bFatal)
        If bFatal Then Return
      End If


      Dim sSQLInsert As String : sSQLInsert = ""
      ' Index is bracketed because INDEX is a reserved word in T-SQL.
      sSQLInsert = "Insert UserDefinedDriveDiagnosticsWordLayout (UserDefinedDriveDiagnosticsScreenWordID,[Index],SetColor,ClearColor,ClientLabel) Values ("
      sSQLInsert &= nWordId & ","
      sSQLInsert &= nIndexValue & ","
      sSQLInsert &= sSetColor & ","
      sSQLInsert &= sClearColor & ","
      sSQLInsert &= sClientLabel
      sSQLInsert &= "); Select SCOPE_IDENTITY() As Id;"

      Log("Inserting User Defined Drive Diagnostics Screen Word Layout '" & sLine(1) & "', '" & sLine(2) & "', '" & sLine(3) & "'", False)

      Dim reader As SqlDataReader : reader = Nothing
      Try
        reader = ExecuteSQLWithReturnLog(sSQLInsert, gsConnectionString, 30)

        If reader.Read() Then

        End If

      Catch ex As Exception

      Finally
        If reader IsNot Nothing Then
          If Not reader.IsClosed Then reader.Close()
        End If
      End Try
  End Sub

#End Region

#Region "Inserting Trends"

  ''' <summary>
  ''' Checks each field against the array length instead of padding, and OrElse avoids reading past
  ''' the end of a short line. Every problem is logged as non-fatal, but any message still skips the
  ''' insert.
  ''' </summary>
  Private Sub InsertTrend(ByVal nLine As Integer, ByVal sLine() As String)
    Dim sError As String = ""
    If sLine.Length < 2 OrElse sLine(1) = "" Then
      sError = "No name"
    End If

    If sLine.Length < 3 OrElse (sLine(2) = "" Or Not IsNumeric(sLine(2))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Raw Hours"
    End If

    If sLine.Length < 4 OrElse (sLine(3) = "" Or Not IsNumeric(sLine(3))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Reduced Hours"
    End If

    If sLine.Length < 5 OrElse (sLine(4) = "" Or Not IsNumeric(sLine(4))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Raw Sample Rate"
    End If

    If sLine.Length < 6 OrElse (sLine(5) = "" Or Not IsNumeric(sLine(5))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Reduction Interval"
    End If

    If sLine.Length < 7 OrElse (sLine(6) = "" Or Not IsNumeric(sLine(6))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Raw Block Sample Count"
    End If

    If sLine.Length < 8 OrElse (sLine(7) = "" Or Not IsNumeric(sLine(7))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Reduced Block Sample Count"
    End If


    If sLine.Length < 9 OrElse (sLine(8) = "" Or Not IsNumeric(sLine(8))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Raw Block Count"
    End If

    If sLine.Length < 10 OrElse (sLine(9) = "" Or Not IsNumeric(sLine(9))) Then
      If sError <> "" Then sError &= ","
      sError &= "Bad Reduced Block Count"
    End If

    If sError <> "" Then
      Log("Error: Bad 'Trend' record at line # " & nLine & vbCrLf & "  " & sError, False)
    Else

      Dim sSQL As String = ""

      Dim reader As SqlDataReader : reader = Nothing
      Try
        ' Fields 2 to 9 map in order to the numeric columns and are written through ToSqlNumber;
        ' validation has already ensured that IsNumeric accepts each one.
        sSQL &= "Insert Trends (ServerId,Name,RawHours,ReducedHours,RawSampleRateMs,ReducedSampleRate,RawBlockSampleCount,ReducedBlockSampleCount,RawBlockCount,ReducedBlockCount) Values ("
        sSQL &= gnServerId & ","
        sSQL &= "'" & Replace(sLine(1), "'", "''") & "',"
        sSQL &= ToSqlNumber(sLine(2)) & ","
        sSQL &= ToSqlNumber(sLine(3)) & ","
        sSQL &= ToSqlNumber(sLine(4)) & ","
        sSQL &= ToSqlNumber(sLine(5)) & ","
        sSQL &= ToSqlNumber(sLine(6)) & ","
        sSQL &= ToSqlNumber(sLine(7)) & ","
        sSQL &= ToSqlNumber(sLine(8)) & ","
        sSQL &= ToSqlNumber(sLine(9))
        sSQL &= ");"
        sSQL &= "Select SCOPE_IDENTITY();"

        Log("Inserting Trend '" & sLine(1) & "'", False)

        reader = ExecuteSQLWithReturnLog(sSQL, gsConnectionString, 30)

        If reader.Read Then

          ' oTrends maps the lower-cased trend name to the identity value exactly as the reader
          ' returns it. A duplicate name makes Add throw after the insert, and the Catch swallows
          ' it.
          oTrends.Add(LCase(sLine(1)), reader(0))
        End If

      Catch ex As Exception

      Finally
        If reader IsNot Nothing Then
          If Not reader.IsClosed Then reader.Close()
        End If
      End Try

    End If

  End Sub

  ''' <summary>
  ''' CDbl parses with the current culture, then the round-trip "R" format with the invariant
  ''' culture always writes '.' as the decimal separator. For example, "2,5" on a comma-decimal
  ''' culture becomes 2.5, and "1e3" becomes 1000.
  ''' </summary>
  Private Function ToSqlNumber(ByVal sValue As String) As String
    Return CDbl(sValue).ToString("R", System.Globalization.CultureInfo.InvariantCulture)
  End Function
#End Region

#Region "Deleting old records"

  ''' <summary>
  ''' Deletes, one statement per row, every entry in the list whose bResolved flag is still false,
  ''' matching rows by Value.nId rather than by the dictionary key. The name and the SQL are logged
  ''' before each delete.
  ''' </summary>
  Private Sub DeleteList(ByVal oUnresolvedList As Dictionary(Of Integer, UnresolvedInfo), ByVal sTable As String)
    Log("Deleting Unresolved " & sTable, False)

    For Each kvp As KeyValuePair(Of Integer, UnresolvedInfo) In oUnresolvedList
      If Not kvp.Value.bResolved Then
        Log("  " & kvp.Value.sName, False)
        Dim sSQL = "Delete " & sTable & " Where Id = " & kvp.Value.nId
        Log("  " & sSQL, False)
        ExecuteSQLLog(sSQL, gsConnectionString)

      End If
    Next
  End Sub

#End Region

End Class
