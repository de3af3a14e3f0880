' Shows a pick list built from the rows of the Variables table in a DataSet that the caller
' assigns to oDataSet before the form loads. Each entry keeps the row's Name, Id and Description,
' and double-clicking one closes the form with DialogResult OK, so the caller reads the chosen
' item from lstEvent.
Imports System.Data.SqlClient

Public Class frmGetEvent

    Public oDataSet As DataSet

    ''' <summary>
    ''' List entry that shows a name and description while carrying the row Id in ItemData.
    ''' </summary>
    Public Class ListItemWithIdAndDescription
        Dim m_sName As String
        Dim m_sDescription As String = ""
        Dim m_nId As Integer

        Public Sub New()
            m_sName = ""
            m_nId = 0
        End Sub

        Public Sub New(ByVal sName As String, ByVal nID As Integer, ByVal sDescription As String)
            m_sDescription = sDescription
            m_sName = sName
            m_nId = nID
        End Sub

        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal Value As String)
                m_sName = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_sDescription
            End Get

            Set(ByVal Value As String)
                m_sDescription = Value
            End Set
        End Property

        Public Property ItemData() As Integer
            Get
                Return m_nId
            End Get
            Set(ByVal Value As Integer)
                m_nId = Value
            End Set
        End Property

        ''' <summary>
        ''' A name of Pump1 with description Main pump shows as Pump1-Main pump, and an empty
        ''' description shows just Pump1.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sReturnValue As String = m_sName
            If m_sDescription <> "" Then
                sReturnValue += "-" & m_sDescription
            End If
            Return sReturnValue
        End Function

    End Class

    Private Sub frmGetEvent_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If oDataSet was not set or has no Variables table, the exception is only written to
            ' the console and the list stays empty or partly filled.
            For Each oDataRow As DataRow In oDataSet.Tables("Variables").Rows
                lstEvent.Items.Add(New ListItemWithIdAndDescription(FendaToCommon.ADOSupport.GetCleanValue(oDataRow("Name")), _
                                                                    oDataRow("Id"), _
                                                                    FendaToCommon.ADOSupport.GetCleanValue(oDataRow("Description"))))
            Next

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub '!frmGetEvent_Load

    Private Sub lstEvent_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstEvent.DoubleClick
        ' Setting DialogResult on a modally shown form closes it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
