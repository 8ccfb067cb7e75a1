Namespace My
    ' The start: My.Application opens Form1's default instance as the main window.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.konv2.Form1
        End Sub
    End Class
End Namespace
