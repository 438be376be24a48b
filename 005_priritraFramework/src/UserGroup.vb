''' <summary>
''' Represents a sec_user_group row, identified by user_id, sec_group_id and bus_unit_id and
''' labelled by the decoded sec_group_id. Rows from a reader are filled and then marked Loaded; new
''' ones start as Created. On initialization it takes user_id from the parent sec_user and adds a
''' rule relating sec_group's is_bus_unit to its own, matched on sec_group_id. Saving adds a
''' SecurityRoleFilter child, and being added registers name fields for both sec_group_id and
''' bus_unit_id.
''' </summary>
Friend Class UserGroup
	Inherits DataNode

	Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.IDataReader)

		MyBase.New(a)
		Me.LoadFromReader(b)
		Me.State = RecordState.Loaded

	End Sub

	Public Sub New(ByVal a As DbConnectionSettings)
		MyBase.New(a)

		Me.State = RecordState.Created

	End Sub

	Public Overrides Function GetKind() As String
		Return "User Group"
	End Function

	Protected Overrides Function GetItemName() As String
		Return "sec_user_group"
	End Function

	Public Overrides Function GetSourceTag() As String
		Return Me.GetDecodedString("sec_group_id")
	End Function

	Public Overrides Function GetPathParts() As String()
		Return New String(2) {"user_id", "sec_group_id", "bus_unit_id"}
	End Function

	Public Overrides Sub OnInitialized()
		Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("sec_user", "user_id"), Me.GetQualifiedName("user_id")))
		Dim a As RecordValidationRule = New RecordValidationRule(Me, "sec_group", DataNode.QualifyWithHash("sec_group", "is_bus_unit"), DataNode.QualifyWithHash("sec_user_group", "is_bus_unit"))
		a.AddKeyValue(DataNode.QualifyWithHash("sec_user_group", "sec_group_id"), DataNode.QualifyWithHash("sec_group", "sec_group_id"))
		Me.AddListEntry(a)
	End Sub

	Public Overrides Function GetPathSegments() As String()
		Return New String(-1) {}
	End Function

	Public Overrides Sub OnSaved()
		Me.AddChild(New SecurityRoleFilter(DataNode.QualifyVirtual("sec_user_group", "user_group_id")))
	End Sub

	Public Overrides Sub OnItemAdded()
		Me.RegisterDefinition(New SecGroupNameField(Me.GetQualifiedName("sec_group_id")))
		Me.RegisterDefinition(New SecGroupNameField(Me.GetQualifiedName("bus_unit_id")))
	End Sub
End Class
