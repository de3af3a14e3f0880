Namespace My
    ' Startup: the compiler's My template supplies Sub Main for MyType WindowsForms; this names the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UHMIEditor.NonMdiMain
        End Sub
    End Class
End Namespace
