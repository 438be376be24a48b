''' <summary>
''' Applies a contract's new status to its schedules. It never blocks deletion, and completed ("C")
''' schedules are left as they are in every branch.
''' </summary>
Friend NotInheritable Class ScheduleStatusUpdater
	Inherits SqlEntityBase

	Public Sub New(ByVal pobjParentObject As DataNode)
		MyBase.New(pobjParentObject)
	End Sub

	Public Overrides Function GetDeleteMessage() As String
		Return ""
	End Function

	''' <summary>
	''' Contract "O" reopens its schedules, "C" suspends them and "X" cancels them. Any other status
	''' code leaves the schedules untouched, and the result is always True.
	''' </summary>
	Public Overrides Function CanDelete(ByVal pobjContract As DataNode, ByVal pobjItems As ItemCollection, ByVal cn As System.Data.OleDb.OleDbConnection, ByVal tn As System.Data.OleDb.OleDbTransaction) As Boolean
		Dim strScheduleStatus As String = pobjContract.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract", "system_status_code"))

		Dim objRelatedSchedules As EntityList = pobjContract.GetItemValue(EntityList.QualifyListName("ContractSchedules"))

		Select Case strScheduleStatus
			Case "O"	'set schedules that are not completed back to outstanding
				For Each objSchedule As DataFieldBase In objRelatedSchedules
					Dim objTargetSchedule As DataNode = objSchedule.GetRecord

					If objTargetSchedule.GetText("sched_status") <> "C" Then
						objTargetSchedule.SetValue("sched_status", "O")
					End If

					' This runs after the reset above, so schedules that were already outstanding
					' also lose a count end.
					If objTargetSchedule.GetText("sched_status") = "O" And objTargetSchedule.GetText("end_on_type") = "C" Then
						'blank the end_on_ref as it cannot be allowed to contain a count now
						objTargetSchedule.SetValue("end_on_ref", "")
					End If
				Next
			Case "C"	'convert outstanding and suspended schedules to suspended
				For Each objSchedule As DataFieldBase In objRelatedSchedules
					Dim objTargetSchedule As DataNode = objSchedule.GetRecord

					If objTargetSchedule.GetText("sched_status") <> "C" Then
						objTargetSchedule.SetValue("sched_status", "S")
					End If

					'for suspended repeating schedules with a count end, end them today and move the end on indicator to the end date
					If objTargetSchedule.GetText("sched_status") = "S" And objTargetSchedule.GetText("repeat_type") <> "N" And objTargetSchedule.GetText("end_on_type") = "C" Then
						' The end date is the year, then month and day padded to two digits: the
						' 5th of the 3rd month gives a string ending "0305".
						Dim dteNow As DateTime = Now()
						Dim strYear As String = dteNow.Year
						Dim strMonth As String = dteNow.Month.ToString.PadLeft(2, "0")
						Dim strDay As String = dteNow.Day.ToString.PadLeft(2, "0")
						Dim strEndDate As String = strYear & strMonth & strDay
						objTargetSchedule.SetValue("end_on_ref", strEndDate)
						' The type changes together with the ref, so the ref is read as a date and
						' not as a count.
						objTargetSchedule.SetValue("end_on_type", "D")	'end date
					End If
				Next
			Case "X"	'cancel schedules that are not completed
				For Each objSchedule As DataFieldBase In objRelatedSchedules
					Dim objTargetSchedule As DataNode = objSchedule.GetRecord

					If objTargetSchedule.GetText("sched_status") <> "C" Then
						objTargetSchedule.SetValue("sched_status", "X")
					End If
				Next
		End Select

		Return True
	End Function

End Class
