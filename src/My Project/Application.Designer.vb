Namespace My
    ' The start: the compiler's My template holds Main and runs this application with Form1.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.AutoHDR.Form1
        End Sub
    End Class
End Namespace
