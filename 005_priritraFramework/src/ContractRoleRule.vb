''' <summary>
''' A delete rule on the contract's role list. It refuses the change when no role names an internal
''' user but at least one schedule sends email reminders.
''' </summary>
Friend NotInheritable Class ContractRoleRule
	Inherits SqlEntityBase

#Region "Initialisation"

	Public Sub New(ByVal dataEntryItem As DataNode)
		MyBase.New(dataEntryItem)

		Values = New ArrayList(1)
		' Registers the ContractRoles list as the collection this rule guards.
		Values.Add(EntityList.QualifyListName("ContractRoles"))
	End Sub

#End Region

#Region "Abstract class implementation"

	Public Overrides Function GetDeleteMessage() As String
		Return "At least one role must be assigned to an internal user to allow escalating reminders"
	End Function

	Public Overrides Function CanDelete(ByVal dataEntryItem As DataNode, ByVal formBehaviour As ItemCollection _
		, ByVal cn As OleDb.OleDbConnection, ByVal trans As OleDb.OleDbTransaction) As Boolean

		Dim valid As Boolean = True

		Dim hasInternalAppUser = False
		Dim hasScheduleSetupForReview = False
		Dim hasInternalRoleWithoutUser = False

		Dim rolesInvolved As EntityList = CType(dataEntryItem.GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
		' A role counts as an internal user only when its namespace is the qualified sec_user
		' user_id and its reference is not empty.
		For Each role As DataFieldBase In rolesInvolved
			' Force an internal user role to be selected
			If role.GetRecord().GetText("role_ns") = DataNode.QualifyWithHash("sec_user", "user_id") _
			 And (Not role.GetRecord().GetText("role_ref").ToString() = "") Then
				hasInternalAppUser = True
			End If
		Next

		' Without an internal user no schedule may be set up to send reminders
		If Not hasInternalAppUser Then
			Dim schedulesInvolved As EntityList = CType(dataEntryItem.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
			For Each schedule As DataFieldBase In schedulesInvolved
				' Is this schedule set up to send reminders?
				If ScheduleEntity.IsEmailReminder(schedule.GetRecord()) Then
					hasScheduleSetupForReview = True
				End If
			Next
			valid = Not hasScheduleSetupForReview
		End If

		If Not valid Then
			' Records the failure in formBehaviour before returning, so the caller can show
			' GetDeleteMessage.
			AddEntry(formBehaviour)
		End If
		Return valid
	End Function

#End Region

End Class
