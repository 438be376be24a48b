''' <summary>
''' Entry for cm_role_type rows, keyed by role_type_id; both constructors produce RoleType records.
''' </summary>
Friend NotInheritable Class RoleTypeEntity
    Inherits DataFieldBase

    ''' <summary>
    ''' Passes the same table name as the other constructor, plus the reader, to DataFieldBase.
    ''' </summary>
    Public Sub New(ByVal pobjConnection As DbConnectionSettings, ByVal pobjReader As IDataReader)
        MyBase.New(pobjConnection, "cm_role_type", pobjReader)
    End Sub

    Public Sub New(ByVal pobjConnection As DbConnectionSettings)
        MyBase.New(pobjConnection, "cm_role_type")
    End Sub

    ''' <summary>
    ''' Returns a RoleType that shares this entity's Connection but is built without a reader.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New RoleType(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal pobjReader As IDataReader) As DataNode
        Return New RoleType(Connection, pobjReader)
    End Function

    ''' <summary>
    ''' Qualifies role_type_id with the same table name that both constructors pass to
    ''' DataFieldBase.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("cm_role_type", "role_type_id")
    End Function

End Class
