''' <summary>
''' Shows the earliest next_event_date among the contract's schedules as a date, or the text "None"
''' when no schedule carries one.
''' </summary>
Friend NotInheritable Class ContractScheduleStatus
    Inherits CachedFieldBase

    Protected ReferenceId As Integer

    Public Sub New(ByVal strSchedName As String, ByVal intCurSchedId As Integer)
        MyBase.New(strSchedName, False)
        ReferenceId = intCurSchedId
    End Sub

    Protected Overrides Function GetCacheKey(ByVal eInstRow As DataNode) As String
        Return FieldName
    End Function

    Protected Overrides Function CreateField(ByVal eInstRow As DataNode) As EntityField
        Dim found As Boolean = False
        Dim dNextDate As Date
        If eInstRow.HasNamedValue("contract_id") Then
            If eInstRow.HasValue(EntityList.QualifyListName("ContractSchedules")) Then
                'take the schedule due next and put on calendar
                'We are going to loop thru schedules and use date next flag for event
                Dim cRollup As EntityList = CType(eInstRow.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
                For Each kSched As DataFieldBase In cRollup
                    If kSched.GetRecord().HasNamedValue("next_event_date") Then
                        ' A dated schedule counts only if it is type "E", or type "R" with
                        ' reminder_ref equal to ReferenceId; the earliest such date is kept.
                        Dim date_next As Date = CDate(kSched.GetRecord().GetRawValue("next_event_date"))
                        Dim bMatch As Boolean = (kSched.GetRecord().GetText("reminder_type") = "E")
                        Dim bMatch2 As Boolean = (kSched.GetRecord().GetText("reminder_type") = "R")
                        ' reminder_ref is read only for "R" rows, so other reminder types need
                        ' not carry it.
                        If bMatch2 Then bMatch2 = (CInt(kSched.GetRecord().GetRawValue("reminder_ref")) = ReferenceId)
                        If (bMatch Or bMatch2) AndAlso (Not found OrElse date_next < dNextDate) Then
                            dNextDate = date_next
                            found = True
                        End If
                    End If
                Next
            End If
        End If
        If found Then
            Return New DateTimeValue(FieldName, dNextDate)
        Else
            Return New TextProperty(FieldName, "None")
        End If
    End Function

    Public Overrides Function GetValueText() As String
        Return DateTimeValue.FormatShortDate(CDate(GetValue()))
    End Function
End Class
