''' <summary>
''' A schedule record for a contract that derives three virtual wf_schedule values (mandatory,
''' monitor_mand and sort_order) from the matching contract-type schedule setting. Both constructors
''' register these names as flags, and OnFlagProcessed adds each value through GetSchedule.
''' GetSchedule loads the setting once and caches it. It filters by contract_type_id when present,
''' otherwise by source_ref as the contract, and in both cases by sched_type_id. A selectionOption
''' of "R" or "RR" gives mandatory "Y", only "RR" gives monitor_mand "Y", and sort_order is added
''' only if sortingOrder exists. FindRoleSchedules walks from a role up to its contract and returns
''' the matching schedules, or an empty list when a link is missing.
''' </summary>
Friend NotInheritable Class ContractTypeScheduleRecord
    Inherits ScheduleEntity

    Private _schedule As ContractTypeSchedule = Nothing

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings, DataNode.QualifyWithHash("cm_contract", "contract_id"))
        RegisterFlags()
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(settings, reader)
        RegisterFlags()
    End Sub

    Private Sub RegisterFlags()
        FlagName(DataNode.QualifyVirtual("wf_schedule", "mandatory"))
        FlagName(DataNode.QualifyVirtual("wf_schedule", "monitor_mand"))
        FlagName(DataNode.QualifyVirtual("wf_schedule", "sort_order"))
    End Sub

    Private Function GetSchedule() As ContractTypeSchedule
        If _schedule Is Nothing Then
            Dim schedules As ContractTypeScheduleList = New ContractTypeScheduleList(Owner, EntityList.QualifyListName("ContractTypeSched"))
            If HasValue(DataNode.QualifyVirtual("wf_schedule", "contract_type_id")) Then
                schedules.AddContractTypeFilter(CInt(GetItemValue(DataNode.QualifyVirtual("wf_schedule", "contract_type_id"))))
                schedules.AddSchedTypeFilter(CInt(GetRawValue("sched_type_id")))
                schedules.Load()
                _schedule = CType(schedules.GetByKey(GetRawValue("sched_type_id").ToString()).GetRecord(), ContractTypeSchedule)
            ElseIf HasNamedValue("source_ref") Then
                schedules.AddContractFilter(CInt(GetRawValue("source_ref")))
                schedules.AddSchedTypeFilter(CInt(GetRawValue("sched_type_id")))
                schedules.Load()
                _schedule = CType(schedules.GetByKey(GetRawValue("sched_type_id").ToString()).GetRecord(), ContractTypeSchedule)
            Else
                _schedule = New ContractTypeSchedule(Owner)
            End If
        End If
        Return _schedule
    End Function

    Public Overrides Sub OnFlagProcessed(ByVal flag As String)
        Dim flagName As String = flag
        If flagName = DataNode.QualifyVirtual("wf_schedule", "mandatory") Then
            If GetSchedule().GetText("selectionOption") = "R" Or GetSchedule().GetText("selectionOption") = "RR" Then
                AddChild(New TextProperty(DataNode.QualifyVirtual("wf_schedule", "mandatory"), "Y"))
            Else
                AddChild(New TextProperty(DataNode.QualifyVirtual("wf_schedule", "mandatory"), "N"))
            End If
        ElseIf flagName = DataNode.QualifyVirtual("wf_schedule", "monitor_mand") Then
            If GetSchedule().GetText("selectionOption") = "RR" Then
                AddChild(New TextProperty(DataNode.QualifyVirtual("wf_schedule", "monitor_mand"), "Y"))
            Else
                AddChild(New TextProperty(DataNode.QualifyVirtual("wf_schedule", "monitor_mand"), "N"))
            End If
        ElseIf flagName = DataNode.QualifyVirtual("wf_schedule", "sort_order") AndAlso GetSchedule().HasNamedValue("sortingOrder") Then
            AddChild(New XmlFieldValue(DataNode.QualifyVirtual("wf_schedule", "sort_order"), CInt(GetSchedule().GetRawValue("sortingOrder"))))
        End If
    End Sub

    Public Shared Function FindRoleSchedules(ByVal role As DataNode) As List(Of DataNode)
        Dim result As List(Of DataNode) = New List(Of DataNode)()
        Dim roleField As DataFieldBase = role.Context
        If roleField IsNot Nothing Then
            Dim roleGroup As EntityList = roleField.Group
            Dim schema As EntityField = roleGroup._schema
            If schema IsNot Nothing Then
                Dim contract As DataNode = schema._owner
                If contract IsNot Nothing Then
                    Dim roleTypeId As Integer
                    Dim schedules As EntityList = CType(contract.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
                    roleTypeId = CInt(role.GetRawValue("role_type_id"))
                    For Each schedule As DataFieldBase In schedules
                        If ScheduleEntity.IsMatchingReminder(schedule.GetRecord(), roleTypeId) Then
                            result.Add(schedule.GetRecord())
                        End If
                    Next
                End If
            End If
        End If
        Return result
    End Function
End Class
