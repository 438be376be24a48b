''' <summary>
''' An AppException that carries only a message and passes Nothing as the second base argument.
''' </summary>
Friend NotInheritable Class UserMessageException
    Inherits AppException

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage, Nothing)
    End Sub

End Class
