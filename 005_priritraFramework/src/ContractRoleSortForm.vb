''' <summary>
''' Builds a cached field holding the sortingOrder of a node's role type within the owner's current
''' contract type. It reads contract_type_id from the owner node and finds that type in the owner's
''' ContractTypes list. It then looks up the node's role_type_id in that type's selectedRoleTypes
''' list.
''' </summary>
Friend NotInheritable Class ContractRoleSortForm

	Inherits CachedFieldBase

	Public Sub New(ByVal name As String)

		MyBase.New(name, False)

	End Sub

	Protected Overrides Function CreateField(ByVal node As DataNode) As EntityField

		Dim contractTypes As EntityList = Me.GetContractTypes(node)
		Dim contractType As DataNode = contractTypes.GetByKey(Me.GetOwnerNode(node).GetRawValue("contract_type_id").ToString()).GetRecord()
		Dim roleTypes As EntityList = CType(contractType.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)
		Dim field As EntityField
		' CInt needs the stored cm_contract_type_role sortingOrder to convert to Integer. Both key
		' lookups expect the contract type and the role type to be present in their lists.
		Dim sortingOrder As Integer = CInt(roleTypes.GetByKey(node.GetRawValue("role_type_id").ToString()).GetRecord().GetItemValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder")))
		field = New XmlFieldValue(FieldName, sortingOrder)
		Return field

	End Function

	Protected Overrides Function GetCacheKey(ByVal node As DataNode) As String
		' Returns the same key for every node, whatever data the node holds.
		Return "X"
	End Function

	Private Function GetOwnerNode(ByVal node As DataNode) As DataNode
		Return node.Context.Group._schema._owner
	End Function

	Private Function GetContractTypes(ByVal node As DataNode) As EntityList
		Return CType(Me.GetOwnerNode(node).GetItemValue(EntityList.QualifyListName("ContractTypes")), EntityList)
	End Function

End Class
