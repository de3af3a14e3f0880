' Stand-in for Microsoft SQL Server for the UHMI Database Editor: splits the T-SQL batches the
' editor sends into statements and rewrites each into SQLite's dialect (INSERT without INTO,
' DELETE without FROM, TOP, IsNull, string +, SCOPE_IDENTITY, N'' literals, [dbo]. and catalog
' names, SQL Server's CREATE TABLE / ALTER TABLE forms).
Module SqlTranslator
    Private ReadOnly oStarters As New HashSet(Of String)(Split("INSERT DELETE UPDATE ALTER CREATE DROP IF ELSE EXEC EXECUTE BACKUP RESTORE USE SET SELECT"))

    ''' <summary>
    ''' Tokens of T-SQL text, which joined give the text back: blanks (a comment becomes one blank),
    ''' 'strings' and N'strings', [names], "names", words (with @ and #), numbers and single signs.
    ''' </summary>
    Public Function Tokens(ByVal s As String) As List(Of String)
        Dim oList As New List(Of String)
        Dim i As Integer = 0
        While i < s.Length
            Dim c As Char = s(i), j As Integer = i + 1, bComment As Boolean = False
            Dim cNext As Char = If(j < s.Length, s(j), " "c)
            If Char.IsWhiteSpace(c) Then
                While j < s.Length AndAlso Char.IsWhiteSpace(s(j)) : j += 1 : End While
            ElseIf c = "-"c AndAlso cNext = "-"c Then
                j = s.IndexOf(vbLf, i) : If j < 0 Then j = s.Length
                bComment = True
            ElseIf c = "/"c AndAlso cNext = "*"c Then
                j = s.IndexOf("*/", i + 2) : j = If(j < 0, s.Length, j + 2)
                bComment = True
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso cNext = "'"c) Then
                If c <> "'"c Then j += 1
                Do
                    Dim k As Integer = s.IndexOf("'"c, j)
                    If k < 0 Then j = s.Length : Exit Do
                    j = k + 1
                    If j < s.Length AndAlso s(j) = "'"c Then j += 1 Else Exit Do
                Loop
            ElseIf c = "["c OrElse c = """"c Then
                ' A bracketed or quoted name ends at the first closing mark here; SQL Server reads
                ' ]] inside brackets and "" inside double quotes as one escaped mark, which this
                ' stub does not.
                j = s.IndexOf(If(c = "["c, "]"c, """"c), j) + 1 : If j = 0 Then j = s.Length
            ElseIf Char.IsDigit(c) Then
                ' A number ends where a letter follows, as in SQL Server ("MessageId = 5Order By").
                Dim bHex As Boolean = (c = "0"c AndAlso (cNext = "x"c OrElse cNext = "X"c))
                If bHex Then j += 1
                While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c OrElse (bHex AndAlso Uri.IsHexDigit(s(j))))
                    j += 1
                End While
                If j < s.Length AndAlso Char.IsLetter(s(j)) Then oList.Add(s.Substring(i, j - i)) : i = j : oList.Add(" ") : Continue While
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse "_@#$".Contains(s(j)))
                    j += 1
                End While
            End If
            oList.Add(If(bComment, " ", s.Substring(i, j - i)))
            i = j
        End While
        Return oList
    End Function

    Public Function IsBlank(ByVal t As String) As Boolean
        Return t = "" OrElse Char.IsWhiteSpace(t(0))
    End Function

    Public Function IsString(ByVal t As String) As Boolean
        Return t.StartsWith("'") OrElse t.StartsWith("N'", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The tokens of s that are not blanks.</summary>
    Public Function Words(ByVal s As String) As List(Of String)
        Return Tokens(s).Where(Function(t) Not IsBlank(t)).ToList()
    End Function

    ''' <summary>A name or literal without its quotes: [X], "X", 'X' and N'X' give X.</summary>
    Public Function Unquote(ByVal t As String) As String
        If t.StartsWith("N'", StringComparison.OrdinalIgnoreCase) Then t = t.Substring(1)
        If t.Length >= 2 AndAlso "['""".Contains(t(0)) Then Return t.Substring(1, t.Length - 2).Replace("''", "'")
        Return t
    End Function

    ''' <summary>
    ''' The statements of a batch. A statement ends at ";" or where the next one begins without
    ''' one (a statement keyword outside parentheses); CREATE PROCEDURE takes the rest of the batch.
    ''' </summary>
    Public Function SplitBatch(ByVal s As String) As List(Of String)
        Dim oList As New List(Of String), oCurrent As New StringBuilder
        Dim nDepth As Integer = 0, nCase As Integer = 0, sFirst As String = "", sPrev As String = ""
        Dim bSet As Boolean = False, bMain As Boolean = False, bBody As Boolean = False, bInsert As Boolean = False
        For Each t As String In Tokens(s)
            Dim u As String = t.ToUpperInvariant()
            If Not IsBlank(t) AndAlso nDepth = 0 AndAlso Not bBody Then
                Dim bNew As Boolean = (u = ";")
                If Not bNew AndAlso sFirst <> "" AndAlso oStarters.Contains(u) Then
                    Select Case u
                        Case "SELECT"
                            bNew = Not ("(,UNION,ALL,EXCEPT,INTERSECT".Split(","c).Contains(sPrev) OrElse bInsert OrElse (sFirst = "WITH" AndAlso Not bMain))
                            bMain = True : bInsert = False
                        Case "SET" : bNew = Not (sFirst = "UPDATE" AndAlso Not bSet) : bSet = True
                        Case "INSERT", "UPDATE", "DELETE" : bNew = Not (sFirst = "WITH" AndAlso Not bMain) : bMain = True : bInsert = (u = "INSERT")
                        Case "ALTER", "DROP" : bNew = (sFirst <> "ALTER")
                        Case "ELSE" : bNew = (nCase = 0)
                        Case Else : bNew = True
                    End Select
                End If
                If bNew Then
                    If oCurrent.ToString().Trim() <> "" Then oList.Add(oCurrent.ToString())
                    oCurrent.Clear() : sFirst = "" : sPrev = "" : bSet = False : bMain = False : bInsert = False : nCase = 0
                End If
                If u = ";" Then Continue For
            End If
            oCurrent.Append(t)
            If IsBlank(t) Then Continue For
            If t = "(" Then nDepth += 1 Else If t = ")" Then nDepth -= 1
            If nDepth = 0 AndAlso u = "CASE" Then nCase += 1 Else If nDepth = 0 AndAlso u = "END" Then nCase -= 1
            If sFirst = "" Then sFirst = u : bInsert = (u = "INSERT")
            If (sFirst = "CREATE" OrElse sFirst = "ALTER") AndAlso (u = "PROC" OrElse u = "PROCEDURE") Then bBody = True
            If u = "VALUES" Then bInsert = False
            sPrev = u
        Next
        If oCurrent.ToString().Trim() <> "" Then oList.Add(oCurrent.ToString())
        Return oList
    End Function

    ''' <summary>Rewrites one T-SQL statement (query, DML or plain DDL) for SQLite.</summary>
    Public Function Translate(ByVal s As String) As String
        Dim t As List(Of String) = Tokens(s)
        Dim w As List(Of Integer) = Enumerable.Range(0, t.Count).Where(Function(n) Not IsBlank(t(n))).ToList()
        Dim oInsert As New SortedDictionary(Of Integer, String)
        Dim Word = Function(k As Integer) If(k >= 0 AndAlso k < w.Count, t(w(k)).ToUpperInvariant(), "")
        For k As Integer = 0 To w.Count - 1
            Dim i As Integer = w(k), u As String = Word(k)
            If u.StartsWith("N'") Then t(i) = t(i).Substring(1)
            Select Case u
                Case "DBO", "[DBO]", "MASTER", "[MASTER]"
                    While Word(k + 1) = "."
                        t(i) = "" : k += 1 : i = w(k)
                    End While
                    If t(i) = "." Then t(i) = ""
                Case "SYS", "INFORMATION_SCHEMA"
                    If Word(k + 1) = "." Then t(i) = u & "_" & Unquote(t(w(k + 2))) : t(w(k + 1)) = "" : t(w(k + 2)) = ""
                Case "INSERT" : If Word(k + 1) <> "INTO" Then t(i) = "INSERT INTO"
                Case "DELETE" : If Word(k + 1) <> "FROM" Then t(i) = "DELETE FROM"
                ' SQLite's ifnull keeps the type of whichever argument it returns, whereas SQL
                ' Server's ISNULL converts the result to the first argument's type, which can
                ' truncate the second.
                Case "ISNULL" : t(i) = "ifnull"
                ' Both names map to last_insert_rowid, which gives 0 when nothing has been
                ' inserted, where SQL Server gives NULL and also tells @@IDENTITY apart from
                ' SCOPE_IDENTITY by scope.
                Case "SCOPE_IDENTITY" : t(i) = "last_insert_rowid"
                Case "@@IDENTITY" : t(i) = "last_insert_rowid()"
                ' Any collation name becomes NOCASE, so a case-sensitive collation named in the
                ' statement still compares case-insensitively here, unlike SQL Server.
                Case "COLLATE" : t(w(k + 1)) = "NOCASE"
                ' Only a + beside a string literal becomes ||; SQL Server also concatenates with +
                ' when both operands are string columns or variables, which SQLite treats as
                ' numeric addition.
                Case "+" : If IsString(t(w(k - 1))) OrElse IsString(t(w(k + 1))) Then t(i) = "||"
                Case "TOP"
                    ' SELECT TOP n ... becomes SELECT ... LIMIT n, the LIMIT placed where that SELECT ends.
                    Dim bParen As Boolean = (Word(k + 1) = "(")
                    Dim sCount As String = t(w(k + If(bParen, 2, 1)))
                    For n As Integer = k To k + If(bParen, 3, 1) : t(w(n)) = "" : Next
                    Dim nDepth As Integer = 0, nEnd As Integer = t.Count
                    For n As Integer = i To t.Count - 1
                        If t(n) = "(" Then nDepth += 1
                        If t(n) = ")" Then nDepth -= 1
                        If nDepth < 0 Then nEnd = n : Exit For
                    Next
                    oInsert(nEnd) = " LIMIT " & sCount & " "
            End Select
        Next
        ' SELECT Alias = expression becomes SELECT expression AS Alias.
        If Word(0) = "SELECT" AndAlso Word(2) = "=" AndAlso w.Count > 3 AndAlso Char.IsLetter(t(w(1))(0)) Then
            Dim nDepth As Integer = 0, nEnd As Integer = t.Count
            For n As Integer = w(3) To t.Count - 1
                If t(n) = "(" Then nDepth += 1
                If t(n) = ")" Then nDepth -= 1
                If nDepth = 0 AndAlso (t(n) = "," OrElse t(n).ToUpperInvariant() = "FROM") Then nEnd = n : Exit For
            Next
            oInsert(nEnd) = " AS " & t(w(1)) & " "
            t(w(1)) = "" : t(w(2)) = ""
        End If
        For Each o In oInsert.Reverse()
            t.Insert(o.Key, o.Value)
        Next
        Return String.Concat(t)
    End Function

    ''' <summary>The comma-separated parts of tokens t(nFrom .. nTo) that lie outside parentheses.</summary>
    Private Function SplitParts(ByVal t As List(Of String), ByVal nFrom As Integer, ByVal nTo As Integer) As List(Of String)
        Dim oList As New List(Of String), oPart As New StringBuilder, nDepth As Integer = 0
        For n As Integer = nFrom To nTo
            If t(n) = "(" Then nDepth += 1
            If t(n) = ")" Then nDepth -= 1
            If t(n) = "," AndAlso nDepth = 0 Then oList.Add(oPart.ToString()) : oPart.Clear() Else oPart.Append(t(n))
        Next
        If oPart.ToString().Trim() <> "" Then oList.Add(oPart.ToString())
        Return oList
    End Function

    ''' <summary>
    ''' A SQL Server column definition for SQLite: "[Id] [int] IDENTITY(1,1) NOT NULL" becomes an
    ''' autoincrementing INTEGER PRIMARY KEY; other types keep their declared name and size (text
    ''' types compare case-insensitively, as SQL Server's default collation does).
    ''' </summary>
    Public Function ColumnDef(ByVal s As String) As String
        Dim w As List(Of String) = Words(s)
        Dim sType As String = Unquote(w(1)), n As Integer = 2
        If n < w.Count AndAlso w(n) = "(" Then
            While w(n) <> ")" : sType &= If(w(n).ToUpperInvariant() = "MAX", "2147483647", w(n)) : n += 1 : End While
            sType &= ")" : n += 1
        End If
        Dim oRest As New List(Of String), bIdentity As Boolean = False
        While n < w.Count
            Select Case w(n).ToUpperInvariant()
                Case "COLLATE" : n += 1
                Case "CLUSTERED", "NONCLUSTERED", "ASC", "DESC"
                Case "IDENTITY"
                    bIdentity = True
                    ' The seed and increment in IDENTITY(seed, increment) are skipped; SQLite's
                    ' AUTOINCREMENT counts up by one whatever seed and step SQL Server would use.
                    If n + 1 < w.Count AndAlso w(n + 1) = "(" Then n = w.IndexOf(")", n)
                Case "PRIMARY" : If bIdentity Then n += 1 Else oRest.Add(w(n))
                Case Else : oRest.Add(w(n))
            End Select
            n += 1
        End While
        If bIdentity Then sType = "integer PRIMARY KEY AUTOINCREMENT"
        ' NOCASE folds only ASCII letters, while SQL Server's case-insensitive collations also
        ' treat accented capitals and small letters, such as É and é, as equal.
        If Regex.IsMatch(sType, "char|text", RegexOptions.IgnoreCase) Then sType &= " COLLATE NOCASE"
        Return (w(0) & " " & sType & " " & String.Join(" ", oRest)).Trim()
    End Function

    ''' <summary>CREATE TABLE with SQL Server's IDENTITY, constraint options and file groups, for SQLite.</summary>
    Public Function TranslateCreateTable(ByVal s As String) As String
        Dim t As List(Of String) = Tokens(Translate(s))
        Dim nOpen As Integer = t.IndexOf("("), nDepth As Integer = 0, nClose As Integer = t.Count - 1
        For n As Integer = nOpen To t.Count - 1
            If t(n) = "(" Then nDepth += 1
            If t(n) = ")" Then nDepth -= 1
            If nDepth = 0 Then nClose = n : Exit For
        Next
        Dim oDefs As New List(Of String), sIdentity As String = ""
        ' FOREIGN KEY and CHECK constraints are left out of the SQLite table, so unlike SQL Server
        ' they are not enforced here.
        For Each sPart As String In SplitParts(t, nOpen + 1, nClose - 1)
            Dim w As List(Of String) = Words(sPart)
            Dim sKind As String = w(0).ToUpperInvariant()
            If sKind = "CONSTRAINT" Then w.RemoveRange(0, 2) : sKind = w(0).ToUpperInvariant()
            If sKind = "PRIMARY" OrElse sKind = "UNIQUE" Then
                Dim oCols As New List(Of String)
                For n As Integer = w.IndexOf("(") + 1 To w.IndexOf(")") - 1
                    If w(n) <> "," AndAlso w(n).ToUpperInvariant() <> "ASC" AndAlso w(n).ToUpperInvariant() <> "DESC" Then oCols.Add(w(n))
                Next
                If Not (oCols.Count = 1 AndAlso String.Equals(Unquote(oCols(0)), sIdentity, StringComparison.OrdinalIgnoreCase)) Then
                    oDefs.Add(If(sKind = "PRIMARY", "PRIMARY KEY (", "UNIQUE (") & String.Join(", ", oCols) & ")")
                End If
            ElseIf sKind <> "FOREIGN" AndAlso sKind <> "CHECK" Then
                Dim sDef As String = ColumnDef(sPart)
                If sDef.Contains("AUTOINCREMENT") Then sIdentity = Unquote(w(0))
                oDefs.Add(sDef)
            End If
        Next
        Return String.Concat(t.Take(nOpen)) & "(" & String.Join(", ", oDefs) & ")"
    End Function

    ''' <summary>ALTER TABLE T ADD a ..., b ...: one SQLite ADD COLUMN statement per column.</summary>
    Public Function TranslateAddColumns(ByVal s As String) As List(Of String)
        Dim t As List(Of String) = Tokens(Translate(s))
        Dim nAdd As Integer = t.FindIndex(Function(x) x.ToUpperInvariant() = "ADD")
        Dim sHead As String = String.Concat(t.Take(nAdd)).Trim()
        ' Constraints added with ADD CONSTRAINT are dropped here, where SQL Server would create
        ' and enforce them.
        Return SplitParts(t, nAdd + 1, t.Count - 1).Where(Function(p) Words(p)(0).ToUpperInvariant() <> "CONSTRAINT").
            Select(Function(p) sHead & " ADD COLUMN " & ColumnDef(p)).ToList()
    End Function

    ''' <summary>The column definitions of a stored CREATE TABLE text.</summary>
    Public Function TableParts(ByVal sCreate As String) As List(Of String)
        Dim t As List(Of String) = Tokens(sCreate)
        Return SplitParts(t, t.IndexOf("(") + 1, t.LastIndexOf(")") - 1).Select(Function(p) p.Trim()).ToList()
    End Function
End Module
