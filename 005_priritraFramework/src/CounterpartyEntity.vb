''' <summary>
''' Models a counterparty organisation. New records get default flags and a business unit, while
''' loaded records are read from a data reader. OnInitialized adds rules: a key for organisation_id,
''' required name, active and bus_unit_id, and a check that bus_unit_id matches a sec_group row
''' whose is_bus_unit is "Y". Deletion is blocked while contracts point at the organisation through
''' other_party_id, or while contacts still exist for it.
''' </summary>
Friend NotInheritable Class CounterpartyEntity
	Inherits DataNode

#Region " Initialisation "

	Public Sub New(ByVal paramsIn As DbConnectionSettings)
		MyBase.New(paramsIn)
		State = RecordState.NewRecord
		' These defaults are set only on new records. Loaded records take their values from the
		' reader instead.
		SetValue("Active", "Y")
		SetValue("CourtesyNoteFlag", "Y")
		SetValue("bus_unit_id", 7)
		InitializeDefaults()
	End Sub

	Public Sub New(ByVal paramsIn As DbConnectionSettings, ByVal dr As IDataReader)
		MyBase.New(paramsIn)
		State = RecordState.Loaded
		LoadFromReader(dr)
		InitializeDefaults()
	End Sub

	Protected Sub InitializeDefaults()
	End Sub

#End Region

	Public Overrides Function GetKind() As String
		Return "Counterparty"
	End Function

	Protected Overrides Function GetItemName() As String
		Return "co_organisation"
	End Function

	Public Overrides Function GetSourceTag() As String
		Return GetText("name")
	End Function

	''' <summary>
	''' The record path is built from organisation_id alone, and there are no path segments.
	''' </summary>
	Public Overrides Function GetPathParts() As String()
		Dim parts(0) As String
		parts(0) = "organisation_id"
		Return parts
	End Function

	Public Overrides Function GetPathSegments() As String()
		Return New String() {}
	End Function

	Public Overrides Sub OnInitialized()
		AddListEntry(New UniqueKeyAllocator(Me, GetQualifiedName("organisation_id")))
		AddListEntry(New RequiredFieldRule(Me, GetQualifiedName("name")))
		AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))
		Dim secGroupRelation As New ConditionalRelation(Me, "sec_group")
		' Links bus_unit_id to sec_group_id. The operator rule below limits the match to groups
		' flagged as business units.
		secGroupRelation.AddUniqueField(GetQualifiedName("bus_unit_id"), DataNode.QualifyWithHash("sec_group", "sec_group_id"))
		secGroupRelation.AddOperatorRule(DataNode.QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
		AddListEntry(secGroupRelation)
		AddListEntry(New RequiredValueRule(Me, GetQualifiedName("active")))
		AddSourceEntry(New DependentRecordRule(Me, "organisation_id", "cm_contract", "other_party_id", "This counterparty may not be deleted as there are contracts which require it"))
		AddSourceEntry(New DependentRecordRule(Me, "organisation_id", "co_contact", "organisation_id", "You must delete all the contacts for this counterparty before you can delete it"))
	End Sub

	Public Overrides Sub OnItemAdded()
		RegisterDefinition(New SecGroupNameField(GetQualifiedName("bus_unit_id")))
	End Sub

	Public Overrides Sub OnSaved()
		' After each save, a virtual displaylocation address field is added as a child.
		AddChild(New AddressField(DataNode.QualifyVirtual(GetItemName(), "displaylocation")))
	End Sub

End Class
