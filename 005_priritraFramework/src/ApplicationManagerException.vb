Friend Class ApplicationManagerException
    Inherits System.Exception

    Public Sub New(ByVal message As String, ByVal errorSource As String)
        ' The message reads as the prefix, then the message, then ": Source of error ", then the
        ' source.
        MyBase.New("Error Raised by PririTra Application Manager: " & message & ": Source of error " & errorSource)
    End Sub

End Class
