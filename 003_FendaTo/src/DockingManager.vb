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
            ''' caption is open already, that tab is selected and oControl is disposed unshown. A
            ''' Form is shown without its frame; closing it removes its tab.
            ''' </summary>
            Public Sub SwitchTo(ByVal oControl As Control, ByVal sCaption As String, ByVal eState As State)
                For Each oPage As TabPage In oTabControl.TabPages
                    If oPage.Text = sCaption Then
                        oTabControl.SelectedTab = oPage
                        oControl.Dispose()
                        Exit Sub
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
                        Dim oPage As TabPage = oTabControl.TabPages(n)
                        Dim frm As Form = TryCast(If(oPage.Controls.Count > 0, oPage.Controls(0), Nothing), Form)
                        If frm IsNot Nothing Then
                            frm.Close()
                        Else
                            RemovePage(oPage)
                        End If
                        Exit Sub
                    End If
                Next
            End Sub

            Private Sub RemovePage(ByVal oPage As TabPage)
                If Not oTabControl.TabPages.Contains(oPage) Then Exit Sub
                ' Mono's TabControl fails painting once its selected page is removed: select another
                ' page first, or hide the control when this page is the last.
                If oTabControl.SelectedTab Is oPage AndAlso oTabControl.TabCount > 1 Then oTabControl.SelectedIndex = If(oTabControl.SelectedIndex = 0, 1, 0)
                oTabControl.Visible = oTabControl.TabCount > 1
                oTabControl.TabPages.Remove(oPage)
                oPage.Dispose()
                oTabControl.Visible = oTabControl.TabCount > 0
            End Sub

        End Class

    End Module

End Namespace
