Imports System.IO

Friend Class App
    ' Ruft die Pfadangabe der Anwendung ab
    Public Shared ReadOnly Property Path() As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    ' Ruft den Namen des Programm ab
    Public Shared ReadOnly Property EXEName() As String
        Get
            Return My.Application.Info.AssemblyName
        End Get
    End Property

    ' Ruft die Versionsnummer des Programm ab
    Public Shared ReadOnly Property Version() As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property

    ' Ruft den Programmtitel ab
    Public Shared ReadOnly Property Title() As String
        Get
            Return My.Application.Info.Title
        End Get
    End Property

    ' Ruft das Updatedatum ab
    Public Shared ReadOnly Property UpdateDate() As String
        Get
            Dim FI As FileInfo
            ' Assumes the executable is named after the assembly; a renamed file is not found.
            FI = New FileInfo(Path & "\" & EXEName & ".exe")
            ' A missing file gives a default timestamp, not an error; the 24-hour format sorts as
            ' text.
            Return Format(FI.LastWriteTime, "yyyy-MM-dd HH:mm:ss")
        End Get
    End Property

    ' Ist das Programm bereits geladen?
    Public Shared ReadOnly Property PrevInstance() As Boolean
        Get
            Dim Proc = Process.GetProcessesByName(EXEName)
            ' This process is in the list itself, so only more than one match means another copy.
            If Proc.Length > 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class
