' Turns a workflow schedule's stored start settings into display text, and falls back to
' "Undetermined date" whenever nothing can be resolved. ResolveValue first loads the schedule's
' type through GetSchedulingType and branches on that type's simple_date flag. Simple types accept
' only an 8-character yyyyMMdd start_on_ref, while other types can also hold a comma-separated
' RELATIVE rule. A relative rule locates its referenced schedule through GetSchedulingTypeFromId,
' which prefers records already held in the input's Context group and otherwise queries schedules
' of the same contract. GetDateString screens reference values down to 8-digit numeric strings
' before any date is built.
Imports System.Data.Common

''' -----------------------------------------------------------------------------
''' <summary>
''' Resolves the display text of a workflow schedule's start date.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Friend NotInheritable Class ScheduleStartOnField
	Inherits CachedLookup

	''' <summary>
	''' The base class is keyed on the qualified wf_schedule.start_on_ref field name.
	''' </summary>
	Public Sub New()
		MyBase.New(DataNode.QualifyWithHash("wf_schedule", "start_on_ref"))
	End Sub

	Protected Overrides Function ResolveValue(ByVal objInputValue As Object, ByVal objInputList As DataNode) As String
		Dim strStartOnType As String
		Dim dtDate As DateTime
		Dim strDisplay As String

		strDisplay = "Undetermined date"

		' sched_type_id must convert to an Integer here. A type lookup that does not return
		' exactly one row yields Nothing, and the default text is returned.
		Dim bpSchedulingTypeTable As ScheduleType = GetSchedulingType(objInputList, CInt(objInputList.GetRawValue("sched_type_id")))
		If bpSchedulingTypeTable Is Nothing Then
			Return strDisplay
		End If

		' For simple_date "Y", only start_on_type "D" produces a date; every other start type
		' keeps the default text.
		Select Case bpSchedulingTypeTable.GetRawValue("simple_date").ToString
			Case "Y"
				strStartOnType = objInputList.GetText("start_on_type")
				Select Case strStartOnType
					Case "D"
						Dim strStartOnRef As String
						strStartOnRef = objInputList.GetText("start_on_ref")
						If strStartOnRef.Length = 8 Then
							' Slices the reference into year (4 characters), month (2) and day
							' (2).
							dtDate = New Date(Convert.ToInt32(strStartOnRef.Substring(0, 4)), Convert.ToInt32(strStartOnRef.Substring(4, 2)), Convert.ToInt32(strStartOnRef.Substring(6, 2)))
							strDisplay = dtDate.ToShortDateString
						End If
				End Select

			Case Else
				'Parse the simple string and return a reasonable value.  If nothing can be 
				'determined, the default text stays.
				strStartOnType = objInputList.GetText("start_on_type")

				Select Case strStartOnType
					Case "D"
						Dim strStartOnRef As String
						strStartOnRef = objInputList.GetText("start_on_ref")
						' Unlike the simple branch, this path also requires the reference to be
						' numeric, because GetDateString returns an empty string otherwise.
						Dim strDateValue As String = GetDateString(strStartOnRef)
						If strDateValue.Length = 8 Then
							dtDate = New Date(Convert.ToInt32(strStartOnRef.Substring(0, 4)), Convert.ToInt32(strStartOnRef.Substring(4, 2)), Convert.ToInt32(strStartOnRef.Substring(6, 2)))
							strDisplay = dtDate.ToShortDateString
						End If

					Case Else
						Dim strStartOnRef As String
						strStartOnRef = objInputList.GetText("start_on_ref")
						' Expected form is RELATIVE,refScheduleTypeId,direction,offset,offsetType.
						' Any other part count, or a first part other than RELATIVE, leaves the
						' default text.
						Dim strStartOnRefArray As String() = strStartOnRef.Split(",".ToCharArray)
						If strStartOnRefArray.Length = 5 Then
							If strStartOnRefArray(0) = "RELATIVE" Then
								Dim strDirection As String
								Dim strRefType As String
								Dim strOffset As String
								Dim strOffsetType As String
								Dim intOffset As Integer

								strRefType = strStartOnRefArray(1)
								strDirection = strStartOnRefArray(2) ' + or -
								strOffset = strStartOnRefArray(3)
								strOffsetType = strStartOnRefArray(4)

								' The offset is signed by the direction part. For example,
								' "RELATIVE,12,-,2,W" gives intOffset -2.
								intOffset = Convert.ToInt32(strOffset)
								If strDirection = "-" And IsNumeric(strOffset) Then
									intOffset = -(Convert.ToInt32(strOffset))
								End If


								Dim scheduleWithRefId As DataNode = GetSchedulingTypeFromId(objInputList, Convert.ToInt32(strRefType))

								Dim strRefValue As String = ""
								If scheduleWithRefId IsNot Nothing Then
									' Start type "R" measures from the referenced schedule's
									' start_on_ref, and all other types measure from its
									' end_on_ref.
									If strStartOnType = "R" Then
										strRefValue = GetDateString(scheduleWithRefId.GetText("start_on_ref"))
									Else
										strRefValue = GetDateString(scheduleWithRefId.GetText("end_on_ref"))
									End If
								End If

								' With a found schedule but no resolvable reference date, the rule is described in
								' words, e.g. "+", "2", "W" gives "Relative to the <type> plus 2
								' weeks".
								If scheduleWithRefId Is Nothing Then
									' The default text stays.
								ElseIf strRefValue.Length = 0 Then
									Dim strReturnValue As String = ""
									' A zero offset is worded as the same day, or for type "E" as
									' the final day, of the referenced schedule type's decoded
									' name.
									If strOffset = "0" Then
										If strStartOnType = "E" Then
											strReturnValue = "On the final day of the "
										Else
											strReturnValue = "On the same day as the "
										End If
										strReturnValue = strReturnValue & scheduleWithRefId.GetDecodedString("sched_type_id")
									Else
										strReturnValue = "Relative to the "
										If strStartOnType = "E" Then
											strReturnValue = strReturnValue & "end of the "
										End If
										strReturnValue = strReturnValue & scheduleWithRefId.GetDecodedString("sched_type_id")

										If strDirection = "+" Then
											strReturnValue = strReturnValue & " plus"
										Else
											strReturnValue = strReturnValue & " minus"
										End If
										strReturnValue = strReturnValue & " " & strOffset
										Select Case strOffsetType
											Case "D"
												strReturnValue = strReturnValue & " day"
											Case "W"
												strReturnValue = strReturnValue & " week"
											Case "M"
												strReturnValue = strReturnValue & " month"
											Case "Y"
												strReturnValue = strReturnValue & " year"
										End Select
										' The unit is pluralised unless the offset text is exactly
										' "1", so "2" with "W" reads "plus 2 weeks".
										If strOffset <> "1" Then
											strReturnValue = strReturnValue & "s"
										End If

									End If
									strDisplay = strReturnValue
								Else
									Dim dtRef As DateTime
									Dim dtRelative As DateTime
									' strRefValue is known to be 8 numeric characters here,
									' because GetDateString returned a non-empty value.
									dtRef = New Date(Convert.ToInt32(strRefValue.Substring(0, 4)), Convert.ToInt32(strRefValue.Substring(4, 2)), Convert.ToInt32(strRefValue.Substring(6, 2)))
									Dim intDayInMonth As Integer = dtRef.Day
									dtRelative = New Date(dtRef.Year, dtRef.Month, dtRef.Day)

									' offset relative to the offset direction
									If strOffsetType = "D" Then
										dtRelative = dtRelative.AddDays(Convert.ToInt32(intOffset))
									ElseIf strOffsetType = "W" Then
										' Weeks are applied as days, so an intOffset of -2 with
										' "W" moves the date back 14 days.
										dtRelative = dtRelative.AddDays(Convert.ToInt32(intOffset * 7))
									ElseIf strOffsetType = "M" Then
										dtRelative = dtRelative.AddMonths(Convert.ToInt32(intOffset))
									ElseIf strOffsetType = "Y" Then
										If dtRef.Year < 1900 Then
											dtRelative = dtRelative.AddYears(1900 + Convert.ToInt32(intOffset))
										Else
											dtRelative = dtRelative.AddYears(Convert.ToInt32(intOffset))
										End If

										' If dtRelative Day Is > The number of days in the current month,
										' the resulting value will be rolled over to the next month. We
										' don't want that, so we step back into the original month.

										If dtRelative.Day <> intDayInMonth AndAlso dtRelative.Month <> dtRef.Month Then
											dtRelative = dtRelative.AddDays(-1)
										End If
									End If
									' The output uses the current culture's short date format.
									strDisplay = dtRelative.ToShortDateString
								End If
							End If
						End If

				End Select
		End Select

		Return strDisplay
	End Function

	''' <summary>
	''' Loads a ScheduleType2 list filtered to the single type id. It returns the record only when
	''' exactly one row comes back.
	''' </summary>
	Private Function GetSchedulingType(ByVal pInputList As DataNode, ByVal intSchedule_Type_Id As Integer) As ScheduleType
		Dim wfsObject As New ScheduleType2(pInputList.Owner, EntityList.QualifyListName("dummy"))

		wfsObject.AddSchedTypeFilter(intSchedule_Type_Id)
		wfsObject.Load()
		If wfsObject.Count = 1 Then
			Return CType(wfsObject.GetByKey(intSchedule_Type_Id.ToString).GetRecord, ScheduleType)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' With a Context, it reads only the in-memory Group list and queries nothing. Without one, it
	''' loads schedules of the given type for the contract whose id is the input's source_ref. In
	''' both cases, a missing or ambiguous match returns Nothing.
	''' </summary>
	Private Function GetSchedulingTypeFromId(ByVal pInputList As DataNode, ByVal intSchedule_Type_Id As Integer) As DataNode
		If pInputList.Context IsNot Nothing Then
			Dim pDictionary As EntityList = pInputList.Context.Group
			If pDictionary.ContainsKey(intSchedule_Type_Id.ToString) = True Then
				Return pDictionary.GetByKey(intSchedule_Type_Id.ToString).GetRecord
			Else
				Return Nothing
			End If
		Else
			Dim pOM As DbConnectionSettings = pInputList.Owner
			Dim wfsCollection As New WorkflowSchedule(pOM, DataNode.QualifyWithHash("cm_contract", "contract_id"), Convert.ToInt32(pInputList.GetRawValue("source_ref")), intSchedule_Type_Id)
			wfsCollection.Load()
			If wfsCollection.Count = 1 Then
				Return CType(wfsCollection.GetByKey(intSchedule_Type_Id.ToString).GetRecord, DataNode)
			Else
				Return Nothing
			End If
		End If
	End Function

	''' <summary>
	''' Returns the input unchanged only when it is 8 characters long and numeric. Otherwise it
	''' returns an empty string, which callers treat as no usable date.
	''' </summary>
	Private Function GetDateString(ByVal pDate As String) As String
		Dim strDate As String = ""
		If pDate.Length = 8 Then
			If IsNumeric(pDate) Then
				strDate = pDate
			End If
		End If

		Return strDate
	End Function

End Class
