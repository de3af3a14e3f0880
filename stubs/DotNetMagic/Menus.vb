' Stand-in for the third-party Crownwood DotNetMagic menu library: menu commands, the top menu
' bar and the popup menu, built on plain WinForms MenuStrip / ContextMenuStrip.
Imports System.Collections.ObjectModel
Imports Crownwood.DotNetMagic.Common

Namespace Crownwood.DotNetMagic.Menus

    ''' <summary>
    ''' One menu entry. The text "-" makes a separator. Click is raised with the command itself as
    ''' sender, so handlers can read Tag.
    ''' </summary>
    Public Class MenuCommand
        Public Event Click As EventHandler
        Public Property Text As String
        Public Property Tag As Object
        Public ReadOnly Property MenuCommands As New MenuCommandCollection

        Public Sub New(ByVal sText As String)
            Text = sText
        End Sub

        Public Sub New(ByVal sText As String, ByVal dClickHandler As EventHandler)
            Text = sText
            AddHandler Click, dClickHandler
        End Sub

        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        ''' <summary>A fresh WinForms item for this command and its sub-commands.</summary>
        Friend Function CreateItem() As ToolStripItem
            If Text = "-" Then Return New ToolStripSeparator
            Dim oItem As New ToolStripMenuItem(Text)
            AddHandler oItem.Click, Sub() PerformClick()
            MenuCommands.Fill(oItem.DropDownItems)
            ' Sub-commands added after the item was built show the next time the menu opens.
            AddHandler oItem.DropDownOpening, Sub() MenuCommands.Fill(oItem.DropDownItems)
            Return oItem
        End Function
    End Class

    ''' <summary>The commands of a menu, in display order. Changed is raised on every change.</summary>
    Public Class MenuCommandCollection
        Inherits Collection(Of MenuCommand)

        Public Event Changed As EventHandler

        Public Sub AddRange(ByVal oCommands() As MenuCommand)
            For Each oCommand As MenuCommand In oCommands
                Add(oCommand)
            Next
        End Sub

        Friend Sub Fill(ByVal oItems As ToolStripItemCollection)
            oItems.Clear()
            For Each oCommand As MenuCommand In Me
                oItems.Add(oCommand.CreateItem())
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal nIndex As Integer, ByVal oItem As MenuCommand)
            MyBase.InsertItem(nIndex, oItem)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(ByVal nIndex As Integer, ByVal oItem As MenuCommand)
            MyBase.SetItem(nIndex, oItem)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal nIndex As Integer)
            MyBase.RemoveItem(nIndex)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The menu bar of a window: one drop-down per top-level command.</summary>
    Public Class MenuControl
        Inherits MenuStrip

        Public Property Style As VisualStyle = VisualStyle.IDE
        Public ReadOnly Property MenuCommands As New MenuCommandCollection

        Public Sub New()
            Dock = DockStyle.Top
            ' Wraps onto a second row rather than hiding the commands a narrow window cannot show.
            LayoutStyle = ToolStripLayoutStyle.Flow
            AddHandler MenuCommands.Changed, Sub() MenuCommands.Fill(Items)
        End Sub
    End Class

    ''' <summary>A context menu shown at a screen point.</summary>
    Public Class PopupMenu
        Public Property Style As VisualStyle = VisualStyle.IDE
        Public ReadOnly Property MenuCommands As New MenuCommandCollection
        Private ReadOnly oMenu As New ContextMenuStrip

        Public Sub TrackPopup(ByVal oScreenPoint As Point)
            MenuCommands.Fill(oMenu.Items)
            oMenu.Show(oScreenPoint)
        End Sub
    End Class

End Namespace
