''' <summary>
''' A record list over app_user_access, keyed by the hash-qualified user_id column. Both
''' constructors pass the table name to the base class, and one also passes a data reader. Every
''' record it creates, whether empty or read from a reader, is a UserAccessTable on the same
''' connection.
''' </summary>
Friend Class UserAccess
    Inherits DataFieldBase

    Public Sub New(ByVal vConnection As DbConnectionSettings, ByVal vReader As System.Data.IDataReader)
        MyBase.New(vConnection, "app_user_access", vReader)
    End Sub

    Public Sub New(ByVal vConnection As DbConnectionSettings)
        MyBase.New(vConnection, "app_user_access")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New UserAccessTable(Me.Connection)
    End Function
    Protected Overrides Function CreateRecord(ByVal rsWF As System.Data.IDataReader) As DataNode
        Return New UserAccessTable(Me.Connection, rsWF)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("app_user_access", "user_id")
    End Function

End Class
