' Defines two exceptions: one reports an unknown application code by name, the other carries SQL
' details.
#Region " Exceptions "

Friend NotInheritable Class MissingApplicationCodeError
  Inherits ApplicationManagerException
  Public Sub New(ByVal pAppCodeName As String, ByVal pCom As String)
    MyBase.New("The application code " & Chr(34) & pAppCodeName & Chr(34) & " does not exist", pCom)
  End Sub


End Class

Friend NotInheritable Class CodedException
  Inherits Exception

  Public Details As String
  Public Hint As String

  Public Sub New(ByVal pMessage As String, ByVal sqlNativeText As String, ByVal sqlCommand As String)
    MyBase.New(pMessage)
    ' The SQL command is kept in Details and the native text in Hint.
    Me.Details = sqlCommand
    Me.Hint = sqlNativeText
  End Sub

End Class


#End Region
