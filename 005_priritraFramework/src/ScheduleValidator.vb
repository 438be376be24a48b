''' <summary>
''' Checks every schedule item listed under the reference key in the given node and reports the
''' first failure through ErrorMessage and AddEntry. CanDelete stores the node as Context first,
''' because GetScheduleItems reads the list from it. Items flagged simple_date Y are checked in a
''' first pass and the rest in a second pass. Each item must satisfy its start rule (none, a date,
''' or references ending in a dated item) and any mandatory reminder rule.
''' </summary>
<Serializable()> _
Friend NotInheritable Class ScheduleValidator
	Inherits SqlEntityBase

	Public ErrorMessage As String = ""
	Protected ReferenceKey As String = ""


	Public Sub New(ByVal node As DataNode, ByVal refKey As String)
		MyBase.New(node)
		ReferenceKey = refKey
		' The reference key is also the single entry placed in Values.
		Values = New ArrayList(1)
		Values.Add(refKey)
	End Sub


	Protected Function GetScheduleItems() As EntityList
		Return CType(Context.GetItemValue(ReferenceKey), EntityList)
	End Function

	Public Overrides Function GetDeleteMessage() As String
		Return ErrorMessage
	End Function

	Public Overrides Function CanDelete(ByVal node As DataNode, ByVal items As ItemCollection, ByVal conn As System.Data.OleDb.OleDbConnection, ByVal trans As System.Data.OleDb.OleDbTransaction) As Boolean
		Context = node
		Dim itemRecord As DataNode
		Dim item As DataFieldBase
		Dim result As Boolean = True
		' Cleared on each call so a message from an earlier check does not carry over.
		ErrorMessage = ""

		For Each item In GetScheduleItems()
			itemRecord = item.GetRecord()
			If itemRecord.GetText("simple_date") = "Y" AndAlso Not ValidateItem(itemRecord, items, conn, trans) Then
				result = False
				Exit For
			End If
		Next

		' The second pass runs only when every simple-date item passed, so a simple-date failure
		' is always the one reported.
		If result Then
			For Each item In GetScheduleItems()
				itemRecord = item.GetRecord()
				If itemRecord.GetText("simple_date") <> "Y" AndAlso Not ValidateItem(itemRecord, items, conn, trans) Then
					result = False
					Exit For
				End If
			Next
		End If

		If Not result Then
			AddEntry(items)
		End If

		Return result
	End Function

	Protected Function ValidateItem(ByVal node As DataNode, ByVal items As ItemCollection, ByVal conn As System.Data.OleDb.OleDbConnection, ByVal trans As System.Data.OleDb.OleDbTransaction) As Boolean
		Dim schedType As String
		Dim result As Boolean = True

		schedType = node.GetDecodedString("sched_type_id")

		If result Then
			'Anything that's not a D needs to point back to one which is
			Dim startType As String
			' N fails only when the schedule is mandatory, D expects an 8-digit date in
			' start_on_ref, and R or E follow a chain of references.
			startType = CStr(node.GetRawValue("start_on_type"))

			If startType = "N" Then
				If node.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "mandatory")).ToString = "Y" Then
					ErrorMessage = "A value must be entered for the " & schedType.ToLower
				End If

			ElseIf startType = "D" Then
				If node.HasNamedValue("start_on_ref") Then
					If Not IsValidDate(node.GetText("start_on_ref")) Then
						If node.GetRawValue("simple_date").ToString = "Y" Then
							ErrorMessage = "A valid value is required for the " & schedType.ToLower
						Else
							ErrorMessage = "A valid commencement date is required for the " & schedType.ToLower
						End If
					End If
				ElseIf node.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "mandatory")).ToString = "Y" Then
					ErrorMessage = "A value is required for the " & schedType.ToLower
				End If

			ElseIf startType = "R" OrElse startType = "E" Then
				Dim count As Integer
				Dim refId As String, ref As String, otherSchedType As String
				Dim oStype As DataNode
				Dim refStype As DataNode

				oStype = node
				refId = node.GetRawValue("sched_type_id").ToString
				count = 0
				' The walk is capped at the number of schedule items, so a chain that never
				' reaches a D item or repeats the starting type stops without setting an error.
				Do While count < GetScheduleItems().Count
					count += 1

					' start_on_ref holds comma-separated parts and the second part is the key of
					' the referenced item; for example, "a,7" looks up item 7.
					ref = oStype.GetRawValue("start_on_ref").ToString.Split(",".ToCharArray).GetValue(1).ToString
					refStype = GetScheduleItems().GetByKey(ref).GetRecord()
					otherSchedType = refStype.GetDecodedString("sched_type_id")

					Dim otherStartType As String = refStype.GetText("start_on_type").ToString
					Select Case otherStartType
						Case "D"
							If IsValidDate(refStype.GetText("start_on_ref")) Then
								Exit Do
							End If
							ErrorMessage = "The " & otherSchedType.ToLower & " must be defined for the " & schedType.ToLower & " to be valid"
							Exit Do

						Case "R", "E"
							' Reaching an item with the starting item's sched_type_id again means
							' the chain loops back on itself.
							If refStype.GetRawValue("sched_type_id").ToString = refId Then
								ErrorMessage = "The " & node.GetDecodedString("sched_type_id").ToLower & " has a circular reference"
								Exit Do
							End If
							oStype = refStype

					End Select
				Loop
			End If

			If ErrorMessage <> "" Then result = False
		End If

		If result Then
			' A reminder is required only when monitor_mand is Y, reminder_type is N and
			' simple_date is N.
			If node.GetStringOrEmpty(DataNode.QualifyVirtual("wf_schedule", "monitor_mand")) = "Y" And node.GetText("reminder_type") = "N" And node.GetText("simple_date") = "N" Then
				ErrorMessage = "A reminder is required for the " & schedType.ToLower
			End If
			If ErrorMessage <> "" Then result = False
		End If

		Return result
	End Function

	Public Shared Function IsValidDate(ByVal dateInput As String) As Boolean

		Dim year As String
		Dim month As String
		Dim day As String
		Dim dtDate As DateTime

		Dim result As Boolean = True
		' Accepts only 8-character yyyyMMdd text: a value with month 13 fails in the DateTime
		' constructor, a 7-character value fails the length check, and Nothing fails at once.
		If dateInput Is Nothing Then
			result = False
		ElseIf dateInput.Length <> 8 Then
			result = False
		Else

			year = dateInput.Substring(0, 4)
			month = dateInput.Substring(4, 2)
			day = dateInput.Substring(6, 2)

			If IsNumeric(year) And IsNumeric(month) And IsNumeric(day) Then
				Try
					dtDate = New DateTime(CInt(year), CInt(month), CInt(day))
				Catch ex As Exception
					result = False
				End Try
			Else
				result = False
			End If
		End If

		Return result

	End Function

End Class
