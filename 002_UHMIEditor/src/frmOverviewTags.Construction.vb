' Field setup and disposal for the tag overview form: adapters whose SQL selects OverviewColumns,
' OverviewStatuses and Variables rows for gnServerId, empty datasets beside them, and flags for
' search, pending status updates and edits.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports FendaTo.Common
Imports FendaTo.UHMIControls

Partial Public Class frmOverviewTags
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' gnServerId is read once, when the instance is built, so each adapter keeps that server's query
  ''' for the form's whole life.
  ''' </summary>
  Dim oSqlDataAdapterColumns As New SqlDataAdapter("Select * From OverviewColumns Where ServerId=" & gnServerId, gsConnectionString)
  Dim dsColumns As New DataSet
  Dim oSqlDataAdapterStatuses As New SqlDataAdapter("Select * From OverviewStatuses Where ServerId=" & gnServerId, gsConnectionString)
  Dim dsStatuses As New DataSet
  Dim bStatusesUpdatePending As Boolean = False

  Dim m_bIncludesSectionalControl As Boolean = False

  Dim oUserDefinedDriveInfo As New Dictionary(Of String, UserDefinedDriveInfo)


  Dim sInitialSearchText As String = "Search Tag List ..."


  Dim bSearchActive As Boolean = False
  Dim m_bDontClearSearch As Boolean = False
  Dim dsUHMITags As New DataSet
  ''' <summary>
  ''' Rows sort by Type descending, then SortOrder, then Name.
  ''' </summary>
  Dim oSqlDataAdapter As New SqlDataAdapter("Select * From Variables Where ServerId=" & gnServerId & " Order By Type Desc, SortOrder, Name", gsConnectionString)
  Dim bUpdateColumn As Boolean = False
  Dim bChangedViaCode As Boolean = False
  Dim bDirty As Boolean = False

  Public Sub New()
    InitializeComponent()
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The Finally makes sure the base Dispose still runs if disposing the components throws.
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class
