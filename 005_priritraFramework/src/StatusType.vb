''' <summary>
''' Builds a list query over cm_status_type keyed by status_type_id, producing StatusTypeRecord2
''' entries. Both constructors restrict status_type_id to the range 1 to 3 unless loadAll is True,
''' and the second also matches one given status type id. Each Filter method adds a restriction to
''' the shared query builder: equality on system_code, bus_unit_id membership in a cohort list, or a
''' join with a ContractSearch view scoped to the user's id and business units on its cm_contract
''' status_type_id. CreateInstance makes an unrestricted list with loadAll True.
''' </summary>
Friend Class StatusType
    Inherits EntityList

    Public Sub New(ByVal db As DbConnectionSettings, ByVal p_tableName As String, ByVal loadAll As Boolean)
        MyBase.New(db, p_tableName, "cm_status_type", "status_type_id", LoadMode.Normal)
        If Not loadAll Then
            AddRrecurringSampleLocation()
        End If
    End Sub

    Public Sub New(ByVal db As DbConnectionSettings, ByVal p_tableName As String, ByVal p_statusTypeID As Int32, ByVal loadAll As Boolean)
        MyBase.New(db, p_tableName, "cm_status_type", "status_type_id", LoadMode.Normal)
        _queryBuilder.AddCondition("status_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", p_statusTypeID))
        If Not loadAll Then
            AddRrecurringSampleLocation()
        End If
    End Sub

    Public Sub FilterBySystemCode(ByVal system_code As String)
        _queryBuilder.AddCondition("system_code", CompareOperator.Equals, New TextProperty("dummy", system_code))
    End Sub

    Private Sub AddRrecurringSampleLocation()
        _queryBuilder.AddRangeCondition("status_type_id", _
        New XmlFieldValue("minstatusid", 1), _
        New XmlFieldValue("maxstatusid", 3))
    End Sub

    Public Sub FilterByUser(ByVal p_cohorts As EntityList, ByVal a_user As UserRecord2)
        Dim p_userId As Int32 = Convert.ToInt32(a_user.GetRawValue("user_id"))
        Dim p_view As New ContractSearch(p_userId, _database, EntityList.QualifyListName("ContractFilter"))

        p_view.FilterBusinessUnit(p_cohorts)

        _queryBuilder.AddSubQueryJoin(p_view, "status_type_id", CompareOperator.Equals, "cm_contract", "status_type_id")
    End Sub

    Public Sub FilterByBusinessUnit(ByVal p_cohorts As EntityList)

        _queryBuilder.AppendInClause("bus_unit_id", p_cohorts)

    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New StatusTypeRecord2(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal resultset As System.Data.IDataReader) As DataFieldBase
        Return New StatusTypeRecord2(_database, resultset)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New StatusType(_database, _xmlNamespace, True)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("cm_status_type", "status_type_id")
    End Function

End Class
