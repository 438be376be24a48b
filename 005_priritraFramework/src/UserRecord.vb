''' <summary>
''' Maps sec_user rows, keyed by the hashed user_id column. Each data-reader row becomes a
''' UserRecord2. A request for an empty record throws NoSuchUserException, so this factory cannot
''' create a blank user.
''' </summary>
Friend NotInheritable Class UserRecord
  Inherits DataFieldBase

  Public Sub New(ByVal oConnection As DbConnectionSettings, ByVal oRd As IDataReader)
    MyBase.New(oConnection, "sec_user", oRd)
  End Sub

  Public Sub New(ByVal oConnection As DbConnectionSettings)
    MyBase.New(oConnection, "sec_user")
  End Sub

#Region "Class Factory Functions"

  Protected Overrides Function CreateEmptyRecord() As DataNode
    Throw New NoSuchUserException("NULL", Me.ToString())
  End Function

  Protected Overrides Function CreateRecord(ByVal oRd As IDataReader) As DataNode
    Return New UserRecord2(Me.Connection, oRd)
  End Function

#End Region

  Public Overrides Function GetKeyName() As String
    Return DataNode.QualifyWithHash("sec_user", "user_id")
  End Function

End Class
