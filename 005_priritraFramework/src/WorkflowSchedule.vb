' Builds filtered lists of workflow schedule records. Each constructor adds query conditions for
' one use, such as schedules of one source, schedules due by a date, or a single schedule id. Each
' constructor also sets Mode, which every created ScheduleRecord receives as its ScheduleKind and
' which picks the list's key field. Loaded records that lack start_on_type get default start,
' repeat and end settings. ReorderSchedules works on an already loaded list: it gives each
' schedule an order number above the schedule it starts from and returns a new list sorted by that
' number.
Option Explicit On
Option Strict On

Partial Friend Class WorkflowSchedule
    Inherits EntityList

    Public SourceNamespace As String
    Protected SourceContext As DataNode
    ''' <summary>
    ''' Schedules mode, the default, keys the list by sched_type_id; the Events-mode constructors
    ''' key it by sched_id.
    ''' </summary>
    Public Mode As ScheduleMode = ScheduleMode.Schedules

    Public Sub New(ByVal base As DbConnectionSettings, ByVal BUPName As String, ByVal reportType As String)
        MyBase.New(base, BUPName, "wf_schedule", "sched_id", Nothing)
        Me.SourceNamespace = reportType
    End Sub

    ''' <summary>
    ''' The filter is added only when base2 holds a value under reportType. That value must convert
    ''' to Integer through CInt, and base2 must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal base As DbConnectionSettings, ByVal BUPName As String, ByVal reportType As String, ByVal base2 As DataNode)
        MyBase.New(base, BUPName, "wf_schedule", "sched_id", Nothing)
        Me.SourceNamespace = reportType
        Me.SourceContext = base2
        If Me.SourceContext.HasValue(reportType) Then
            ' Filter on the source context
            Me._queryBuilder.AddCondition("source_ns", CompareOperator.Equals, New TextProperty("dummy", reportType))
            Me._queryBuilder.AddCondition("source_ref", CompareOperator.Equals, New XmlFieldValue("dummy", CInt(Me.SourceContext.FindItem(reportType, False).GetValue())))
        End If
    End Sub

    ''' <summary>
    ''' Selects schedules of one type for one source record, adding three equality conditions to the
    ''' query.
    ''' </summary>
    Public Sub New(ByVal base As DbConnectionSettings, ByVal SourceNS As String, ByVal SourceID As Integer, ByVal ScheduleTypeID As Integer)
        MyBase.New(base, EntityList.QualifyListName("dummy"), "wf_schedule", "sched_id", Nothing)
        Me.SourceNamespace = SourceNS
        Me._queryBuilder.AddCondition("source_ns", CompareOperator.Equals, New TextProperty("dummy", SourceNS))
        Me._queryBuilder.AddCondition("source_ref", CompareOperator.Equals, New XmlFieldValue("dummy", SourceID))
        Me._queryBuilder.AddCondition("sched_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", ScheduleTypeID))

    End Sub

    ''' <summary>
    ''' Loads schedules with status O (O or S with Open_OR_Snoozed) in Events mode. Only a Date
    ''' EarliestEOD uses the range form with KnowledgeDate; any other value compares both dates as
    ''' less than or equal to KnowledgeDate, which must convert to Date.
    ''' </summary>
    Public Sub New(ByVal base As DbConnectionSettings, ByVal BUPName As String, ByVal EarliestEOD As Object, ByVal KnowledgeDate As Object, ByVal AddClosed As ScheduleOption)
        MyBase.New(base, BUPName, "wf_schedule", "sched_id", Nothing)
        Me.Mode = ScheduleMode.Events
        If AddClosed <> ScheduleOption.Open_OR_Snoozed Then Me._queryBuilder.AddCondition("sched_status", CompareOperator.Equals, New TextProperty("dummy", "O"))
        Me._queryBuilder.BeginGroup()

        Dim tmpEventDate As New DateTimeValue("dummy", CDate(KnowledgeDate))

        ' The check is on the runtime type, so a string holding a valid date still takes the
        ' less-than-or-equal branch.
        If TypeOf EarliestEOD Is Date Then
            Dim tmpEarliestEODDate As New DateTimeValue("dummy", CDate(EarliestEOD))

            Me._queryBuilder.AddRangeCondition("next_event_date", tmpEarliestEODDate, tmpEventDate)
            Me._queryBuilder.AddRangeCondition("next_reminder_date", tmpEarliestEODDate, tmpEventDate)
        Else
            Me._queryBuilder.AddCondition("next_event_date", CompareOperator.LessThanOrEqualTo, tmpEventDate)
            Me._queryBuilder.AddCondition("next_reminder_date", CompareOperator.LessThanOrEqualTo, tmpEventDate)
        End If
        Me._queryBuilder.EndGroup()

        If AddClosed = ScheduleOption.Open_OR_Snoozed Then
            Me._queryBuilder.BeginGroup()
            Me._queryBuilder.AddCondition("sched_status", CompareOperator.Equals, New TextProperty("dummy", "O"))
            Me._queryBuilder.AddCondition("sched_status", CompareOperator.Equals, New TextProperty("dummy", "S"))
            Me._queryBuilder.EndGroup()
        End If
    End Sub

    ''' <summary>
    ''' Loads the one schedule with this id in Events mode, so the list is keyed by sched_id.
    ''' </summary>
    Public Sub New(ByVal base As DbConnectionSettings, ByVal BUPName As String, ByVal ScheduleID As Integer)
        MyBase.New(base, BUPName, "wf_schedule", "sched_id", Nothing)
        Me.Mode = ScheduleMode.Events
        Me._queryBuilder.AddCondition("sched_id", CompareOperator.Equals, New XmlFieldValue("dummy", ScheduleID))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Dim ReturnConfig As New ScheduleRecord(Me._database, Me.SourceNamespace)
        ReturnConfig.ScheduleKind = Me.Mode
        Return ReturnConfig
    End Function


    Protected Overrides Function CreateEntity(ByVal dbr As System.Data.IDataReader) As DataFieldBase
        Dim ReturnConfig As New ScheduleRecord(Me._database, Me.SourceNamespace, dbr)
        ReturnConfig.ScheduleKind = Me.Mode
        Return ReturnConfig
    End Function

    ''' <summary>
    ''' The copy gets the database, list name and source namespace but none of this list's
    ''' conditions, and its Mode falls back to Schedules.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New WorkflowSchedule(Me._database, Me._xmlNamespace, Me.SourceNamespace)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        If Me.Mode = ScheduleMode.Schedules Then
            Return DataNode.QualifyWithHash("wf_schedule", "sched_type_id")
        Else
            Return DataNode.QualifyWithHash("wf_schedule", "sched_id")
        End If
    End Function
    Protected Overrides Sub OnEntityLoaded(ByVal tmptc As DataFieldBase)
        ' Only records with no start_on_type value are changed, and all four defaults are set
        ' together.
        If Not tmptc.GetRecord.HasNamedValue("start_on_type") Then
            tmptc.GetRecord.SetValue("start_on_type", "D")
            tmptc.GetRecord.SetValue("repeat_type", "N")
            tmptc.GetRecord.SetValue("repeat_option", "L")
            tmptc.GetRecord.SetValue("end_on_type", "C")
        End If
    End Sub

    ''' <summary>
    ''' Writes two virtual fields on every record of the given list: update_order, starting at 1,
    ''' and update_order_ref. It then raises the orders and returns the records sorted into a new
    ''' list; the source list keeps the values written.
    ''' </summary>
    Public Shared Function ReorderSchedules(ByVal SourceSchedules As EntityList) As EntityList

        Dim OrderField As String = DataNode.QualifyVirtual("wf_schedule", "update_order")
        Dim OrderReferenceField As String = DataNode.QualifyVirtual("wf_schedule", "update_order_ref")
        Dim OrderReference As String = ""

        Dim TargetTC As DataNode = Nothing

        For Each DependentTC As DataFieldBase In SourceSchedules
            DependentTC.GetRecord.SetItemValue(OrderField, 1)
            TargetTC = DependentTC.GetRecord

            Select Case TargetTC.GetRawValue("start_on_type").ToString
                Case "D"
                    OrderReference = "0"
                Case "R", "E"
                    ' start_on_ref is read as a comma list, and only one with exactly five parts
                    ' yields a reference, its second part. So 'a,12,b,c,d' gives 12 and 'a,12'
                    ' gives 0.
                    Dim festr() As String = TargetTC.GetText("start_on_ref").ToString.Split(",".ToCharArray)
                    If festr.Length = 5 Then
                        OrderReference = festr(1)
                    Else
                        OrderReference = "0"
                    End If
            End Select

            TargetTC.SetItemValue(OrderReferenceField, OrderReference)

        Next

        Dim AnotherTime As Boolean = True
        Dim tmp As Integer
        Dim refOrder As Integer

        ' Repeats until nothing changes, raising each order above the one it refers to. If A
        ' refers to B and B to nothing, B stays 1 and A becomes 2. No order rises past the number
        ' of schedules, so a cycle or a self-reference ends the loop there.
        While AnotherTime
            AnotherTime = False
            For Each DependentTC As DataFieldBase In SourceSchedules
                TargetTC = DependentTC.GetRecord
                OrderReference = TargetTC.GetItemValue(OrderReferenceField).ToString
                ' A reference counts only when it is a key of this same list, so a reference to a
                ' schedule outside the list leaves that schedule's order unchanged.
                If SourceSchedules.ContainsKey(OrderReference) Then
                    tmp = CInt(TargetTC.GetItemValue(OrderField))
                    refOrder = CInt(SourceSchedules.GetByKey(OrderReference).GetRecord.GetItemValue(OrderField))
                    ' With three schedules, a reference at order 3 raises nothing, so the largest
                    ' order reached is 3.
                    If refOrder >= tmp And refOrder < SourceSchedules.Count Then
                        AnotherTime = True
                        TargetTC.SetItemValue(OrderField, refOrder + 1)
                    End If
                End If
            Next
        End While

        ' The new list uses the source list's database and the wf_schedule table.
        Dim ReturnCol As New XmlListEntity(SourceSchedules._database, EntityList.QualifyListName("OrderedSchedules"), "wf_schedule")

        For Each GrandparentTC As DataFieldBase In SourceSchedules.GetSortedBy(OrderField, True)
            ReturnCol.AddEntity(GrandparentTC)
        Next
        Return ReturnCol
    End Function

End Class
