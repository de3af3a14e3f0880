Namespace UHMIControls

    Partial Public Module [Global]

        ''' <summary>
        ''' Shows the screens of a main window as documents: one tab per screen, filling the window
        ''' between its other docked controls. The tab control shows only while a screen is open.
        ''' Double-clicking a tab or clicking it with the middle button closes the screen.
        ''' </summary>
        Public Class DockingManager

            Public Enum State
                Document
            End Enum

            Private ReadOnly oTabControl As New TabControl

            ''' <summary>oStyle is not used: every document is shown the same way.</summary>
            Public Sub New(ByVal oHost As ContainerControl, ByVal sName As String, ByVal oStyle As Object)
                oTabControl.Name = sName
                oTabControl.Dock = DockStyle.Fill
                oTabControl.Visible = False
                oHost.Controls.Add(oTabControl)
                ' Docked last, so it takes the room the menu and status bars leave.
                oTabControl.BringToFront()
                AddHandler oTabControl.MouseDoubleClick, Sub(s, e) CloseTabAt(e.Location)
                AddHandler oTabControl.MouseUp, Sub(s, e) If e.Button = MouseButtons.Middle Then CloseTabAt(e.Location)
            End Sub

            ''' <summary>The tabs, for the caller to inspect.</summary>
            Public ReadOnly Property TabPages As TabControl.TabPageCollection
                Get
                    Return oTabControl.TabPages
                End Get
            End Property

            ''' <summary>
            ''' Shows oControl in a new tab captioned sCaption and selects it. When a tab with that
            ''' caption is open already, its screen is closed first, as closing its tab closes it. A
            ''' Form is shown without its frame; closing it removes its tab.
            ''' </summary>
            Public Sub SwitchTo(ByVal oControl As Control, ByVal sCaption As String, ByVal eState As State)
                For Each oPage As TabPage In oTabControl.TabPages
                    If oPage.Text = sCaption Then
                        ClosePage(oPage)
                        Exit For
                    End If
                Next
                Dim oNewPage As New TabPage(sCaption)
                oControl.Dock = DockStyle.Fill
                If TypeOf oControl Is Form Then
                    Dim frm As Form = DirectCast(oControl, Form)
                    frm.TopLevel = False
                    frm.FormBorderStyle = FormBorderStyle.None
                    AddHandler frm.FormClosed, Sub() RemovePage(oNewPage)
                End If
                oNewPage.Controls.Add(oControl)
                oTabControl.TabPages.Add(oNewPage)
                oTabControl.Visible = True
                oTabControl.SelectedTab = oNewPage
                oControl.Show()
            End Sub

            Private Sub CloseTabAt(ByVal oPoint As Point)
                For n As Integer = 0 To oTabControl.TabCount - 1
                    If oTabControl.GetTabRect(n).Contains(oPoint) Then
                        ClosePage(oTabControl.TabPages(n))
                        Exit Sub
                    End If
                Next
            End Sub

            Private Sub ClosePage(ByVal oPage As TabPage)
                Dim frm As Form = TryCast(If(oPage.Controls.Count > 0, oPage.Controls(0), Nothing), Form)
                If frm IsNot Nothing Then
                    frm.Close()
                Else
                    RemovePage(oPage)
                End If
            End Sub

            Private Sub RemovePage(ByVal oPage As TabPage)
                If Not oTabControl.TabPages.Contains(oPage) Then Exit Sub
                ' Hidden while the page goes: Mono paints the tab control in the middle of removing it.
                oTabControl.Visible = False
                oTabControl.TabPages.Remove(oPage)
                oPage.Dispose()
                oTabControl.Visible = oTabControl.TabCount > 0
            End Sub

        End Class

    End Module

End Namespace
