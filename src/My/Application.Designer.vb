Namespace My

    Partial Friend Class MyApplication

        ' Opens Form1 as the main window when the compiler's Main runs the application.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JalveLia.Form1
        End Sub
    End Class

End Namespace
