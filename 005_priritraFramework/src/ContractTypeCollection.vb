''' <summary>
''' List of contract types from the cm_contract_type table.
''' </summary>
Friend NotInheritable Class ContractTypeCollection
    Inherits EntityList

#Region "Constructors"
    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String)
        MyBase.New(oclConnection, strListName, "cm_contract_type", "contr_type_descr", LoadMode.Immediate)
        ApplyDefaults()
    End Sub

    ''' <summary>
    ''' Create a list of contract types restricted to some business units.
    ''' </summary>
    ''' <param name="lstBusUnits">The business units to restrict the list to.</param>
    ''' <param name="fUseSelection">True to use the contract type business unit selections.</param>
    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String, _
                   ByVal lstBusUnits As EntityList, ByVal fUseSelection As Boolean)
        ' Three paths restrict by business unit. With fUseSelection and at least one unit, an
        ' EXISTS sub-query is used. With fUseSelection and no units, a condition on
        ' contract_text_id is used. Without fUseSelection, an IN clause on the type's own
        ' bus_unit_id is used.
        MyBase.New(oclConnection, strListName, "cm_contract_type", "contr_type_descr", LoadMode.Immediate)
        Dim intCount As Integer
        Dim objItem As DataFieldBase
        Dim sbSql As System.Text.StringBuilder
        If fUseSelection Then
            If lstBusUnits.Count > 0 Then
                sbSql = New System.Text.StringBuilder(100)
                ' The sub-query keeps a contract type only if cm_contract_type_bu links it to one
                ' of the given units with selectionoption 'U'. Units with sec_group_id 4 and 7
                ' produce "bus_unit_id in (4,7) AND ... = 'U'".
                sbSql.Append("SELECT 1 FROM cm_contract_type_bu WHERE cm_contract_type_bu.contract_type_id = cm_contract_type.contract_type_id AND cm_contract_type_bu.bus_unit_id in (")
                intCount = 0
                For Each objItem In lstBusUnits
                    intCount += 1
                    ' intCount puts a comma before the second and later ids only, so the list has
                    ' no leading or trailing comma.
                    If intCount > 1 Then
                        sbSql.Append(",")
                    End If
                    ' Each unit's sec_group_id is written into the SQL text as it stands, not as a
                    ' parameter.
                    sbSql.Append(objItem.GetRecord().GetRawValue("sec_group_id").ToString())
                Next
                sbSql.Append(") AND cm_contract_type_bu.selectionoption = 'U'")
                _queryBuilder.AddExists(sbSql.ToString())
            Else
                ' With no units, this branch avoids writing an empty "in ()" list. It adds a
                ' condition that contract_text_id equals -1 instead.
                _queryBuilder.AddCondition("contract_text_id", CompareOperator.Equals, New XmlFieldValue("dummy", -1))
            End If
        Else
            ' FilterByBusUnits adds this same IN clause, so calling it after this constructor adds
            ' a second, identical restriction.
            _queryBuilder.AppendInClause("bus_unit_id", lstBusUnits)
        End If
        ApplyDefaults()
    End Sub

    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String, ByVal intContractTypeId As Integer)
        MyBase.New(oclConnection, strListName, "cm_contract_type", "contr_type_descr", LoadMode.Immediate)
        _queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", intContractTypeId))
        ApplyDefaults()
    End Sub
#End Region

#Region "Methods"
    Public Sub ExcludeSystemTypes()
        ' Keeps only contract type ids of 1000 or more. For example, id 999 is dropped and id 1000
        ' is kept.
        _queryBuilder.AddCondition("contract_type_id", CompareOperator.GreaterThanOrEqualTo, New XmlFieldValue("dummy", 1000))
    End Sub

    Private Sub ApplyDefaults()
    End Sub

    Public Sub FilterByBusUnits(ByVal lstBusUnits As EntityList)
        _queryBuilder.AppendInClause("bus_unit_id", lstBusUnits)
    End Sub
#End Region

#Region "EntityList methods"
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ContractTypeRecord(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal dtr As System.Data.IDataReader) As DataFieldBase
        Return New ContractTypeRecord(_database, dtr)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The clone comes from the two-argument constructor, so it carries none of this list's
        ' business-unit or id filters.
        Return New ContractTypeCollection(_database, _xmlNamespace)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("cm_contract_type", "contract_type_id")
    End Function
#End Region
End Class
