' Loads wf_sched_event rows keyed by event_id, either all rows or a subset chosen by a
' constructor. A subset can be one id column matched to a single value or sched_id within a given
' list of schedules. FilterDueReminders adds further conditions to the builder and then loads. The
' overrides turn reader rows into WorkflowScheduleEvent2 entities and create unfiltered copies of
' this list with the same settings.
Partial Friend NotInheritable Class ScheduleEventQuery
    Inherits EntityList

#Region "Constructors"
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal listName As String)
        MyBase.New(settings, listName, "wf_sched_event", "event_id", LoadMode.All)
    End Sub

    ''' <summary>
    ''' filterType selects which column is compared with keyValue: event, process or schedule id.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal listName As String, ByVal keyValue As Integer, ByVal filterType As FilterField)
        MyBase.New(settings, listName, "wf_sched_event", "event_id", LoadMode.Filtered)
        Dim fieldName As String = ""

        ' Work out which field to filter on
        Select Case filterType
            Case FilterField.EventId
                fieldName = "event_id"
            Case FilterField.ProcessId
                fieldName = "process_id"
            Case FilterField.ScheduleId
                fieldName = "sched_id"
        End Select

        ' The value is wrapped in a typed field so the builder can compare it as an integer.
        _queryBuilder.AddCondition(fieldName, CompareOperator.Equals, New XmlFieldValue("dummy", keyValue))
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal listName As String, ByVal schedules As EntityList)
        MyBase.New(settings, listName, "wf_sched_event", "event_id", LoadMode.Filtered)
        ' Restricts sched_id to the wf_schedule sched_id keys of the given schedules list.
        _queryBuilder.AppendInClauseFor("sched_id", DataNode.QualifyWithHash("wf_schedule", "sched_id"), schedules)
    End Sub
#End Region 'Constructors

#Region "Public Interface"
    ''' <summary>
    ''' The conditions are added to any filter set by the constructor, so they narrow it further.
    ''' The two event_type_id conditions sit between BeginGroup and EndGroup so they combine
    ''' separately from the status and date conditions. Calling this twice adds the conditions
    ''' again.
    ''' </summary>
    Public Sub FilterDueReminders(ByVal dueDate As DateTime)
        ' Active reminders only
        _queryBuilder.AddCondition("reminder_status", CompareOperator.Equals, New TextProperty("dummy", "A"))

        ' Of either event type
        _queryBuilder.BeginGroup()
        _queryBuilder.AddCondition("event_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", 2))
        _queryBuilder.AddCondition("event_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", 3))
        ' Reminders due exactly at dueDate are included because the comparison is
        ' less-than-or-equal.
        _queryBuilder.EndGroup()

        ' That are due by the given date
        _queryBuilder.AddCondition("reminder_ack_due", CompareOperator.LessThanOrEqualTo, New DateTimeValue("dummy", dueDate))

        ' Run the load
        Load()
    End Sub
#End Region ' Public Interface

#Region "Overrides"
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New WorkflowScheduleEvent2(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal reader As IDataReader) As DataFieldBase
        Return New WorkflowScheduleEvent2(_database, reader)
    End Function

    ''' <summary>
    ''' Uses the two-argument constructor, so the new instance carries no filter; _xmlNamespace is
    ''' passed as the list name.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New ScheduleEventQuery(_database, _xmlNamespace)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("wf_sched_event", "event_id")
    End Function
#End Region ' Overrides

End Class
