''' <summary>
''' Lookup criterion that maps a contract text's text_type_id to the max_length column of
''' cm_text_type.
''' </summary>
Friend NotInheritable Class ContractTextTypeLength
	Inherits CriteriaLookup

	Public Sub New(ByVal pstrLabelText As String)
		MyBase.New(pstrLabelText, _
			  DataNode.QualifyWithHash("cm_contract_text", "text_type_id"), _
			  "cm_text_type", _
			  "text_type_id", _
			  "max_length")
	End Sub

End Class
