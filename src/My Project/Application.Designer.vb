Namespace My

    ''' <summary>
    ''' The application framework's start: the main form is the default instance of StartUp, the
    ''' same one that fnct_app writes to.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.gw_startup.StartUp
        End Sub

    End Class

End Namespace
