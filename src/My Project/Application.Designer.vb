Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The application framework opens AppForm as the main window.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.AppForm
        End Sub
    End Class
End Namespace
