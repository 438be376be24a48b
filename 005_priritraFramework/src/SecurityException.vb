''' <summary>
''' An exception whose message joins a fixed security prefix, the error text and the error source.
''' ErrorSource stores the resultValue argument.
''' </summary>
Friend Class SecurityException
    Inherits Exception
    Protected ErrorSource As String

    Public Sub New(ByVal resultValue As String, ByVal errorMessage As String, ByVal sourceOfError As String)
        MyBase.New("Error Raised by I-Jalvotra Security: " & errorMessage & ": Source of error " & sourceOfError)
        Me.ErrorSource = resultValue
    End Sub
End Class
