''' <summary>
''' Maps rows of the app_application table to a record: one constructor starts empty and the other
''' fills itself from an open OleDb reader. The factory overrides hand back AccessRules nodes, and
''' the key is the table-qualified app_id column.
''' </summary>
Friend NotInheritable Class ApplicationRecord
  Inherits DataFieldBase

  Public Sub New(ByVal pDB As DbConnectionSettings)
    MyBase.New(pDB, "app_application")
  End Sub

  Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pData As System.Data.OleDb.OleDbDataReader)
    MyBase.New(pDB, "app_application", pData)
  End Sub

  Protected Overrides Function CreateEmptyRecord() As DataNode
    Return New AccessRules(Connection)
  End Function

  Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
    Return New AccessRules(Connection, dataReader)
  End Function

  Public Overrides Function GetKeyName() As String
    Return DataNode.QualifyWithHash("app_application", "app_id")
  End Function

End Class
