''' <summary>
''' Lists schedule types from wf_sched_type, titled by sched_type_title. Filter methods narrow the
''' list, and each appends conditions to the shared query builder. One constructor limits ids to
''' those of a parent searcher. The other methods add a simple-date check, a business-unit group or
''' a security check. CreateInstance copies only the database and namespace, not any added filters.
''' </summary>
Friend NotInheritable Class ScheduleType2
    Inherits EntityList

    Public Sub New(ByVal database As DbConnectionSettings, ByVal strLabel As String)
        MyBase.New(database, strLabel, "wf_sched_type", "sched_type_title", LoadMode.Normal)
    End Sub

    Public Sub New(ByVal database As DbConnectionSettings, ByVal strLabel As String, ByVal ssParentScheduleTypeSearcher As EntityList)
        MyBase.New(database, strLabel, "wf_sched_type", "sched_type_title", LoadMode.Normal)
        ' Restricts sched_type_id to the ids the parent searcher yields.
        Me._queryBuilder.AppendInClause("sched_type_id", ssParentScheduleTypeSearcher)
    End Sub

    Public Sub AddSimpleDateFilter()
        ' Keeps only types whose simple_date is "N".
        Me._queryBuilder.AddCondition("simple_date", CompareOperator.Equals, New TextProperty("dummy", "N"))
    End Sub

    Public Sub AddBusUnitFilter(ByVal ssBusUnitSearcher As EntityList)
        ' The IN clause and the two fixed type ids 1 and 2 are bracketed together; how the builder
        ' joins terms inside the group decides the result.
        Me._queryBuilder.BeginGroup()

        Me._queryBuilder.AppendInClause("bus_unit_id", ssBusUnitSearcher)
        Me._queryBuilder.AddCondition("sched_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", 1))
        Me._queryBuilder.AddCondition("sched_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", 2))
        Me._queryBuilder.EndGroup()
    End Sub

    Public Sub AddSchedTypeFilter(ByVal intSimpleType As Integer)
        Me._queryBuilder.AddCondition("sched_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", intSimpleType))
    End Sub

    Public Sub ApplyBusUnitSecurity(ByVal ssParentSecurityGroupSearcher As EntityList, ByVal smUserSecurity As UserRecord2)
        Dim strCriteria As String = ""
        For Each rec As DataFieldBase In ssParentSecurityGroupSearcher
            Dim secGroupId As Integer

            ' Each parent row contributes its sec_group_id when present, otherwise its
            ' bus_unit_id.
            If rec.GetRecord().HasNamedValue("sec_group_id") Then
                secGroupId = CInt(rec.GetRecord().GetRawValue("sec_group_id"))
            Else
                secGroupId = CInt(rec.GetRecord().GetRawValue("bus_unit_id"))
            End If

            ' Ids are joined with commas, so rows with 3 then 8 give "3,8" and "IN (3,8)" below.
            If strCriteria = "" Then
                strCriteria = secGroupId.ToString
            Else
                strCriteria = strCriteria + "," + secGroupId.ToString
            End If
        Next

        ' An empty parent gives bus_unit_id = -1 rather than an empty IN list, which would not be
        ' valid SQL.
        If strCriteria = "" Then
            strCriteria = "CM_contract.bus_unit_id = -1"
        Else
            strCriteria = "CM_contract.bus_unit_id IN (" + strCriteria + ")"
        End If

        ' The EXISTS subquery matches types that have a schedule on a contract in those units. It
        ' links schedules to contracts through source_ref and the qualified contract_id namespace,
        ' and correlates on WF_sched_type.sched_type_id.
        Dim sql As String = "SELECT 1 FROM CM_contract, WF_schedule WHERE " & strCriteria & " AND CM_contract.contract_id = WF_schedule.source_ref AND WF_schedule.source_ns = '" & DataNode.QualifyWithHash("cm_contract", "contract_id") & "' AND WF_Schedule.sched_type_id = WF_sched_type.sched_type_id"
        Me._queryBuilder.AddExists(sql)

    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ScheduleTypeRecord(Me._database)
    End Function

    Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
        Return New ScheduleTypeRecord(Me._database, dataReader)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New ScheduleType2(Me._database, Me._xmlNamespace)
    End Function

    ''' <summary>
    ''' Retrieves the key namespace for this list
    ''' </summary>
    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("wf_sched_type", "sched_type_id")
    End Function

End Class
