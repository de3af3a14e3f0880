Imports System.Data.SqlClient
Imports Crownwood.DotNetMagic.Menus

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmVariablesNew : Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Teardown sits in Try so the Finally block still disposes the base form if unbinding or
        ' component disposal throws.
        Try
            ' The grid is unbound first so it stops following its data source before the container
            ' disposes the components; this runs only on an explicit Dispose, not from the finalizer.
            If disposing Then
                Me.dgvUHMITags.DataSource = Nothing
            End If
            ' components stays Nothing when the designer created no container-owned components.
            ' Components are released only on an explicit Dispose, not from the finalizer path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal runs last so the form's own handle and child controls outlive the work
            ' above.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnTags As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnMove As System.Windows.Forms.Button
    Friend WithEvents tvGroups As System.Windows.Forms.TreeView
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnSearch As ToolStripMenuItem
    Friend WithEvents btnClear As ToolStripMenuItem
    Friend WithEvents tmrSearch As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Private odvUHMITags As DataView

    Private oMessageComboBoxColumn As DataGridViewComboBoxColumn

    Private oTreeNodeVariableCurrent As TreeNodeVariable

    ''' <summary>
    ''' Shared, so every instance of this form reads and writes one reference, and a later
    ''' assignment replaces an earlier one.
    ''' </summary>
    Private Shared oMe As frmVariablesNew

    Private m_oPopupMenu As PopupMenu

    Private oTagArray() As TreeNode

End Class
