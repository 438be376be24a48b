''' <summary>
''' Represents a cm_contract_type_status row, identified by contract_type_id and status_type_id and
''' labelled by the decoded status_type_id. The reader constructor marks the record Loaded before
''' filling it; the other starts it as Created. On initialization a key allocator ties its
''' contract_type_id to that of cm_contract_type, and once added it registers a loader, a
''' selection-option field and a status-type lookup over status_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeStatus
	Inherits DataNode

	Public Sub New(ByVal a As DbConnectionSettings)
		MyBase.New(a)
		Me.State = RecordState.Created
	End Sub

	Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.IDataReader)
		MyBase.New(a)
		Me.State = RecordState.Loaded
		Me.LoadFromReader(b)
	End Sub

	Public Overrides Function GetKind() As String
		Return "Contract Type Status"
	End Function

	Protected Overrides Function GetItemName() As String
		Return "cm_contract_type_status"
	End Function

	Public Overrides Function GetSourceTag() As String
		Return Me.GetDecodedString("status_type_id")
	End Function

	Public Overrides Function GetPathParts() As String()
		Return New String() {"contract_type_id", "status_type_id"}
	End Function

	Public Overrides Function GetPathSegments() As String()
		Return New String() {}
	End Function

	Public Overrides Sub OnInitialized()
		Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract_type", "contract_type_id"), DataNode.QualifyWithHash("cm_contract_type_status", "contract_type_id")))
	End Sub

	Public Overrides Sub OnItemAdded()
		Me.RegisterDefinition(New ContractTypeStatusLoader(Me.GetItemName()))
		Me.RegisterDefinition(New SelectionOptionField(Me.GetItemName()))
		Me.RegisterDefinition(New StatusTypeLookup(Me.GetItemName(), "status_type_id"))
	End Sub
End Class
