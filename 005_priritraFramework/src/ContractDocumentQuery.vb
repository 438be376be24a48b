''' <summary>
''' Lists contract documents and selects every column. It can be built for a whole list or narrowed
''' to a single document by its id.
''' </summary>
Friend NotInheritable Class ContractDocumentQuery
	Inherits DocumentListing

	Public Sub New(ByVal database As DbConnectionSettings, ByVal listName As String)
		MyBase.New(database, listName)
	End Sub

	Public Sub New(ByVal database As DbConnectionSettings, ByVal listName As String, ByVal documentId As Integer)
		MyBase.New(database, listName)
		' Filters the query to the given document id, matched against the hash-qualified
		' doc_document.document_id column.
		_queryBuilder.AddCondition("document_id", CompareOperator.Equals, New XmlFieldValue(DataNode.QualifyWithHash("doc_document", "document_id"), documentId))
	End Sub

	Protected Overrides Function CreateInstance() As EntityList
		' The copy is built from the stored database and namespace only, so it does not keep the
		' document_id condition added by the narrowing constructor.
		Return New ContractDocumentQuery(_database, _xmlNamespace)
	End Function

	Protected Overrides Function GetSelectColumns() As String()
		Dim columns(0) As String
		columns(0) = "*"
		Return columns
	End Function

End Class
