''' <summary>
''' Looks up contract text types by category, filtered on external_visibility.
''' </summary>
Friend NotInheritable Class ContractTextTypeLookup
	Inherits CriteriaLookup

	Public Sub New(ByVal categoryType As String)
		MyBase.New(categoryType, DataNode.QualifyWithHash("cm_contract_text", "text_type_id"), "cm_text_type", "text_type_id", "external_visibility")
	End Sub
End Class
