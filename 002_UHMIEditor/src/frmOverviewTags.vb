' Part of a Windows Forms dialog that declares its designer-placed controls and the private state
' the form works with. The controls include text boxes, labels, buttons, two color pickers, a tree
' view, a search box with search and clear menu items, a timer, and numbered register fields.
' Every control is declared WithEvents, so handler methods can attach to its events with Handles
' clauses. Option Strict and Option Explicit make the compiler reject implicit narrowing
' conversions and undeclared variables throughout the class.
Option Strict On
Option Explicit On


Imports UHMIEditor.GenericModule
Imports FendaTo.Common.UHMIConversion
Imports FendaTo.Common.Common
Imports FendaTo.UHMIControls
Imports System.Data.SqlClient


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOverviewTags
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend gives any code in the same assembly direct access to these controls, not only the
    ''' form itself.
    ''' </summary>
    Friend WithEvents txtSCPushbuttonVariable2 As System.Windows.Forms.TextBox
    Friend WithEvents txtSCPushbuttonVariable1 As System.Windows.Forms.TextBox
    Friend WithEvents txtSCSetpointFeedback As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents btnVerify As System.Windows.Forms.Button
    Friend WithEvents txtSCFormatString As System.Windows.Forms.TextBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtSCUnits As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnMoveSCStateDown As System.Windows.Forms.Button
    Friend WithEvents btnMoveSCStateUp As System.Windows.Forms.Button
    Friend WithEvents txtControllerValue As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents chkDatabaseStorageEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents cpBackgroundColor As FendaToCustomControls.ColorPicker
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents cpForegroundColor As FendaToCustomControls.ColorPicker
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tvUHMITags As System.Windows.Forms.TreeView
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClear As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can update controls
    ''' without marshalling.
    ''' </summary>
    Friend WithEvents tmrSearch As System.Windows.Forms.Timer
    ''' <summary>
    ''' Register boxes and labels come in pairs that share a number, from 21 through 30, and are
    ''' declared in descending order.
    ''' </summary>
    Friend WithEvents txtRegister30 As TextBox
    Friend WithEvents lblRegister30 As Label
    Friend WithEvents txtRegister29 As TextBox
    Friend WithEvents txtRegister28 As TextBox
    Friend WithEvents txtRegister27 As TextBox
    Friend WithEvents lblRegister29 As Label
    Friend WithEvents lblRegister28 As Label
    Friend WithEvents lblRegister27 As Label
    Friend WithEvents txtRegister26 As TextBox
    Friend WithEvents lblRegister26 As Label
    Friend WithEvents txtRegister25 As TextBox
    Friend WithEvents lblRegister25 As Label
    Friend WithEvents txtRegister24 As TextBox
    Friend WithEvents txtRegister23 As TextBox
    Friend WithEvents txtRegister22 As TextBox
    Friend WithEvents lblRegister24 As Label
    Friend WithEvents lblRegister23 As Label
    Friend WithEvents lblRegister22 As Label
    Friend WithEvents txtRegister21 As TextBox
    Friend WithEvents lblRegister21 As Label

    ''' <summary>
    ''' The ids start at -1 (no cell shown) and Boolean fields at False, so the flags below read
    ''' False until something assigns them.
    ''' </summary>
    Private nSectionId As Integer = -1
    Private nColumnId As Integer = -1
    Private bInsertFeedback As Boolean
    Private bInsertDriveInfo As Boolean
    ''' <summary>
    ''' Reference fields such as this row start as Nothing, so code must check them or assign them
    ''' before reading their members.
    ''' </summary>
    Private oDataRowCurrentColumn As DataRow
    Private dsScreens As DataSet
    Private dsSections As DataSet

    ''' <summary>
    ''' The array stays Nothing until it is sized, which is a different state from an empty array
    ''' with zero elements.
    ''' </summary>
    Private oTagArray() As TreeNode

    Private oItemToDrag As TreeNode
    ''' <summary>
    ''' A Rectangle field starts as Rectangle.Empty, and a Point field starts at (0, 0), until code
    ''' assigns them.
    ''' </summary>
    Private dragBoxFromMouseDown As Rectangle
    Private screenOffset As Point

    Private m_oCopyClass As CopyClass

    ''' <summary>
    ''' These three DataSets, like dsScreens and dsSections, start as Nothing and hold no tables
    ''' until they are assigned.
    ''' </summary>
    Private oVarDataSet As DataSet
    Private oDriveInfoDataSet As DataSet
    Private oSVCDataSet As DataSet

End Class
