''' <summary>
''' A security exception for a login id whose details could not be loaded, naming the id in its
''' message.
''' </summary>
Friend NotInheritable Class LoginDetailsLoadException
    Inherits SecurityException

    Public Sub New(ByVal aLoginId As String, ByVal aLocation As String)
        MyBase.New(aLoginId, "Can't load details for login id '" & aLoginId & "'", aLocation)
    End Sub

End Class
