''' <summary>
''' Represents one row of cm_contract_type_sched, identified by the path parts contract_type_id and
''' sched_type_id, with no path segments of its own. The constructor without a reader marks the row
''' as new. The one with a reader marks it Loaded before LoadFromReader fills it. On initialization
''' it adds a UniqueKeyAllocator linking the contract_type_id columns of cm_contract_type and
''' cm_contract_type_sched. When added, it registers a status loader, a selection option field and a
''' schedule-type name lookup on sched_type_id. Its source tag is the decoded sched_type_id.
''' </summary>
Friend Class ContractTypeSchedule
    Inherits DataNode

    Public Sub New(ByVal vConnection As DbConnectionSettings)
        MyBase.New(vConnection)
        Me.State = RecordState.NewRecord
    End Sub

    Public Sub New(ByVal vConnection As DbConnectionSettings, ByVal rsBO As System.Data.IDataReader)
        MyBase.New(vConnection)
        Me.State = RecordState.Loaded
        Me.LoadFromReader(rsBO)
    End Sub

    Protected Overrides Function GetItemName() As String
        Return "cm_contract_type_sched"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return Me.GetDecodedString("sched_type_id")
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim vParts(1) As String
        vParts(0) = "contract_type_id"
        vParts(1) = "sched_type_id"
        Return vParts
    End Function

    Public Overrides Function GetPathSegments() As String()
        Dim vParts(-1) As String
        Return vParts
    End Function

    Public Overrides Sub OnInitialized()
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract_type", "contract_type_id"), DataNode.QualifyWithHash("cm_contract_type_sched", "contract_type_id")))
    End Sub

    Public Overrides Sub OnItemAdded()
        Me.RegisterDefinition(New ContractTypeStatusLoader(Me.GetItemName()))
        Me.RegisterDefinition(New SelectionOptionField(Me.GetItemName()))
        Me.RegisterDefinition(New ScheduleTypeNameLookup(Me.GetItemName(), "sched_type_id"))
    End Sub

    Public Overrides Function GetKind() As String
        Return "Contract Type Schedule"
    End Function

End Class
