''' <summary>
''' Produces the sort order of a row's schedule type within its contract type, reached through the
''' contract node that owns the row's group schema. It returns Nothing when that contract has no
''' ContractTypes list; otherwise it finds the contract type by contract_type_id, then the entry in
''' its selectedSchedTypes list for the row's sched_type_id, and converts that entry's sortingOrder
''' with CInt. The cache key is the fixed string X.
''' </summary>
Friend NotInheritable Class ContractScheduleLookup
	Inherits CachedFieldBase

	Public Sub New(ByVal a As String)
		MyBase.New(a, False)
	End Sub

	Protected Overrides Function CreateField(ByVal a As DataNode) As EntityField

		Dim b, ers As EntityList
		Dim t2, t As DataNode

		If Not Me.GetContractNode(a).HasValue(EntityList.QualifyListName("ContractTypes")) Then

			Return Nothing

		End If

		t = Me.GetContractNode(a)

		ers = CType(Me.GetContractNode(a).GetItemValue(EntityList.QualifyListName("ContractTypes")), EntityList)

		t2 = ers.GetByKey(Me.GetContractNode(a).GetRawValue("contract_type_id").ToString()).GetRecord()
		b = CType(t2.GetItemValue(EntityList.QualifyListName("selectedSchedTypes")), EntityList)

		Return New XmlFieldValue(Me.FieldName, CInt(b.GetByKey(a.GetRawValue("sched_type_id").ToString()).GetRecord().GetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"))))

	End Function

	Protected Overrides Function GetCacheKey(ByVal a As DataNode) As String
		Return "X"
	End Function

	Private Function GetContractNode(ByVal a As DataNode) As DataNode

		Return a.Context.Group._schema._owner

	End Function

	Private Function GetContractTypes(ByVal a As DataNode) As EntityList

		Return CType(Me.GetContractNode(a).GetItemValue(EntityList.QualifyListName("ContractTypes")), EntityList)

	End Function

End Class
