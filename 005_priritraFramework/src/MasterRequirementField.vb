''' <summary>
''' Builds a cached text field holding the master_contract value of a node's contract type, or an
''' empty string when none is found.
''' </summary>
<Serializable()> _
Friend NotInheritable Class MasterRequirementField
	Inherits CachedFieldBase

	Public Sub New()
		MyBase.New(DataNode.QualifyVirtual("CM_contract", "MasterRequirement"), False)
	End Sub


	''' <summary>
	''' The key ignores the node, so it is the same for every node.
	''' </summary>
	Protected Overrides Function GetCacheKey(ByVal node As DataNode) As String
		Return FieldName
	End Function


	Protected Overrides Function CreateField(ByVal node As DataNode) As EntityField
		Dim rsCtr As ContractTypeCollection
		Dim r As EntityField
		Dim masterCtr As String = ""

		If node.HasNamedValue("contract_type_id") Then

			rsCtr = New ContractTypeCollection(node.Owner, EntityList.QualifyListName("ContractTypes"), CInt(node.GetRawValue("contract_type_id")))
			rsCtr.Load()
			' Zero or several matching contract types leave the text empty rather than picking
			' one.
			If rsCtr.Count = 1 Then
				masterCtr = CType(rsCtr(0), ContractTypeRecord).GetRecord().GetRawValue("master_contract").ToString
			End If
		End If

		r = New TextProperty(FieldName, masterCtr)
		Return r
	End Function

End Class
