''' <summary>
''' Exception whose message wraps the given text and source in a fixed sentence.
''' </summary>
Friend Class DataManagerException
    Inherits System.Exception

    Public Sub New(ByVal msg As String, ByVal source As String)
        MyBase.New("Error Raised by I-Jalvotra DataManager: " & msg & ": Source of error " & source)
    End Sub

End Class
