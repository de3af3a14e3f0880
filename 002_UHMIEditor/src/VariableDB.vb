' Helpers for variable databases. CreateDataSet builds an empty DataSet with a Variables table.
' The other helpers read Visual FoxPro .DBF tables in a folder through the VFPOLEDB provider and
' fill WinForms labels and combo boxes. Sigmas lists the M-*.DBF files without their extension,
' SigmaSystemInfo reads the QUANTUM table, and ListPcLinks loads PC link cards from a named table
' once IsValidTableName has accepted that name. Each reader opens its own connection and closes it
' in a Finally block, so the connection is released even when a query throws.
Option Explicit On
Option Infer Off

Imports System.Windows
Imports System.Windows.Forms
Imports System.Data
Imports FendaToCommon

Module VariableDB

    ''' <summary>
    ''' Pairs a PC link card with an ImportAutoMax object.
    ''' </summary>
    Structure ControlLogixData
        Public PcLink As PcLinkCard
        Public Import_AutoMax As UHMIEditor.ImportAutoMax
    End Structure

    Public Const MAX_MESSAGE_SIZE As Integer = 248
    Public Const MAX_MESSAGES As Integer = 15

    ''' <summary>
    ''' Each type code is a distinct power of two, from 8 up to 128.
    ''' </summary>
    Public Const AMX_FLOATING_POINT_TYPE As Integer = 8
    Public Const AMX_DOUBLE_INTEGER_TYPE As Integer = 16
    Public Const AMX_INTEGER_TYPE As Integer = 32
    Public Const AMX_BOOLEAN_TYPE As Integer = 64
    Public Const AMX_STRING_TYPE As Integer = 128

    Public gGroupAdded As Boolean

    ''' <summary>
    ''' Returns a DataSet named sDBName containing one empty Variables table with five columns; the
    ''' index, type and scope columns are Int16.
    ''' </summary>
    Public Function CreateDataSet(ByVal sDBName As String) As DataSet

        ' Add some variables for use in the package.
        Dim newDS As New DataSet(sDBName)
        Dim newTable As DataTable

        newTable = newDS.Tables.Add("Variables")
        With newTable
            .Columns.Add("Variable", Type.GetType("System.String"))
            .Columns.Add("VariableIndex", Type.GetType("System.Int16"))
            .Columns.Add("VariableType", Type.GetType("System.Int16"))
            .Columns.Add("VariableScope", Type.GetType("System.Int16"))
            .Columns.Add("Description", Type.GetType("System.String"))
        End With

        Return newDS

    End Function

    ''' <summary>
    ''' Reads every QUANTUM row and overwrites both labels on each one, so the labels end up showing
    ''' the last row. If the table has no rows, the labels are left unchanged.
    ''' </summary>
    Public Sub SigmaSystemInfo(ByVal sPath As String, ByRef lblDescription As Label, ByRef lblVerify As Label)

        Dim cnQuantum As OleDb.OleDbConnection
        Dim cmdQuantum As OleDb.OleDbCommand
        Dim rdrQuantum As OleDb.OleDbDataReader

        cnQuantum = New OleDb.OleDbConnection

        cmdQuantum = New OleDb.OleDbCommand("Select ID, Descrip, Verfy_date, Verfy_time From QUANTUM")

        With cmdQuantum
            .Connection = cnQuantum
        End With

        Try
        With cnQuantum
            ' sPath is the folder that holds the .DBF files. Share Deny None lets other programs
            ' keep the tables open while this one reads them.
            .ConnectionString = "Provider=VFPOLEDB.1;Data Source=" & sPath & ";Mode=Share Deny None;Collating Sequence=MACHINE;"
            .Open()
        End With

        rdrQuantum = cmdQuantum.ExecuteReader()

        While rdrQuantum.Read()

            lblDescription.Text = CStr(rdrQuantum("Descrip"))

            ' Date and time are joined with a single space between them.
            lblVerify.Text = rdrQuantum("Verfy_date") & " " & rdrQuantum("Verfy_time")

        End While

        Finally
        cnQuantum.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Dir$ with a pattern starts the search, and Dir$ with no arguments continues it until it
    ''' returns an empty string. The last four characters are cut off each name, so "M-LINE1.DBF" is
    ''' listed as "M-LINE1". Because Sorted is set, the list stays alphabetical.
    ''' </summary>
    Public Sub Sigmas(ByVal sPath As String, ByRef cboSigma As ComboBox)

        Dim strSigma As String

        cboSigma.Sorted = True
        cboSigma.Items.Clear()

        strSigma = Dir$(sPath & "\M-*.DBF")

        Do Until strSigma = ""
            cboSigma.Items.Add(Left$(strSigma, Len(strSigma) - 4))
            strSigma = Dir$()
        Loop

    End Sub

    ''' <summary>
    ''' Fills the combo box with a "&lt;None&gt;" entry (slot -1) first, then adds one PcLinkCard
    ''' for each row of table sSigma.
    ''' </summary>
    Public Sub ListPcLinks(ByVal sPath As String, ByVal sSigma As String, ByVal cboPcLink As ComboBox)

        Dim cnSigma As OleDb.OleDbConnection
        Dim cmdPcLinks As OleDb.OleDbCommand
        Dim rdrPcLinks As OleDb.OleDbDataReader

        ' Collate sequence machine results in values from A-Z then a-z.

        cnSigma = New OleDb.OleDbConnection

        ' The table name is concatenated into the SQL text, but the command is only executed after
        ' IsValidTableName accepts sSigma.
        cmdPcLinks = New OleDb.OleDbCommand("Select NETWORK, DROP_NUM, DROP_DEPTH, LISTENER From " & sSigma)

        With cmdPcLinks
            .Connection = cnSigma
        End With

        Try
        With cnSigma
            .ConnectionString = "Provider=VFPOLEDB.1;Data Source=" & sPath & ";Mode=Share Deny None;Collating Sequence=MACHINE;"
            .Open()
        End With

        cboPcLink.Items.Clear()

        ' Item for an emty PcLink card.
        Dim oPCLink As New PcLinkCard
        oPCLink.Slot = -1
        cboPcLink.Items.Add(oPCLink)

        ' The table name is part of the query text, so only plain names are read.
        If Not IsValidTableName(sSigma) Then
            ' A rejected name leaves the list holding only the "<None>" entry.
            cnSigma.Close()
            Exit Sub
        End If

        rdrPcLinks = cmdPcLinks.ExecuteReader()

        While rdrPcLinks.Read()

            oPCLink = New PcLinkCard

            With oPCLink
                ' Ordinals 0 to 3 follow the select list: NETWORK, DROP_NUM, DROP_DEPTH, LISTENER.
                ' CChar keeps only the first character of NETWORK.
                .Network = CChar(rdrPcLinks(0))
                .Drop = CShort(rdrPcLinks(1))
                .Depth = CShort(rdrPcLinks(2))
                ' Every card read from the table gets slot 1, so only the first entry in the list
                ' displays as "<None>".
                .Slot = 1
                .ListenOnly = CBool(rdrPcLinks(3))
            End With

            ' Add to the pc link dropdown box.
            cboPcLink.Items.Add(oPCLink)

        End While

        Finally
        cnSigma.Close()
        End Try

    End Sub

    ' Table names come from file names; only letters, digits, - and _ are accepted.
    Private Function IsValidTableName(ByVal sName As String) As Boolean

        ' Nothing and an empty string are both rejected. Char.IsLetterOrDigit accepts any Unicode
        ' letter or digit, not only ASCII ones.
        If sName Is Nothing OrElse sName.Length = 0 Then
            Return False
        End If

        ' The first disallowed character rejects the name; "M-LINE_1" passes, while "M-1.DBF"
        ' fails on the '.'.
        For Each [cChar] As Char In sName
            If Not (Char.IsLetterOrDigit([cChar]) OrElse [cChar] = "-"c OrElse [cChar] = "_"c) Then
                Return False
            End If
        Next

        Return True

    End Function

End Module
