''' <summary>
''' Computes a schedule's virtual start_date. A start_on_type of D reads start_on_ref as an
''' eight-digit year, month and day. R or E expects "RELATIVE,number,operator,interval,calendar" and
''' finds that schedule number in the node's EntityList context, or else loads it through
''' WorkflowSchedule. It then shifts that schedule's start date (R) or end date (E) with AddPeriods.
''' If first_event_date is present, it is used when nothing else resolved, and otherwise it replaces
''' any earlier computed date. With no date, the field is the text "Unknown". GetSchedule returns
''' Nothing unless source_ns and source_ref are both non-empty. Every node shares the cache key "X".
''' </summary>
Friend Class ScheduleStartDateField
    Inherits CachedFieldBase

    Public Sub New()
        MyBase.New(DataNode.QualifyVirtual("wf_schedule", "start_date"), False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal aNode As DataNode) As String
        Return "X"
    End Function

    Protected Overrides Function CreateField(ByVal aNode As DataNode) As EntityField
        Dim lResult As EntityField
        Dim lHasValue As Boolean = False
        Dim lDateValue As Date
        Dim lStartType As String
        Dim lStartOn As String
        Dim lReferenceSchedule As DataNode

        lStartType = aNode.GetText("start_on_type")
        If lStartType = "D" Then
            lStartOn = aNode.GetText("start_on_ref")
            If lStartOn.Length = 8 And IsNumeric(lStartOn) Then
                lDateValue = DateSerial(CInt(lStartOn.Substring(0, 4)), CInt(lStartOn.Substring(4, 2)), CInt(lStartOn.Substring(6, 2)))
                lHasValue = True
            End If
        ElseIf lStartType = "R" OrElse lStartType = "E" Then
            Dim lScheduleInfo() As String = aNode.GetText("start_on_ref").ToString.Split(",".ToCharArray())
            Dim lOperator As String
            Dim lNumber As String
            Dim lInterval As String
            Dim lCalendar As String
            If lScheduleInfo.Length = 5 AndAlso lScheduleInfo(0) = "RELATIVE" Then
                lNumber = lScheduleInfo(1)
                lOperator = lScheduleInfo(2)
                lInterval = lScheduleInfo(3)
                lCalendar = lScheduleInfo(4)
                lReferenceSchedule = GetSchedule(aNode, CInt(lNumber))
                If lReferenceSchedule IsNot Nothing Then
                    If lStartType = "R" Then
                        Dim lRefDate As Object = lReferenceSchedule.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "start_date"))
                        If TypeOf lRefDate Is Date Then
                            lDateValue = ScheduleEntity.AddPeriods(CDate(lRefDate), lOperator, CInt(lInterval), lCalendar, False)
                            lHasValue = True
                        End If
                    Else
                        Dim lRefDate As Object = lReferenceSchedule.GetItemValue(DataNode.QualifyVirtual("wf_schedule", "end_date"))
                        If TypeOf lRefDate Is Date Then
                            lDateValue = ScheduleEntity.AddPeriods(CDate(lRefDate), lOperator, CInt(lInterval), lCalendar, False)
                            lHasValue = True
                        End If
                    End If
                End If
            End If
        End If
        Dim lDefaultValue As Date = Date.Today
        Dim lFirstHasValue As Boolean = False
        If aNode.HasNamedValue("first_event_date") Then
            lDefaultValue = CDate(aNode.GetRawValue("first_event_date"))
            lFirstHasValue = True
        End If
        If lFirstHasValue And Not lHasValue Then
            lDateValue = lDefaultValue
            lHasValue = True
        ElseIf lFirstHasValue And lHasValue Then
            If lDefaultValue > lDateValue Then
                lDateValue = lDefaultValue
            End If
        End If

        If lHasValue = True Then
            lResult = New DateTimeValue(FieldName, lDateValue)
        Else
            lResult = New TextProperty(FieldName, "Unknown")
        End If
        Return lResult
    End Function

    Private Function GetSchedule(ByVal aNode As DataNode, ByVal aNumber As Integer) As DataNode
        Dim lSource As String
        Dim lSourceRef As String
        Dim lResult As DataNode = Nothing
        Dim lList As EntityList
        Dim lSchedule As DataFieldBase

        lSource = aNode.GetText("source_ns")
        lSourceRef = aNode.GetText("source_ref")
        If Not lSource = "" And Not lSourceRef = "" Then
            lList = aNode.GetContext(Of EntityList)()
            lSchedule = Nothing
            If lList IsNot Nothing Then
                If lList.ContainsKey(aNumber.ToString) Then
                    lSchedule = lList.GetByKey(aNumber.ToString)
                    lResult = lSchedule.GetRecord()
                End If
            End If
            If lSchedule Is Nothing Then
                lList = New WorkflowSchedule(aNode.Owner, lSource, CInt(lSourceRef), aNumber)
                lList.Load()
                For Each lSchedule In lList
                    lResult = lSchedule.GetRecord()
                    Exit For
                Next
            End If
        End If
        Return lResult
    End Function

End Class
