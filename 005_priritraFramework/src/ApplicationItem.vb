''' <summary>
''' Lists application records from the app_application table. The constructor that takes an id adds
''' an equality condition on app_id, and SetNamespace adds an equality condition on app_ns. Each row
''' read becomes an ApplicationRecord built from the reader cast to an OleDbDataReader. List keys
''' use the hashed app_id column name. CreateInstance returns a list with the same database and
''' namespace but without either condition.
''' </summary>
Friend Class ApplicationItem
    Inherits EntityList

    Public Sub New(ByVal aDatabase As DbConnectionSettings, ByVal aNamespace As String)
        MyBase.New(aDatabase, aNamespace, "app_application")
    End Sub

    Public Sub New(ByVal aDatabase As DbConnectionSettings, ByVal aNamespace As String, ByVal aAppId As Integer)
        MyBase.New(aDatabase, aNamespace, "app_application")
        _queryBuilder.AddCondition("app_id", CompareOperator.Equals, New XmlFieldValue("dummy", aAppId))
    End Sub

    Public Sub SetNamespace(ByVal aContractId As String)
        _queryBuilder.AddCondition("app_ns", CompareOperator.Equals, New TextProperty("dummy", aContractId))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ApplicationRecord(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal aReader As System.Data.IDataReader) As DataFieldBase
        Return New ApplicationRecord(_database, CType(aReader, System.Data.OleDb.OleDbDataReader))
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("app_application", "app_id")
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New ApplicationItem(_database, _xmlNamespace)
    End Function
End Class
