' Rule attached to a scheduled record that recalculates the record's next_event_date and
' next_reminder_date once it has been marked dirty. The inputs are the record's repeat settings,
' its last_event_date, and the virtual wf_schedule start and end dates. All of this happens inside
' CanDelete, which writes the results onto the record and returns True in every path, so the rule
' never blocks anything. MarkDirty must be called beforehand, or CanDelete leaves the record
' unchanged.
Imports System.Data.OleDb

Friend NotInheritable Class EventSchedule
    Inherits SqlEntityBase

    Public Sub New(ByVal bo As DataNode)
        MyBase.New(bo)
        IsSuppressed = True
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return ""
    End Function

    Public Sub MarkDirty()
        IsDirty = True
    End Sub

    Public Overrides Function CanDelete(ByVal bo As DataNode, ByVal items As ItemCollection, ByVal conn As OleDbConnection, ByVal trans As OleDbTransaction) As Boolean

        Dim end_date As Date
        Dim next_date As Date
        Dim start As Date
        Dim pass As Boolean = True

        ' When the rule is not dirty, no date is touched and the result is still True.
        If IsDirty Then

            Dim has_last_event As Boolean = bo.HasNamedValue("last_event_date")
            If has_last_event Then
                end_date = CDate(bo.GetRawValue("last_event_date"))
            End If

            Dim is_repeating As Boolean = False
            Dim more_repetitions As Boolean
            Dim no_more_repetitions As Boolean

            'we must always get a start date from somewhere - if not from the calling BO then from the schedule config
            Dim schedule_range_start_date As Object = bo.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "start_date"))

            ' Only a Date value counts as a start and makes the schedule repeating; Nothing or any
            ' other value leaves it non-repeating.
            If TypeOf schedule_range_start_date Is Date Then
                start = CDate(schedule_range_start_date)
                is_repeating = True
            End If

            more_repetitions = False
            no_more_repetitions = False

            ' With both dates present: a start later than the last event makes the start itself
            ' the next date, while a start on or before the last event means stepping on from the
            ' last event. A start alone gives the start. A last event alone steps on from it. With
            ' neither, both flags stay False and the dates are cleared below.
            If is_repeating And has_last_event Then
                more_repetitions = System.DateTime.Compare(start, end_date) > 0
                no_more_repetitions = Not (more_repetitions)
            ElseIf is_repeating Then
                more_repetitions = True
                no_more_repetitions = False
            ElseIf has_last_event Then
                more_repetitions = False
                no_more_repetitions = True
            Else
                more_repetitions = False
                no_more_repetitions = False
            End If

            Dim schedule_range_end_date As Object
            Dim valid_next_date As Boolean

            valid_next_date = False

            If no_more_repetitions Then

                Dim start_date As Date = end_date
                Dim repeat_type As String = bo.GetText("repeat_type")
                Dim repeat_ref As String = bo.GetText("repeat_ref")

                ' An unmatched repeat_type leaves valid_next_date False, so both dates are
                ' cleared. CInt throws if repeat_ref is not numeric.
                Select Case repeat_type
                    Case "D", "W", "M", "Y"
                        valid_next_date = True
                        Dim repeat_forwards As Boolean = bo.GetText("repeat_option") = "F"
                        ' For example, type W with repeat_ref 3 adds three weeks to the last event
                        ' date, and repeat_option F sets the forwards flag.
                        next_date = ScheduleEntity.AddPeriods(start_date, "+", CInt(repeat_ref), repeat_type, repeat_forwards)

                    Case "F"
                        valid_next_date = True
                        Dim repeat_forwards As Boolean = bo.GetText("repeat_option") = "F"
                        ' F is handled as weeks, doubled: repeat_ref 3 adds six weeks.
                        next_date = ScheduleEntity.AddPeriods(start_date, "+", 2 * CInt(repeat_ref), "W", repeat_forwards)

                    Case "DOM"
                        valid_next_date = True
                        Dim repeat_forwards As Boolean = bo.GetText("repeat_option") = "F"
                        ' This is the first day of the month after the last event, so the
                        ' day-of-month date is always built in the following month, wherever the
                        ' last event fell in its month.
                        Dim end_period As Date = DateAdd(DateInterval.Month, 1, DateSerial(start_date.Year, start_date.Month, 1))
                        next_date = ScheduleEntity.BuildMonthDate(end_period.Year, end_period.Month, repeat_ref, repeat_forwards)
                End Select

            ElseIf more_repetitions Then

                valid_next_date = True
                ' The schedule start is used as is, unless the repeat type is DOM.
                next_date = start

                If bo.GetText("repeat_type") = "DOM" Then
                    Dim repeat_forwards As Boolean = bo.GetText("repeat_option") = "F"
                    Dim repeat_ref As String = bo.GetText("repeat_ref")
                    next_date = ScheduleEntity.BuildMonthDate(next_date.Year, next_date.Month, repeat_ref, repeat_forwards)
                    'Ensure that next date is greater than current date
                    If next_date < start Then
                        ' The following month is used, so the result is not earlier than the
                        ' schedule start.
                        Dim last_range_end_period As Date = DateAdd(DateInterval.Month, 1, DateSerial(next_date.Year, next_date.Month, 1))
                        next_date = ScheduleEntity.BuildMonthDate(last_range_end_period.Year, last_range_end_period.Month, repeat_ref, repeat_forwards)
                    End If
                End If

            End If

            schedule_range_end_date = bo.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "end_date"))

            ' An end date earlier than the next date stops the schedule. An end date equal to the
            ' next date still allows it.
            If TypeOf schedule_range_end_date Is Date AndAlso CDate(schedule_range_end_date) < next_date Then
                valid_next_date = False
            End If

            If valid_next_date Then

                bo.SetValue("next_event_date", next_date)

                Dim reminder_type As String = bo.GetText("reminder_type")

                ' Only reminder types E and R get a reminder date. An advance of 7 puts the
                ' reminder 7 days before the next event, and a non-numeric advance puts it on the
                ' event date itself.
                If reminder_type = "E" Or reminder_type = "R" Then
                    Dim reminder_advance_by As Object = bo.GetRawValue("reminder_advance")
                    Dim reminder_schedule As Date
                    If IsNumeric(reminder_advance_by) Then
                        reminder_schedule = DateAdd(DateInterval.Day, -CInt(reminder_advance_by), next_date)
                    Else
                        reminder_schedule = next_date
                    End If
                    bo.SetValue("next_reminder_date", reminder_schedule)
                Else
                    bo.SetValue("next_reminder_date", Nothing)
                End If
            Else
                ' With no valid next date, both dates are cleared together.
                bo.SetValue("next_event_date", Nothing)
                bo.SetValue("next_reminder_date", Nothing)
            End If

        End If
        ' pass is never set to False; the rule's effect is only the dates written above.
        Return pass
    End Function
End Class
