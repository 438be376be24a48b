''' <summary>
''' A security exception for an unknown user name, with that name quoted in its message.
''' </summary>
Friend NotInheritable Class NoSuchUserException
    Inherits SecurityException

    Public Sub New(ByVal userName As String, ByVal detail As String)
        MyBase.New(userName, "No such user '" & userName & "'", detail)
    End Sub
End Class
