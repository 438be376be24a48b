''' <summary>
''' Supplies a cached field listing the role types referenced by a contract's roles. The cache key
''' is "ContractRoleTypes" followed by the node's contract_id text; for example, contract_id 7 gives
''' "ContractRoleTypes7". CreateField reads the node's ContractRoles list and loads the cm_role_type
''' rows whose role_type_id appears in that list through an IN clause. It then wraps those rows as
''' an XML-backed property.
''' </summary>
Friend NotInheritable Class RoleTypeList : Inherits CachedFieldBase

    Public Sub New()
        MyBase.New(EntityList.QualifyListName("RoleTypes"), False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal contractTypeIdEntity As DataNode) As String
        Return "ContractRoleTypes" & contractTypeIdEntity.GetText("contract_id")
    End Function

    Protected Overrides Function CreateField(ByVal contractIdEntity As DataNode) As EntityField
        Dim ContractRolesSource As EntityList = contractIdEntity.GetObject(EntityList.QualifyListName("ContractRoles"))

        Dim roleTypeRecordSource As New XmlListEntity(contractIdEntity.Owner, EntityList.QualifyListName("RoleTypes"), "cm_role_type")
        roleTypeRecordSource.SetListKeyNamespace(DataNode.QualifyWithHash("cm_role_type", "role_type_id"))
        roleTypeRecordSource.GetItemKind().AppendInClause("role_type_id", ContractRolesSource)
        roleTypeRecordSource.Load()

        Dim list As EntityField = New XmlBackedProperty(FieldName, roleTypeRecordSource)
        Return list
    End Function

End Class
