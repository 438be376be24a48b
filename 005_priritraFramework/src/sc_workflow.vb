' Supplies two computed fields for workflow rows through CachedFieldBase. RoleTargetResolver looks
' up the user or contact named by role_ns and role_ref. It copies the target's name, email, email
' format, key and reminder permission into virtual workflow_target values on the row once, then
' returns the requested one. EndDateScheduleResolver derives a schedule's end date from its repeat
' and end-on settings, and gives the text Unknown when no date can be worked out.
#Region " RoleTargetResolver "

Friend NotInheritable Class RoleTargetResolver
	Inherits CachedFieldBase

	Public Sub New(ByVal pstrFieldName As String)

		MyBase.New(pstrFieldName, False)

	End Sub

	''' <summary>
	''' Rows that point at the same role give the same key, for example target_name:ns:42 for the
	''' field target_name and a role reference of 42.
	''' </summary>
	Protected Overrides Function GetCacheKey(ByVal r As DataNode) As String

		Return FieldName & ":" & r.GetText("role_ns") & ":" & r.GetText("role_ref")

	End Function

	Protected Overrides Function CreateField(ByVal r As DataNode) As EntityField

		' The info_populated flag makes the lookup run once per row. It is set even when no user
		' or contact is found, but not for an unrecognised role_ns, which is looked up again on
		' each call.
		If Not r.HasValue(DataNode.QualifyVirtual("workflow_target", "info_populated")) Then
			PopulateWorkflowTarget(r)
		End If

		Return r.FindItem(FieldName, False)

	End Function

	Public Shared Sub PopulateWorkflowTarget(ByVal r As DataNode)

		Dim strRoleNs As String = r.GetText("role_ns")

		If strRoleNs = DataNode.QualifyWithHash("sec_user", "user_id") Then

			Dim users As New SecUserList(r.Owner, EntityList.QualifyListName("RoleUser"), CInt(r.GetRawValue("role_ref")))
			users.Load()

			Dim user As UserRecord2 = Nothing
			' Only the first loaded user is used, because the loop exits straight after it.
			For Each rec As UserRecord In users
				user = CType(rec.GetRecord(), UserRecord2)
				Exit For
			Next

			If user IsNot Nothing Then
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "target_name"), user.UserName())
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "email_address"), user.GetText("user_email"))
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "email_format"), user.GetText("email_format"))
				' target_key puts USER or CONTACT in front of the id, for example USER,42, so the
				' two kinds of target can be told apart.
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "target_key"), "USER," & user.GetText("user_id"))
				' Users always allow reminders. For contacts it depends on IsCourtesyNoteAllowed,
				' and their email format is fixed at H.
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "reminders_allowed"), "Y")
			End If
			r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "info_populated"), "Y")

		ElseIf strRoleNs = DataNode.QualifyWithHash("co_contact", "contact_id") Then

			Dim contacts As New ContactTable(r.Owner, EntityList.QualifyListName("RoleContact"))
			contacts.FilterByContact(CInt(r.GetRawValue("role_ref")))
			contacts.Load()

			Dim contact As ContactPerson = Nothing
			For Each rec As ContactRecord In contacts
				contact = CType(rec.GetRecord(), ContactPerson)
				Exit For
			Next

			If contact IsNot Nothing Then
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "target_name"), contact.GetSourceTag())
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "email_address"), contact.GetText("contact_email"))
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "email_format"), "H")
				r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "target_key"), "CONTACT," & contact.GetText("contact_id"))
				If contact.IsCourtesyNoteAllowed() Then
					r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "reminders_allowed"), "Y")
				Else
					r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "reminders_allowed"), "N")
				End If
			End If
			r.SetItemValue(DataNode.QualifyVirtual("workflow_target", "info_populated"), "Y")

		End If

	End Sub

End Class

#End Region


#Region " EndDateScheduleResolver "

Friend NotInheritable Class EndDateScheduleResolver
	Inherits CachedFieldBase

	Public Sub New()

		MyBase.New(DataNode.QualifyVirtual("wf_schedule", "end_date"), False)

	End Sub

	''' <summary>
	''' Returns the same key for every row.
	''' </summary>
	Protected Overrides Function GetCacheKey(ByVal r As DataNode) As String

		Return "X"

	End Function

	''' <summary>
	''' A non-repeating schedule (repeat_type N) ends on its start date. Otherwise end_on_type
	''' chooses the rule: D is a fixed date, C is a fixed date only while sched_status is S, P adds
	''' a period to the start date, and N takes the date of a given occurrence. Any other type, a
	''' missing start date or an unparsable reference leaves bCalculated False and yields Unknown.
	''' </summary>
	Protected Overrides Function CreateField(ByVal r As DataNode) As EntityField

		Dim dtVal As DateTime
		Dim bCalculated As Boolean = False

		Dim strRepeatType As String = r.GetText("repeat_type")
		Dim strEndOnType As String

		If strRepeatType <> "N" Then
			strEndOnType = r.GetText("end_on_type")

			Select Case strEndOnType

				Case "D"
					'Date

					Dim strEndOnRef As String = r.GetText("end_on_ref")

					' Extended format: YYYYMMDD - to allow us to use the DateSerial builtin
					If strEndOnRef.Length = 8 And IsNumeric(strEndOnRef) Then
						' An eight-digit end_on_ref splits into year, month and day at offsets 0,
						' 4 and 6. DateSerial carries an out-of-range month or day over into the
						' next year or month.
						dtVal = DateSerial(CInt(strEndOnRef.Substring(0, 4)), _
							CInt(strEndOnRef.Substring(4, 2)), _
							CInt(strEndOnRef.Substring(6, 2)))

						bCalculated = True
					End If

				Case "C"
					'Condtional

					If r.GetText("sched_status") = "S" Then

						Dim strEndOnRef As String = r.GetText("end_on_ref")

						' Extended format: YYYYMMDD - to allow us to use the DateSerial builtin
						If strEndOnRef.Length = 8 And IsNumeric(strEndOnRef) Then
							dtVal = DateSerial(CInt(strEndOnRef.Substring(0, 4)), _
								CInt(strEndOnRef.Substring(4, 2)), _
								CInt(strEndOnRef.Substring(6, 2)))

							bCalculated = True
						End If
					End If

				Case "P"
					'Period 

					'Format of term is PERIOD,number,period type 

					Dim dtReference As Object = r.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "start_date"))

					If TypeOf dtReference Is DateTime Then

						' end_on_ref must have three comma-separated parts: PERIOD, then a count,
						' then a period type. The count is added to the start date with a plus
						' sign, and CInt throws if the count is not numeric.
						Dim astrTerms As String() = r.GetText("end_on_ref").ToString.Split(",".ToCharArray)

						If astrTerms.Length = 3 AndAlso _
						astrTerms(0) = "PERIOD" Then

							Dim nPeriodCount As String = astrTerms(1)
							Dim strPeriodType As String = astrTerms(2)

							dtVal = ScheduleEntity.AddPeriods(CDate(dtReference), _
								"+", _
								CInt(nPeriodCount), _
								strPeriodType, _
								False)
							bCalculated = True
						End If

					End If

				Case "N"
					'Number  

					Dim dtReference As Object = r.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "start_date"))

					If TypeOf dtReference Is DateTime Then

						Dim strRepeatRef As String = r.GetRawValue("repeat_ref").ToString
						Dim bRollover As Boolean = (r.GetText("repeat_option") = "F")
						' In this case end_on_ref holds the occurrence count, and a repeat_option
						' of F turns on rollover. CInt throws if the count is not numeric.
						Dim nRepeatCount As Integer = CInt(r.GetRawValue("end_on_ref"))

						dtVal = ScheduleEntity.ComputeOccurrence( _
							CDate(dtReference), _
							strRepeatType, _
							strRepeatRef, _
							nRepeatCount, _
							bRollover)
						bCalculated = True
					End If
			End Select
		Else
			Dim dtStartDate As Object = r.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "start_date"))
			If TypeOf dtStartDate Is DateTime Then
				dtVal = CDate(dtStartDate)
				bCalculated = True
			End If
		End If

		If bCalculated Then
			Return New DateTimeValue(FieldName, dtVal)
		Else
			Return New TextProperty(FieldName, "Unknown")
		End If

	End Function

End Class

#End Region
