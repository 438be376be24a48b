''' <summary>
''' Represents one wf_sched_type row. New records start with a preset bus_unit_id and NewRecord
''' state, while the reader constructor loads an existing row in DataBase state. OnInitialized
''' attaches field rules and a business-unit relation, plus removal guards that refuse deletion
''' while dependent data exists. OnItemAdded registers a display field for the business unit.
''' </summary>
Friend NotInheritable Class ScheduleType
    Inherits DataNode


    Public Sub New(ByVal connection As DbConnectionSettings)
        MyBase.New(connection)

        SetValue("bus_unit_id", 7)
        State = RecordState.NewRecord

    End Sub
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal reader As System.Data.IDataReader)
        MyBase.New(connection)
        State = RecordState.DataBase
        LoadFromReader(reader)

    End Sub
    Public Overrides Function GetKind() As String
        Return "Schedule Type"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "wf_sched_type"
    End Function
    Public Overrides Function GetSourceTag() As String
        Return GetText("sched_type_title")

    End Function

    ''' <summary>
    ''' The record is addressed by sched_type_id alone, with no parent segments.
    ''' </summary>
    Public Overrides Function GetPathParts() As String()
        Dim parts(0) As String
        parts(0) = "sched_type_id"
        Return parts
    End Function
    Public Overrides Function GetPathSegments() As String()
        Dim segments(-1) As String
        Return segments
    End Function
    Public Overrides Sub OnFlagProcessed(ByVal value As String)

    End Sub
    Public Overrides Sub OnInitialized()

        AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("wf_sched_type", "sched_type_id")))

        ' simple_date must be present and must pass the yes/no check.
        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_sched_type", "simple_date")))

        AddListEntry(New YesNoValidator(Me, DataNode.QualifyWithHash("wf_sched_type", "simple_date")))
        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_sched_type", "sched_type_title")))
        ' The title is required and must be unique across schedule types.
        Dim uniqueTitle As New UniqueValueValidator(Me, New String() {DataNode.QualifyWithHash("wf_sched_type", "sched_type_title")})
        AddListEntry(uniqueTitle)
        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))

        ' bus_unit_id must match a sec_group_id whose sec_group row has is_bus_unit = Y.
        Dim groupRelation As New ConditionalRelation(Me, "sec_group")
        groupRelation.AddUniqueField(GetQualifiedName("bus_unit_id"), DataNode.QualifyWithHash("sec_group", "sec_group_id"))
        groupRelation.AddOperatorRule(DataNode.QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        AddListEntry(groupRelation)


        ' Removal is refused while any wf_schedule row carries this sched_type_id. The message has
        ' no placeholder, so GetRuleName returns it unchanged.
        AddSourceEntry(New DependentRecordRule(Me, "sched_type_id", "wf_schedule", "sched_type_id", "This schedule type may not be deleted as there are schedules which require it"))

        AddSourceEntry(New StartDateDeleteRule(Me))
        AddSourceEntry(New ScheduleTypeDeleteRule(Me))

    End Sub

    Public Overrides Sub OnItemAdded()
        RegisterDefinition(New SecGroupNameField(DataNode.QualifyWithHash("wf_sched_type", "bus_unit_id")))

    End Sub

    Public Overrides Function GetSourceName() As String
        Return GetText("sched_type_descr")
    End Function



End Class
