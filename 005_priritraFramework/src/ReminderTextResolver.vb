''' <summary>
''' Resolves a schedule's reminder to display text using the row's reminder_type and reminder_ref
''' rather than the passed value. Text is produced only when the row has both values, the type is R
''' and the reference is numeric. In that case role types are loaded filtered by that id, and the
''' source tag of the single match is returned. Every other case, including zero or several matches,
''' gives an empty string. BuildCacheKey joins type and reference with a bar, e.g. R|12, so cached
''' text is kept apart for each combination.
''' </summary>
Friend NotInheritable Class ReminderTextResolver
	Inherits CachedLookup

	Public Sub New()
		MyBase.New(DataNode.QualifyWithHash("wf_schedule", "reminder_ref"))
	End Sub

	Protected Overrides Function ResolveValue(ByVal val As Object, ByVal row As DataNode) As String

		Dim strRetVal As String = ""

		Dim bReminderType As Boolean = row.HasNamedValue("reminder_type")
		Dim bReminderRef As Boolean = row.HasNamedValue("reminder_ref")

		If bReminderType And bReminderRef Then

			Dim strReminderType As String = row.GetText("reminder_type").ToString()
			Dim nReminderRef As Integer
			Dim roleType As RoleTypeRepository

			If strReminderType = "R" Then
				If IsNumeric(row.GetRawValue("reminder_ref")) Then
					nReminderRef = CInt(row.GetRawValue("reminder_ref"))

					roleType = New RoleTypeRepository(row.Owner, EntityList.QualifyListName("RoleTypes"))
					roleType.AddRoleTypeCondition(nReminderRef)
					roleType.Load()

					If roleType.Count = 1 Then

						strRetVal = roleType.GetByKey(nReminderRef.ToString()).GetRecord().GetSourceTag()

					End If
				End If
			End If 'Type = R

		End If

		Return strRetVal

	End Function

	Protected Overrides Function BuildCacheKey(ByVal val As Object, ByVal row As DataNode) As String

		Dim strType As String = ""
		Dim strRef As String = ""
		If row.HasNamedValue("reminder_type") Then strType = row.GetText("reminder_type")
		If row.HasNamedValue("reminder_ref") Then strRef = Convert.ToString(row.GetRawValue("reminder_ref"))
		Return strType & "|" & strRef

	End Function


End Class
