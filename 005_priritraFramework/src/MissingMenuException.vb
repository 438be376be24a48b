''' <summary>
''' Exception reporting that no menu exists for a namespace, which its message names.
''' </summary>
Friend NotInheritable Class MissingMenuException
    Inherits ApplicationManagerException

    Public Sub New(ByVal menuNamespace As String, ByVal detail As String)
        MyBase.New("No such menu exists for the namespace " & menuNamespace, detail)
    End Sub
End Class
