''' <summary>
''' A data record bound to the app_user_access table, keyed by app_id. It is built either empty or
''' from a reader row, and each form creates a matching UserAccessTable on the same connection.
''' </summary>
Friend NotInheritable Class UserAccessRecord
    Inherits DataFieldBase

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(settings, "app_user_access", reader)
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings, "app_user_access")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New UserAccessTable(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal reader As IDataReader) As DataNode
        Return New UserAccessTable(Connection, reader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("app_user_access", "app_id")
    End Function

End Class
