''' <summary>
''' Loads cm_contract_type_text rows ordered by sortingOrder. Each row is wrapped in a
''' ContractTypeTextEntity2, whose record is a ContractTypeTextEntity. The Set methods narrow the
''' query by adding conditions to the inherited query builder. Each loaded entry that has no
''' selectionOption value gets N, and list keys are built from text_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeTextForm

	Inherits EntityList

	Public Sub New( _
		ByVal database As DbConnectionSettings, _
		ByVal node As String _
	)

		MyBase.New(database, node, "cm_contract_type_text", "sortingOrder", LoadMode.Default)

	End Sub

	Public Sub New( _
		ByVal database As DbConnectionSettings, _
		ByVal node As String, _
		ByVal contract_type_id As Integer _
	)

		MyBase.New(database, node, "cm_contract_type_text", "sortingOrder", LoadMode.Default)

		' Applies the contract-type filter at construction, so this overload returns a list that
		' is already restricted.
		Me.SetContractTypeId(contract_type_id)

	End Sub

	''' <summary>
	''' Matches rows to the given contract type. It also requires the row's text_type_id to exist in
	''' CM_text_type, so texts whose type row is absent are left out.
	''' </summary>
	Public Sub SetContractTypeId(ByVal contract_type_id As Integer)

		Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equal, New XmlFieldValue("dummy", contract_type_id))

		Me._queryBuilder.AddExists("SELECT * FROM CM_text_type WHERE CM_text_type.text_type_id = CM_contract_type_text.text_type_id")

	End Sub

	''' <summary>
	''' Filters by a contract rather than a type, using an EXISTS subquery. A row is kept when its
	''' contract_type_id equals the contract_type_id of the CM_Contract row with the given
	''' contract_id.
	''' </summary>
	Public Sub SetContractId(ByVal contractId As Integer)

		Me._queryBuilder.AddExistsCondition("CM_Contract", "contract_type_id", "contract_type_id", "contract_id", CompareOperator.Equal, New XmlFieldValue("contractId", contractId))

	End Sub


	Public Sub SetTextTypeId(ByVal text_type_id As Integer)

		Me._queryBuilder.AddCondition("text_type_id", CompareOperator.Equal, New XmlFieldValue("dummy", text_type_id))

	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return (New ContractTypeTextEntity2(Me._database))
	End Function

	Protected Overrides Function CreateEntity(ByVal reader As System.Data.IDataReader) As DataFieldBase
		Return (New ContractTypeTextEntity2(Me._database, reader))
	End Function

	''' <summary>
	''' Builds a new list with the same database and namespace. It uses the two-argument
	''' constructor, so the new list carries no contract-type filter.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return (New ContractTypeTextForm(Me._database, Me._xmlNamespace))
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_contract_type_text", "text_type_id")
	End Function

	''' <summary>
	''' Sets selectionOption to N only when the record lacks that value, so a value that was loaded
	''' is kept.
	''' </summary>
	Protected Overrides Sub OnEntityLoaded(ByVal entity As DataFieldBase)
		If Not entity.GetRecord().HasNamedValue("selectionOption") Then
			entity.GetRecord().SetValue("selectionOption", "N")
		End If
	End Sub

End Class

''' <summary>
''' List entry of ContractTypeTextForm: a cm_contract_type_text row as a ContractTypeTextEntity,
''' keyed by text_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeTextEntity2
	Inherits DataFieldBase

	Public Sub New(ByVal cb As DbConnectionSettings, ByVal dataReader As IDataReader)
		MyBase.New(cb, "cm_contract_type_text", dataReader)
	End Sub

	Public Sub New(ByVal cb As DbConnectionSettings)
		MyBase.New(cb, "cm_contract_type_text")
	End Sub

	Protected Overrides Function CreateEmptyRecord() As DataNode
		Return New ContractTypeTextEntity(Me.Connection)
	End Function

	Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
		Return New ContractTypeTextEntity(Me.Connection, dataReader)
	End Function

	Public Overrides Function GetKeyName() As String
		Return DataNode.QualifyWithHash("cm_contract_type_text", "text_type_id")
	End Function
End Class
