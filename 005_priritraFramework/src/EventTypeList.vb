' Lists event type records from wf_event_type, keyed by event_type_id and loaded in deferred mode.
' Each row or new entry becomes an EventTypeRecord on the list's database.
#Region "   Class EventTypeList    "

Friend NotInheritable Class EventTypeList
  Inherits EntityList

#Region "      Constructor(s)      "

  Public Sub New(ByVal pDatabase As DbConnectionSettings, ByVal pNamespace As String)
    MyBase.New(pDatabase, pNamespace, "wf_event_type", "event_type_id", LoadMode.Deferred)
  End Sub

  Public Sub New(ByVal pDatabase As DbConnectionSettings, ByVal pNamespace As String, ByVal pEventTypeId As Integer)
    MyBase.New(pDatabase, pNamespace, "wf_event_type", "event_type_id", LoadMode.Deferred)
    ' Restricts the list to the one event type whose event_type_id equals pEventTypeId.
    _queryBuilder.AddCondition("event_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", pEventTypeId))
  End Sub

#End Region

#Region "   Protected Methods   "

  Protected Overrides Function CreateNewEntity() As DataFieldBase
    CreateNewEntity = New EventTypeRecord(_database)
  End Function

  Protected Overrides Function CreateEntity(ByVal dr As IDataReader) As DataFieldBase
    CreateEntity = New EventTypeRecord(_database, dr)
  End Function

  ''' <summary>
  ''' The new instance gets the same database and namespace, but not any event type filter set by
  ''' the second constructor.
  ''' </summary>
  Protected Overrides Function CreateInstance() As EntityList
    CreateInstance = New EventTypeList(_database, _xmlNamespace)
  End Function

#End Region

#Region "   Public Methods  "

  Public Overrides Function GetListKeyNamespace() As String
    GetListKeyNamespace = DataNode.QualifyWithHash("wf_event_type", "event_type_id")
  End Function

#End Region

End Class

#End Region
