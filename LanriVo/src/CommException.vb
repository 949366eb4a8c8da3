''' <summary>
''' Exception type that carries only a reason text, passed unchanged to ApplicationException's
''' message.
''' </summary>
Friend Class CommException
    Inherits ApplicationException

    Public Sub New(ByVal Reason As String)
        MyBase.New(Reason)
    End Sub
End Class
