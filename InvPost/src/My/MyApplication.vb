Namespace My

    ''' <summary>
    ''' InvPost's start: creating fmMain runs the job named on the command line and ends the process.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' The service calls wait on this thread while Mono's HttpWebRequest finishes them; a part of
            ' that posted back to a WinForms context installed here would never run (the call hangs
            ' until its timeout), so none is installed.
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
            Me.MainForm = Global.InvPost.fmMain
        End Sub
    End Class

End Namespace
