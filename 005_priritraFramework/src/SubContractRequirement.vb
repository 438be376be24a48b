''' <summary>
''' Supplies a virtual SubRequirement text field on contracts, holding the sub_contract value of the
''' contract's type.
''' </summary>
Friend NotInheritable Class SubContractRequirement
	Inherits CachedFieldBase

	Public Sub New()
		MyBase.New(DataNode.QualifyVirtual("CM_contract", "SubRequirement"), False)
	End Sub

	Protected Overrides Function GetCacheKey(ByVal item As DataNode) As String
		' Returns the same key, FieldName, for every item, whatever the item is.
		Return FieldName
	End Function

	Protected Overrides Function CreateField(ByVal item As DataNode) As EntityField
		Dim field As EntityField
		Dim subContract As String = ""
		If item.HasNamedValue("contract_type_id") Then
			Dim contractTypeId As Integer = CInt(item.GetRawValue("contract_type_id"))
			Dim contractTypes As New ContractTypeCollection(item.Owner, EntityList.QualifyListName("ContractTypes"), contractTypeId)
			contractTypes.Load()
			' The value is read only when exactly one contract type matches. With no
			' contract_type_id, or with zero or several matches, the field holds an empty string.
			If contractTypes.Count = 1 Then
				Dim contractType As ContractTypeRecord = CType(contractTypes(0), ContractTypeRecord)
				subContract = contractType.GetRecord().GetRawValue("sub_contract").ToString()
			End If
		End If
		field = New TextProperty(FieldName, subContract)
		Return field
	End Function

End Class
