' Wraps one wf_schedule row as a field whose record is a ScheduleEntity, created either empty or
' from a data reader. A non-empty namespace is kept in SourceNamespace and written to the record's
' source_ns value. Each record registers itself under its qualified sched_id name. The key name
' depends on ScheduleKind: sched_type_id for work-type schedules, sched_id for any other mode.
Imports System
Imports System.Data
Imports System.Data.OleDb

Friend Class ScheduleRecord
    Inherits DataFieldBase
    Public SourceNamespace As String
    ''' <summary>
    ''' Defaults to work-type mode, so GetKeyName returns sched_type_id unless this is changed.
    ''' </summary>
    Public ScheduleKind As WorkflowSchedule.ScheduleMode = WorkflowSchedule.ScheduleMode.sm_WorkTypes
    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal pNamespaceName As String, ByVal co As IDataReader)
        MyBase.New(pMeta, "wf_schedule", co)
        If pNamespaceName <> "" Then
            SourceNamespace = pNamespaceName
            GetRecord().SetValue("source_ns", SourceNamespace)
        End If
    End Sub

    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal pNamespaceName As String)
        MyBase.New(pMeta, "wf_schedule")
        If pNamespaceName <> "" Then
            SourceNamespace = pNamespaceName
            GetRecord().SetValue("source_ns", SourceNamespace)
        End If
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Dim node As DataNode = New ScheduleEntity(Connection, SourceNamespace)
        node.RegisterChild(DataNode.QualifyWithHash("wf_schedule", "sched_id"), node)
        Return node
    End Function

    Protected Overrides Function CreateRecord(ByVal ds As IDataReader) As DataNode
        Dim node As DataNode = New ScheduleEntity(Connection, ds)
        node.RegisterChild(DataNode.QualifyWithHash("wf_schedule", "sched_id"), node)
        Return node
    End Function

    Public Overrides Function GetKeyName() As String
        If ScheduleKind = WorkflowSchedule.ScheduleMode.sm_WorkTypes Then
            Return DataNode.QualifyWithHash("wf_schedule", "sched_type_id")
        Else
            Return DataNode.QualifyWithHash("wf_schedule", "sched_id")
        End If
    End Function

End Class
