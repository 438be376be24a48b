''' <summary>
''' A ScheduleRecord keyed on the qualified cm_contract contract_id whose records are
''' ContractTypeScheduleRecord objects, either new or read from a data reader. Before it is
''' returned, each created record registers itself as its own child under the qualified wf_schedule
''' sched_id key.
''' </summary>
Friend NotInheritable Class ContractCollection
    Inherits ScheduleRecord

    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aDR As IDataReader)
        MyBase.New(aConnection, DataNode.QualifyWithHash("cm_contract", "contract_id"), aDR)
    End Sub

    Public Sub New(ByVal aConnection As DbConnectionSettings)
        MyBase.New(aConnection, DataNode.QualifyWithHash("cm_contract", "contract_id"))
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Dim lRecord As DataNode

        lRecord = New ContractTypeScheduleRecord(Me.Connection)
        Dim lKey As String = DataNode.QualifyWithHash("wf_schedule", "sched_id")
        lRecord.RegisterChild(lKey, lRecord)
        Return lRecord
    End Function

    Protected Overrides Function CreateRecord(ByVal aDR As IDataReader) As DataNode

        Dim lRecord As DataNode

        lRecord = New ContractTypeScheduleRecord(Me.Connection, aDR)
        ' Does the same self-registration as CreateEmptyRecord, so loaded and new records have the
        ' same child layout.
        lRecord.RegisterChild(DataNode.QualifyWithHash("wf_schedule", "sched_id"), lRecord)
        Return lRecord
    End Function
End Class
