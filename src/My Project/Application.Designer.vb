' The start of the program: My.Application runs the form named here.

Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.UniUpdater.UniUpdater
        End Sub

    End Class

End Namespace
