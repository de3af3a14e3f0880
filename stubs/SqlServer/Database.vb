' Stand-in for Microsoft SQL Server for the UHMI Database Editor: a session's databases (one
' SQLite file each in the data folder), running the statements of a batch, stored procedures
' kept in the database, CREATE DATABASE, BACKUP and RESTORE as copies of the SQLite file.

''' <summary>A result column or parameter as SQL Server describes it.</summary>
Public Class Col
    Public Name As String = "", Type As String = "int", Size As Integer = -1, Prec As Byte = 18, Scale As Byte
    Public Nullable As Boolean = True, Identity As Boolean, Key As Boolean, Table As String = "", BaseName As String = ""

    ''' <summary>A declared type such as "int", "varchar(50)", "decimal(18,2)"; Nothing when there is none.</summary>
    Public Shared Function FromDeclared(ByVal sDeclared As String) As Col
        Dim m As Match = Regex.Match(sDeclared.ToLowerInvariant(), "^\s*(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+))?\s*\))?")
        Dim o As New Col, sArg As String = m.Groups(2).Value
        Select Case m.Groups(1).Value
            Case "" : Return Nothing
            ' smallint and tinyint are reported as int here, nchar and ntext as nvarchar, binary
            ' and image as varbinary, and any type not listed, such as date or money, as varchar.
            ' SQL Server describes each of these as its own type.
            Case "int", "integer", "smallint", "tinyint" : o.Type = "int"
            Case "bigint" : o.Type = "bigint"
            Case "bit" : o.Type = "bit"
            Case "float" : o.Type = "float"
            Case "real" : o.Type = "real"
            Case "decimal", "numeric"
                o.Type = "decimal"
                If sArg <> "" Then o.Prec = CByte(sArg) : o.Scale = CByte(Val(m.Groups(3).Value))
            Case "datetime" : o.Type = "datetime"
            Case "nvarchar", "nchar", "ntext" : o.Type = "nvarchar"
            Case "varbinary", "binary", "image" : o.Type = "varbinary"
            Case Else : o.Type = "varchar"
        End Select
        If Integer.TryParse(sArg, o.Size) = False Then o.Size = -1
        Return o
    End Function
End Class

''' <summary>A variable or parameter of the running batch.</summary>
Public Class Var
    Public Col As Col, Value As Object = DBNull.Value, Output As Boolean, Ordinal As Integer
End Class

''' <summary>An error with SQL Server's number, sent to the client as an ERROR token.</summary>
Public Class SqlFault
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(ByVal nNumber As Integer, ByVal sText As String)
        MyBase.New(sText)
        Number = nNumber
    End Sub
End Class

''' <summary>
''' One client's session: its current database, variables and SET options. The replies go to the
''' Send methods, which the TDS side writes as tokens; the script mode (--input) only prints messages.
''' </summary>
Public Class Session
    Public Shared sDataFolder As String
    Protected sDatabase As String = "master", sLoginDatabase As String = "master"
    Protected oDb As SqliteConnection
    Protected oVars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
    Protected bFmtOnly, bBrowse, bNoCount, bFailed As Boolean
    Protected nLevel As Integer
    Private Shared ReadOnly oSystem() As String = {"master", "tempdb", "model", "msdb"}
    ' The catalog SQL Server has and SQLite lacks, made for each connection: the procedure store,
    ' sysobjects / sys.objects / INFORMATION_SCHEMA.columns as views, sysdatabases as a table.
    Private Const sCatalog As String =
        "CREATE TABLE IF NOT EXISTS main.__procedures (Name text PRIMARY KEY COLLATE NOCASE, Params text, Body text);" &
        "CREATE TEMP TABLE sysdatabases (name varchar(128) COLLATE NOCASE, dbid int, crdate datetime, filename nvarchar(260));" &
        "CREATE TEMP VIEW sysobjects AS SELECT name COLLATE NOCASE AS name, rowid AS id, 'U' AS xtype, 'U' AS type FROM main.sqlite_master" &
        " WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND substr(name, 1, 2) <> '__' UNION ALL SELECT Name, rowid, 'P', 'P' FROM main.__procedures;" &
        "CREATE TEMP VIEW sys_objects AS SELECT name, lower(name) AS object_id, type, type AS type_desc FROM sysobjects;" &
        "CREATE TEMP VIEW information_schema_columns AS SELECT 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, p.name COLLATE NOCASE AS COLUMN_NAME," &
        " p.cid + 1 AS ORDINAL_POSITION, p.type AS DATA_TYPE FROM main.sqlite_master m, pragma_table_info(m.name) p" &
        " WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite%' AND substr(m.name, 1, 2) <> '__';"

    Protected Overridable Sub SendResult(ByVal oCols As List(Of Col), ByVal oRows As List(Of Object()))
    End Sub
    Protected Overridable Sub SendDone(ByVal nRows As Long, ByVal bCount As Boolean, ByVal nCommand As Integer, Optional ByVal bError As Boolean = False)
    End Sub
    Protected Overridable Sub SendProcEnd()
    End Sub
    Protected Overridable Sub SendDatabaseChange(ByVal sOld As String, ByVal sNew As String)
    End Sub
    Protected Overridable Sub SendMessage(ByVal bError As Boolean, ByVal nNumber As Integer, ByVal sText As String)
        If bError Then Console.Error.WriteLine("Msg " & nNumber & ": " & sText) Else Console.WriteLine(sText)
    End Sub

#Region "Databases"
    ''' <summary>The SQLite file of a database; names compare case-insensitively, as in SQL Server.</summary>
    Protected Shared Function DbFile(ByVal sName As String) As String
        Return Directory.GetFiles(sDataFolder, "*.db").FirstOrDefault(Function(s) String.Equals(Path.GetFileNameWithoutExtension(s), sName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function OpenFile(ByVal sFile As String, ByVal bCatalog As Boolean, Optional ByVal bReadOnly As Boolean = False) As SqliteConnection
        Dim oBuilder As New SqliteConnectionStringBuilder With {.DataSource = sFile, .Pooling = False}
        If bReadOnly Then oBuilder.Mode = SqliteOpenMode.ReadOnly
        Dim o As New SqliteConnection(oBuilder.ToString())
        o.Open()
        If bCatalog Then
            o.CreateFunction(Of String, String)("object_id", Function(s) If(s Is Nothing, Nothing, Regex.Replace(s, "\[?dbo\]?\.|[\[\]]", "", RegexOptions.IgnoreCase).ToLowerInvariant()))
            Exec(o, sCatalog)
        End If
        Return o
    End Function

    Protected Sub UseDatabase(ByVal sName As String, Optional ByVal bAnnounce As Boolean = True)
        Dim sFile As String = DbFile(sName)
        ' master, tempdb, model and msdb have no file here. They open as an empty in-memory SQLite
        ' database that holds only the catalog, so whatever is made in them is gone once the
        ' session switches database. In SQL Server they are real, lasting databases.
        If sFile Is Nothing AndAlso Not oSystem.Contains(sName.ToLowerInvariant()) Then Throw New SqlFault(911, "Database '" & sName & "' does not exist. Make sure that the name is entered correctly.")
        If oDb IsNot Nothing Then oDb.Dispose()
        oDb = OpenFile(If(sFile, ":memory:"), True)
        Dim sOld As String = sDatabase
        sDatabase = If(sFile Is Nothing, sName.ToLowerInvariant(), Path.GetFileNameWithoutExtension(sFile))
        If bAnnounce Then SendDatabaseChange(sOld, sDatabase)
    End Sub

    Private Sub CreateDatabase(ByVal sName As String)
        If DbFile(sName) IsNot Nothing OrElse oSystem.Contains(sName.ToLowerInvariant()) Then Throw New SqlFault(1801, "Database '" & sName & "' already exists. Choose a different database name.")
        OpenFile(Path.Combine(sDataFolder, sName & ".db"), True).Dispose()
    End Sub

    Private Shared Sub RefreshDatabases(ByVal oConn As SqliteConnection)
        Exec(oConn, "DELETE FROM temp.sysdatabases; INSERT INTO temp.sysdatabases (name, dbid) VALUES ('master', 1), ('tempdb', 2), ('model', 3), ('msdb', 4)")
        Dim nId As Integer = 5
        For Each sFile As String In Directory.GetFiles(sDataFolder, "*.db").OrderBy(Function(s) s)
            Exec(oConn, "INSERT INTO temp.sysdatabases VALUES (@p0, @p1, @p2, @p3)", Path.GetFileNameWithoutExtension(sFile), nId, File.GetCreationTime(sFile).ToString("yyyy-MM-dd HH:mm:ss.fff"), sFile)
            nId += 1
        Next
    End Sub

    ''' <summary>Creates database sName when missing and runs a script in it, batch by batch between GO lines, as sqlcmd -i does.</summary>
    Public Function RunScript(ByVal sName As String, ByVal sScript As String) As Integer
        Try
            If DbFile(sName) Is Nothing Then CreateDatabase(sName)
            UseDatabase(sName)
            ' Only a GO line with nothing after it splits the script. sqlcmd also accepts GO
            ' followed by a count and runs the batch that many times, and this pattern does not
            ' match such a line.
            For Each sBatch As String In Regex.Split(sScript, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If sBatch.Trim() <> "" Then ExecuteBatch(sBatch)
            Next
        Catch ex As Exception
            Fail(ex)
        End Try
        Return If(bFailed, 1, 0)
    End Function

    ''' <summary>What a pooled connection's reset asks for: the login's database and no variables or options left.</summary>
    Protected Sub Reset()
        oVars.Clear()
        bFmtOnly = False : bBrowse = False : bNoCount = False
        If sDatabase <> sLoginDatabase Then UseDatabase(sLoginDatabase, False)
    End Sub
#End Region

#Region "Statements"
    ''' <summary>Runs each statement of a batch; an error ends only its own statement.</summary>
    Public Sub ExecuteBatch(ByVal sText As String)
        Dim oList As List(Of String) = SplitBatch(sText)
        Dim i As Integer = 0
        While i < oList.Count
            Try
                Dim w As List(Of String) = Words(oList(i))
                If w(0).ToUpperInvariant() = "IF" Then
                    ' IF condition: the next statement runs only when it holds, the one after ELSE only when not.
                    Dim sCondition As String = oList(i).Substring(oList(i).IndexOf(w(0)) + 2)
                    If CLng(Rows("SELECT CASE WHEN " & Translate(sCondition) & " THEN 1 ELSE 0 END")(0)(0)) = 0 Then
                        i += 1
                        If i + 1 < oList.Count AndAlso Words(oList(i + 1))(0).ToUpperInvariant() = "ELSE" Then i += 1
                    End If
                ElseIf w(0).ToUpperInvariant() = "ELSE" Then
                    i += 1
                Else
                    Execute(oList(i), w, i = 0)
                End If
            Catch ex As Exception
                ' Every error, whatever its number, ends only the current statement, and the loop
                ' goes on. In SQL Server some errors, such as a failed conversion, abort the whole
                ' batch.
                Fail(ex)
            End Try
            i += 1
        End While
    End Sub

    ''' <summary>Sends an error in SQL Server's words (SQLite's messages mapped to SQL Server's numbers).</summary>
    Protected Sub Fail(ByVal ex As Exception)
        ' An error not mapped below keeps number 50000, the number SQL Server gives a RAISERROR
        ' with a message text. SQL Server itself would report such an error under its own number.
        Dim nNumber As Integer = 50000, sText As String = ex.Message
        If TypeOf ex Is SqlFault Then nNumber = CType(ex, SqlFault).Number
        If TypeOf ex Is SqliteException Then
            sText = Regex.Replace(sText, "^SQLite Error \d+: '(.*)'\.$", "$1", RegexOptions.Singleline)
            For Each a As String() In {New String() {"208", "no such table: (?:\w+\.)?(.+)", "Invalid object name '$1'."},
                                       New String() {"207", "no such column: (.+)", "Invalid column name '$1'."},
                                       New String() {"2705", "duplicate column name: (.+)", "Column names in each table must be unique. Column name '$1' is specified more than once."},
                                       New String() {"2714", "(?:table|index) (.+) already exists", "There is already an object named '$1' in the database."},
                                       New String() {"2627", "UNIQUE constraint failed: (.+)", "Violation of PRIMARY KEY constraint. Cannot insert duplicate key ($1)."},
                                       New String() {"515", "NOT NULL constraint failed: (.+)", "Cannot insert the value NULL into column '$1'; column does not allow nulls."},
                                       New String() {"102", "near ""(.+)"": syntax error", "Incorrect syntax near '$1'."}}
                If Regex.IsMatch(sText, a(1)) Then nNumber = CInt(a(0)) : sText = Regex.Replace(sText, "^.*?" & a(1) & ".*$", a(2), RegexOptions.Singleline) : Exit For
            Next
        End If
        bFailed = True
        SendMessage(True, nNumber, sText)
        SendDone(0, False, 0, True)
    End Sub

    Private Sub Execute(ByVal s As String, ByVal w As List(Of String), ByVal bFirst As Boolean)
        Dim sFirstWord As String = w(0).ToUpperInvariant(), sSecondWord As String = If(w.Count > 1, w(1).ToUpperInvariant(), "")
        Select Case sFirstWord
            Case "SET"
                Select Case sSecondWord
                    ' Only FMTONLY, NO_BROWSETABLE and NOCOUNT are kept, and any other SET
                    ' statement is accepted and does nothing here. SQL Server applies each valid
                    ' option and rejects unknown ones.
                    Case "FMTONLY" : bFmtOnly = (w(2).ToUpperInvariant() = "ON")
                    Case "NO_BROWSETABLE" : bBrowse = (w(2).ToUpperInvariant() = "ON")
                    ' bNoCount is only stored and restored in this class, so RunSql still sends
                    ' row counts through SendDone. SQL Server with NOCOUNT ON leaves the row count
                    ' out of its DONE tokens.
                    Case "NOCOUNT" : bNoCount = (w(2).ToUpperInvariant() = "ON")
                End Select
            Case "USE" : UseDatabase(Unquote(w(1)))
            Case "CREATE", "ALTER", "DROP"
                Dim d As List(Of String) = Words(Translate(s))
                If sSecondWord = "DATABASE" AndAlso sFirstWord = "CREATE" Then
                    CreateDatabase(Unquote(w(2)))
                ElseIf sFirstWord = "CREATE" AndAlso (sSecondWord = "PROC" OrElse sSecondWord = "PROCEDURE") Then
                    StoreProcedure(s)
                ElseIf sFirstWord = "CREATE" AndAlso sSecondWord = "TABLE" Then
                    RunSql(TranslateCreateTable(s))
                ElseIf sFirstWord = "ALTER" AndAlso d.Count > 4 AndAlso d(3).ToUpperInvariant() = "ADD" Then
                    For Each sSql As String In TranslateAddColumns(s) : RunSql(sSql) : Next
                ElseIf sFirstWord = "ALTER" AndAlso d.Count > 5 AndAlso d(3).ToUpperInvariant() = "ALTER" Then
                    AlterColumn(Unquote(d(2)), String.Join(" ", d.Skip(5)))
                Else
                    RunSql(Translate(s))
                End If
            Case "EXEC", "EXECUTE" : CallProcedure(w, 1)
            Case "BACKUP", "RESTORE" : BackupOrRestore(w)
            Case "SELECT" : If w.Count > 2 AndAlso w(1).StartsWith("@") AndAlso w(2) = "=" Then Assign(s) Else RunSql(Translate(s))
            Case "INSERT", "UPDATE", "DELETE", "WITH" : RunSql(Translate(s))
            Case Else : If bFirst Then CallProcedure(w, 0) Else RunSql(Translate(s))
        End Select
    End Sub

    ''' <summary>Runs one SQLite statement and sends its result set or its row count.</summary>
    Private Sub RunSql(ByVal sSql As String)
        Dim sVerb As String = Words(sSql)(0).ToUpperInvariant()
        If bFmtOnly AndAlso sVerb <> "SELECT" AndAlso sVerb <> "WITH" Then Return
        Dim oCols As List(Of Col) = Nothing, oRows As New List(Of Object()), nAffected As Integer
        RunQuery(oDb, sSql, oCols, oRows, nAffected)
        If oCols IsNot Nothing Then
            If bFmtOnly Then oRows.Clear()
            SendResult(oCols, oRows)
            SendDone(oRows.Count, True, &HC1)
        Else
            Dim nCommand As Integer = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, sVerb)
            SendDone(Math.Max(nAffected, 0), nCommand >= 0, If(nCommand >= 0, &HC3 + nCommand, 0))
        End If
    End Sub

    ''' <summary>Runs a SQLite statement whose @names are bound to the batch's variables; oCols stays Nothing for statements without results.</summary>
    Protected Sub RunQuery(ByVal oConn As SqliteConnection, ByVal sSql As String, ByRef oCols As List(Of Col), ByVal oRows As List(Of Object()), ByRef nAffected As Integer)
        If Regex.IsMatch(sSql, "\bsysdatabases\b", RegexOptions.IgnoreCase) Then RefreshDatabases(oConn)
        Using oCommand As SqliteCommand = oConn.CreateCommand()
            oCommand.CommandText = sSql
            For Each t As String In Tokens(sSql)
                If t.StartsWith("@") AndAlso Not t.StartsWith("@@") AndAlso Not oCommand.Parameters.Contains(t) Then
                    Dim oVar As Var = Nothing
                    If Not oVars.TryGetValue(t, oVar) Then Throw New SqlFault(137, "Must declare the scalar variable """ & t & """.")
                    oCommand.Parameters.AddWithValue(t, If(oVar.Value, DBNull.Value))
                End If
            Next
            Using r As SqliteDataReader = oCommand.ExecuteReader()
                If r.FieldCount > 0 Then
                    Dim oSchema As DataTable = r.GetSchemaTable()
                    While r.Read()
                        Dim a(r.FieldCount - 1) As Object
                        r.GetValues(a)
                        oRows.Add(a)
                    End While
                    oCols = Describe(oConn, oSchema, oRows)
                End If
                nAffected = r.RecordsAffected
            End Using
        End Using
    End Sub

    ''' <summary>The rows of a SQLite statement run in the current database.</summary>
    Private Function Rows(ByVal sSql As String) As List(Of Object())
        Dim oCols As List(Of Col) = Nothing, oRows As New List(Of Object()), nAffected As Integer
        RunQuery(oDb, sSql, oCols, oRows, nAffected)
        Return oRows
    End Function

    ''' <summary>
    ''' Columns as SQL Server reports them: a table column with its declared type, nullability and
    ''' key; an expression named like a column of the query's tables (IsNull(Enabled, 1) As Enabled)
    ''' with that column's type, as ISNULL gives; any other with the type its values have.
    ''' </summary>
    Private Shared Function Describe(ByVal oConn As SqliteConnection, ByVal oSchema As DataTable, ByVal oRows As List(Of Object())) As List(Of Col)
        Dim oCols As New List(Of Col), oTables As New Dictionary(Of String, List(Of Object()))(StringComparer.OrdinalIgnoreCase)
        Dim Declared = Function(sTable As String, sColumn As String) oTables(sTable).FirstOrDefault(Function(x) String.Equals(CStr(x(0)), sColumn, StringComparison.OrdinalIgnoreCase))
        For i As Integer = 0 To oSchema.Rows.Count - 1
            Dim sTable As String = oSchema.Rows(i)("BaseTableName").ToString(), o As Col = Nothing
            If sTable <> "" AndAlso Not sTable.StartsWith("sqlite_") Then
                If Not oTables.ContainsKey(sTable) Then oTables(sTable) = Query(oConn, "SELECT name, type, ""notnull"", pk FROM pragma_table_info(@p0)", sTable)
                Dim a As Object() = Declared(sTable, oSchema.Rows(i)("BaseColumnName").ToString())
                If a IsNot Nothing Then o = Col.FromDeclared(CStr(a(1)))
                If o IsNot Nothing Then
                    o.Table = sTable : o.BaseName = CStr(a(0)) : o.Key = CLng(a(3)) > 0
                    ' A column counts as identity here only when it is the key and is declared
                    ' exactly as integer, the SQLite rowid alias. SQL Server marks a column as
                    ' identity only by its IDENTITY property, whether or not it is a key.
                    o.Identity = o.Key AndAlso CStr(a(1)).ToLowerInvariant() = "integer"
                    o.Nullable = Not o.Key AndAlso CLng(a(2)) = 0
                End If
            End If
            oCols.Add(o)
        Next
        For i As Integer = 0 To oCols.Count - 1
            Dim sName As String = oSchema.Rows(i)("ColumnName").ToString()
            If oCols(i) Is Nothing Then
                Dim a As Object() = oTables.Keys.Select(Function(t) Declared(t, sName)).FirstOrDefault(Function(x) x IsNot Nothing)
                If a IsNot Nothing Then oCols(i) = Col.FromDeclared(CStr(a(1)))
            End If
            If oCols(i) Is Nothing Then
                ' int, bigint, float, varbinary, nvarchar: the widest kind among the values.
                Dim nKind As Integer = 0, bLong As Boolean = False
                For Each a As Object() In oRows
                    Dim v As Object = a(i)
                    nKind = Math.Max(nKind, If(TypeOf v Is String, 4, If(TypeOf v Is Byte(), 3, If(TypeOf v Is Double, 2, If(TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue), 1, 0)))))
                    If TypeOf v Is String AndAlso CStr(v).Length > 4000 Then bLong = True
                Next
                oCols(i) = New Col With {.Type = {"int", "bigint", "float", "varbinary", "nvarchar"}(nKind), .Size = If(nKind = 4 AndAlso Not bLong, 4000, -1)}
            End If
            ' An expression without a name (Count(*), Max(x) + 1) has none in SQL Server either.
            oCols(i).Name = If(oCols(i).Table = "" AndAlso Not Regex.IsMatch(sName, "^[A-Za-z_@#][\w@#$]*$"), "", sName)
        Next
        Return oCols
    End Function

    ''' <summary>SELECT @a = x, @b = y ...: the variables take the values of the last row.</summary>
    Private Sub Assign(ByVal s As String)
        Dim t As List(Of String) = Tokens(s), oNames As New List(Of String), nDepth As Integer = 0, bItem As Boolean = False
        For n As Integer = 0 To t.Count - 1
            If IsBlank(t(n)) Then Continue For
            If t(n) = "(" Then nDepth += 1
            If t(n) = ")" Then nDepth -= 1
            If bItem AndAlso t(n).StartsWith("@") Then
                Dim m As Integer = n + 1
                While IsBlank(t(m)) : m += 1 : End While
                If t(m) = "=" Then oNames.Add(t(n)) : t(n) = "" : t(m) = ""
            End If
            bItem = (nDepth = 0 AndAlso (t(n).ToUpperInvariant() = "SELECT" OrElse t(n) = ","))
        Next
        Dim oRows As List(Of Object()) = Rows(Translate(String.Concat(t)))
        For n As Integer = 0 To oNames.Count - 1
            If Not oVars.ContainsKey(oNames(n)) Then Throw New SqlFault(137, "Must declare the scalar variable """ & oNames(n) & """.")
            If oRows.Count > 0 Then oVars(oNames(n)).Value = oRows.Last()(n)
        Next
        SendDone(oRows.Count, True, &HC1)
    End Sub

    ''' <summary>ALTER TABLE T ALTER COLUMN: SQLite cannot, so the table is made anew with the new column type and its rows copied.</summary>
    Private Sub AlterColumn(ByVal sTable As String, ByVal sDef As String)
        Dim oFound As List(Of Object()) = Query(oDb, "SELECT name, sql FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", sTable)
        If oFound.Count = 0 Then Throw New SqlFault(4902, "Cannot find the object """ & sTable & """ because it does not exist or you do not have permissions.")
        Dim sName As String = CStr(oFound(0)(0)), sColumn As String = Unquote(Words(sDef)(0))
        Dim oParts As List(Of String) = TableParts(CStr(oFound(0)(1))).Select(Function(p) If(String.Equals(Unquote(Words(p)(0)), sColumn, StringComparison.OrdinalIgnoreCase) AndAlso Not p.Contains("AUTOINCREMENT"), ColumnDef(sDef), p)).ToList()
        Exec(oDb, "BEGIN; CREATE TABLE [" & sName & "__new] (" & String.Join(", ", oParts) & "); INSERT INTO [" & sName & "__new] SELECT * FROM [" & sName & "];" &
                  " DROP TABLE [" & sName & "]; ALTER TABLE [" & sName & "__new] RENAME TO [" & sName & "]; COMMIT;")
        SendDone(0, False, 0)
    End Sub

    Protected Shared Sub Exec(ByVal oConn As SqliteConnection, ByVal sSql As String, ParamArray oValues() As Object)
        Using oCommand As SqliteCommand = oConn.CreateCommand()
            oCommand.CommandText = sSql
            For n As Integer = 0 To oValues.Length - 1 : oCommand.Parameters.AddWithValue("@p" & n, If(oValues(n), DBNull.Value)) : Next
            oCommand.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Function Query(ByVal oConn As SqliteConnection, ByVal sSql As String, ParamArray oValues() As Object) As List(Of Object())
        Dim oRows As New List(Of Object())
        Using oCommand As SqliteCommand = oConn.CreateCommand()
            oCommand.CommandText = sSql
            For n As Integer = 0 To oValues.Length - 1 : oCommand.Parameters.AddWithValue("@p" & n, If(oValues(n), DBNull.Value)) : Next
            Using r As SqliteDataReader = oCommand.ExecuteReader()
                While r.Read()
                    Dim a(r.FieldCount - 1) As Object
                    r.GetValues(a)
                    oRows.Add(a)
                End While
            End Using
        End Using
        Return oRows
    End Function
#End Region

#Region "Procedures"
    ''' <summary>CREATE PROCEDURE: the body is kept as given, in the database's __procedures table.</summary>
    Private Sub StoreProcedure(ByVal s As String)
        Dim t As List(Of String) = Tokens(s), w As List(Of Integer) = Enumerable.Range(0, t.Count).Where(Function(n) Not IsBlank(t(n))).ToList()
        Dim k As Integer = 2
        While k + 1 < w.Count AndAlso t(w(k + 1)) = "." : k += 2 : End While
        Dim sName As String = Unquote(t(w(k)))
        ' The name is checked only against stored procedures, so here a procedure may take a
        ' table's name. SQL Server raises 2714 for an existing object of any kind with that name.
        If Query(oDb, "SELECT Name FROM __procedures WHERE Name = @p0", sName).Count > 0 Then Throw New SqlFault(2714, "There is already an object named '" & sName & "' in the database.")
        Dim nAs As Integer = w.FindIndex(k, Function(n) t(n).ToUpperInvariant() = "AS")
        Dim sParams As String = String.Join(",", w.Skip(k + 1).Take(nAs - k - 1).Select(Function(n) t(n)).Where(Function(x) x.StartsWith("@")))
        Exec(oDb, "INSERT INTO __procedures (Name, Params, Body) VALUES (@p0, @p1, @p2)", sName, sParams, String.Concat(t.Skip(w(nAs) + 1)))
    End Sub

    ''' <summary>
    ''' EXEC name arg, ... (or @param = arg): runs the stored body with the parameters as variables;
    ''' EXEC sp_executesql N'statement', N'@a type, ...', args runs the statement the same way.
    ''' </summary>
    Private Sub CallProcedure(ByVal w As List(Of String), ByVal k As Integer)
        While k + 1 < w.Count AndAlso w(k + 1) = "." : k += 2 : End While
        Dim sName As String = Unquote(w(k)), sBody As String, sParams As String
        Dim oArgs As List(Of String) = TableParts("(" & String.Join(" ", w.Skip(k + 1)) & ")")
        Dim Evaluate = Function(a As List(Of String)) Rows("SELECT " & Translate(String.Join(" ", a)))(0)(0)
        If sName.ToLowerInvariant() = "sp_executesql" Then
            sBody = CStr(Evaluate(Words(oArgs(0))))
            sParams = String.Join(",", If(oArgs.Count > 1, Words(CStr(Evaluate(Words(oArgs(1))))).Where(Function(x) x.StartsWith("@")), {}))
            oArgs.RemoveRange(0, Math.Min(2, oArgs.Count))
        Else
            Dim oProc As List(Of Object()) = Query(oDb, "SELECT Params, Body FROM __procedures WHERE Name = @p0", sName)
            If oProc.Count = 0 Then Throw New SqlFault(2812, "Could not find stored procedure '" & sName & "'.")
            sParams = CStr(oProc(0)(0)) : sBody = CStr(oProc(0)(1))
        End If
        Dim oParams() As String = sParams.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim oScope As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
        ' Parameters are bound by position with no defaults. A parameter left without an argument
        ' stays NULL, and an extra argument becomes a variable named @n. SQL Server raises an
        ' error both for a missing parameter that has no default and for too many arguments.
        For Each sParam As String In oParams : oScope(sParam) = New Var : Next
        For n As Integer = 0 To oArgs.Count - 1
            Dim a As List(Of String) = Words(oArgs(n)), sParam As String = If(n < oParams.Length, oParams(n), "@" & n)
            If a.Count > 2 AndAlso a(0).StartsWith("@") AndAlso a(1) = "=" Then sParam = a(0) : a.RemoveRange(0, 2)
            oScope(sParam) = New Var With {.Value = Evaluate(a)}
        Next
        Dim oSaved As Dictionary(Of String, Var) = oVars
        oVars = oScope
        RunScoped(sBody)
        ' The procedure's variables are discarded here and nothing is copied back. SQL Server
        ' returns the values of OUTPUT parameters to the caller's variables.
        oVars = oSaved
        SendProcEnd()
    End Sub

    ''' <summary>Runs a procedure body or an RPC statement; SET options made inside end with it, as in SQL Server.</summary>
    Protected Sub RunScoped(ByVal sBody As String)
        Dim bOptions() As Boolean = {bFmtOnly, bBrowse, bNoCount}
        nLevel += 1
        Try
            ExecuteBatch(sBody)
        Finally
            nLevel -= 1
            bFmtOnly = bOptions(0) : bBrowse = bOptions(1) : bNoCount = bOptions(2)
        End Try
    End Sub
#End Region

#Region "Backup and restore"
    ''' <summary>The value of a name, literal or @variable.</summary>
    Private Function Value(ByVal t As String) As String
        If Not t.StartsWith("@") Then Return Unquote(t)
        If Not oVars.ContainsKey(t) Then Throw New SqlFault(137, "Must declare the scalar variable """ & t & """.")
        Return CStr(oVars(t).Value)
    End Function

    ''' <summary>
    ''' BACKUP DATABASE d TO DISK = f copies the SQLite file to f with the database's name inside;
    ''' RESTORE DATABASE d FROM DISK = f copies it back (WITH options such as REPLACE and MOVE need
    ''' nothing here); RESTORE HEADERONLY / FILELISTONLY read what the copy holds.
    ''' </summary>
    Private Sub BackupOrRestore(ByVal w As List(Of String))
        Dim sVerb As String = w(0).ToUpperInvariant(), sWhat As String = w(1).ToUpperInvariant()
        Dim sFile As String = Value(w(w.FindIndex(Function(x) x.ToUpperInvariant() = "DISK") + 2))
        Dim sName As String = If(sWhat = "DATABASE", Value(w(2)), ""), oWatch As Stopwatch = Stopwatch.StartNew()
        Dim sFailed As String = sVerb & " " & sWhat & " is terminating abnormally."
        Dim nPages As Long
        If sVerb = "BACKUP" Then
            Dim sSource As String = DbFile(sName)
            If sSource Is Nothing Then Throw New SqlFault(911, "Database '" & sName & "' does not exist. Make sure that the name is entered correctly.")
            ' An existing file is deleted and the backup is written anew, as WITH INIT would do.
            ' By default SQL Server appends a new backup set to the existing media instead.
            If File.Exists(sFile) Then File.Delete(sFile)
            Using oSource As SqliteConnection = OpenFile(sSource, False), oTarget As SqliteConnection = OpenFile(sFile, False)
                oSource.BackupDatabase(oTarget)
                Exec(oTarget, "CREATE TABLE __backupinfo (DatabaseName varchar(128), PhysicalName nvarchar(260), BackupFinishDate datetime); INSERT INTO __backupinfo VALUES (@p0, @p1, @p2)",
                     Path.GetFileNameWithoutExtension(sSource), sSource, Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
            End Using
            nPages = (New FileInfo(sFile).Length + 8191) \ 8192
            SendMessage(False, 4035, "Processed " & nPages & " pages for database '" & sName & "', file '" & sName & "' on file 1.")
        Else
            If Not File.Exists(sFile) Then
                SendMessage(True, 3201, "Cannot open backup device '" & sFile & "'. Operating system error 2(The system cannot find the file specified.).")
                Throw New SqlFault(3013, sFailed)
            End If
            Using oBackup As SqliteConnection = OpenFile(sFile, False, True)
                Dim oInfo As List(Of Object())
                Try
                    oInfo = Query(oBackup, "SELECT DatabaseName FROM __backupinfo")
                Catch ex As SqliteException
                    SendMessage(True, 3241, "The media family on device '" & sFile & "' is incorrectly formed. SQL Server cannot process this media family.")
                    Throw New SqlFault(3013, sFailed)
                End Try
                If sWhat <> "DATABASE" Then
                    Dim oCols As List(Of Col) = Nothing, oRows As New List(Of Object()), nAffected As Integer
                    RunQuery(oBackup, If(sWhat = "HEADERONLY", "SELECT NULL AS BackupName, 1 AS BackupType, 1 AS Position, DatabaseName, BackupFinishDate AS BackupStartDate, BackupFinishDate FROM __backupinfo",
                                                               "SELECT DatabaseName AS LogicalName, PhysicalName, 'D' AS Type, 'PRIMARY' AS FileGroupName FROM __backupinfo"), oCols, oRows, nAffected)
                    SendResult(oCols, oRows)
                    SendDone(oRows.Count, True, &HC1)
                    Return
                End If
                ' The target file is overwritten whatever the WITH options are. SQL Server may
                ' refuse to restore over an existing database without REPLACE, for example with
                ' error 3154 when the backup holds a different database.
                Using oTarget As SqliteConnection = OpenFile(If(DbFile(sName), Path.Combine(sDataFolder, sName & ".db")), False)
                    oBackup.BackupDatabase(oTarget)
                    Exec(oTarget, "DROP TABLE __backupinfo")
                End Using
                nPages = (New FileInfo(sFile).Length + 8191) \ 8192
                SendMessage(False, 4035, "Processed " & nPages & " pages for database '" & sName & "', file '" & CStr(oInfo(0)(0)) & "' on file 1.")
            End Using
        End If
        Dim fSeconds As Double = Math.Max(oWatch.Elapsed.TotalSeconds, 0.001)
        SendMessage(False, 3014, sVerb & " DATABASE successfully processed " & nPages & " pages in " & fSeconds.ToString("0.000", Globalization.CultureInfo.InvariantCulture) &
                    " seconds (" & (nPages * 8192 / 1048576 / fSeconds).ToString("0.000", Globalization.CultureInfo.InvariantCulture) & " MB/sec).")
        SendDone(0, False, 0)
    End Sub
#End Region
End Class
