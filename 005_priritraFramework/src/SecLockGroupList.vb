''' <summary>
''' Entity list over the sec_lock_group table, keyed by sec_lock_group_id and loaded in standard
''' mode. Its factories create LockGroupRecord entries, blank or filled from a reader, and
''' CreateInstance gives a fresh list with the same connection and name.
''' </summary>
Friend NotInheritable Class SecLockGroupList
  Inherits EntityList

  Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pListName As String)
    MyBase.New(pDB, pListName, "sec_lock_group", "sec_lock_group_id", LoadMode.Standard)
  End Sub

  Protected Overrides Function CreateNewEntity() As DataFieldBase
    Return New LockGroupRecord(_database)
  End Function

  Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
    Return New LockGroupRecord(_database, dataReader)
  End Function

  Protected Overrides Function CreateInstance() As EntityList
    Return New SecLockGroupList(_database, _xmlNamespace)
  End Function

  Public Overrides Function GetListKeyNamespace() As String
    Return DataNode.QualifyWithHash("sec_lock_group", "sec_lock_group_id")
  End Function


End Class
