''' <summary>
''' SchedType Configuration object (cmcontractTypeSched)
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ContractTypeScheduleList
    Inherits EntityList

    Sub New(ByVal database As DbConnectionSettings, ByVal listName As String)
        ' Rows are ordered by sortingOrder. selectionOption is set to "N", the value that keeps a
        ' type out of the optional-date selection.
        MyBase.New(database, listName, "cm_contract_type_sched", "sortingOrder", LoadMode.Default)
        Me.SetColumnValue(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption"), "N")
    End Sub

    ''' <summary>
    ''' used to create a new object
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(ByVal database As DbConnectionSettings, ByVal listName As String, ByVal contractTypeId As Integer)
        MyBase.New(database, listName, "cm_contract_type_sched", "sortingOrder", LoadMode.Default)
        ' Restricts rows to the given contract type.
        Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))
        Me.SetColumnValue(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption"), "N")
    End Sub

    ''' <summary>
    ''' Adds the same contract-type condition as the three-argument constructor.
    ''' </summary>
    Public Sub AddContractTypeFilter(ByVal contractTypeId As Integer)
        Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))
    End Sub

    Public Sub AddContractFilter(ByVal contractId As Integer)
        ' Matches rows whose contract_type_id equals that of the CM_Contract row with this
        ' contract_id.
        Me._queryBuilder.AddExistsCondition("CM_Contract", "contract_type_id", "contract_type_id", "contract_id", CompareOperator.Equals, New XmlFieldValue("contractId", contractId))
    End Sub

    Public Sub AddSchedTypeFilter(ByVal schedTypeId As Integer)
        ' Restricts rows to one schedule type id.
        Me._queryBuilder.AddCondition("sched_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", schedTypeId))
    End Sub

    ''' <summary>
    ''' Returns an instance of the module.cm_contract_type_sched class.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ContractTypeScheduleRecord2(Me._database)
    End Function

    ''' <summary>
    ''' Returns a reference to the cm_contract_type_sched.
    ''' </summary>
    ''' <param name="dar">An open data reader.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function CreateEntity(ByVal dar As IDataReader) As DataFieldBase
        Return New ContractTypeScheduleRecord2(Me._database, dar)
    End Function

    ''' <summary>
    ''' Creates an instance of the cm_contract_type_sched sub collection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function CreateInstance() As EntityList
        ' The copy uses the two-argument constructor, so it carries none of the filter conditions
        ' added to this list.
        Return New ContractTypeScheduleList(Me._database, Me._xmlNamespace)
    End Function

    ''' <summary>
    ''' Returns the name id for the object type - in this case cm_contract_type_sched.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetListKeyNamespace() As String
        ' The list is keyed by sched_type_id, so GetByKey and ContainsKey callers pass schedule
        ' type ids.
        Return DataNode.QualifyWithHash("cm_contract_type_sched", "sched_type_id")
    End Function


End Class
