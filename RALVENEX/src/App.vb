Imports System.Reflection

Friend Class App
    Public Shared ReadOnly Property Path() As String
        Get
            Return System.Windows.Forms.Application.StartupPath
        End Get
    End Property

    Public Shared ReadOnly Property EXEName() As String
        Get
            Return My.Application.Info.AssemblyName
        End Get
    End Property

    Public Shared ReadOnly Property Version() As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property

    Public Shared ReadOnly Property Title() As String
        Get
            Return My.Application.Info.Title
        End Get
    End Property

    Public Shared ReadOnly Property UpdateDate() As String
        Get

            ' Assumes the program file is named after the assembly; FileInfo reads no file yet, so
            ' a missing file gives a default time rather than an error.
            Dim fInfo = New IO.FileInfo(Path & "\" & EXEName & ".exe")
            Return Format(fInfo.LastWriteTime, "yyyy-MM-dd HH:mm:ss")
        End Get
    End Property

    Public Shared ReadOnly Property PrevInstance() As Boolean
        Get
            ' The list includes this process, so only a count above one means another copy is
            ' running.
            If 1 < Process.GetProcessesByName(EXEName).Length Then

                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class

Friend Class CommException
    Inherits ApplicationException

    Sub New(ByVal Reason As String)
        MyBase.New(Reason)
    End Sub

End Class
