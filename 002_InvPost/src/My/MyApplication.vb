Namespace My

    ''' <summary>
    ''' InvPost's start: creating fmMain runs the job named on the command line and ends the process.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.InvPost.fmMain
        End Sub
    End Class

End Namespace
