''' <summary>
''' List of contract roles from the cm_contract_role table.
''' </summary>
Friend NotInheritable Class ContractRoleCollection
    Inherits EntityList

    ''' <summary>
    ''' Qualified column name that GetListKeyNamespace returns. It is copied into the RoleTypeColumn
    ''' of every record this list creates and into every list that CreateInstance makes.
    ''' </summary>
    Public KeyColumn As String

#Region "Constructors"
    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String)
        MyBase.New(oclConnection, strListName, "cm_contract_role", "contract_id", LoadMode.Immediate, "role_type_id", LoadMode.Immediate)
        KeyColumn = DataNode.QualifyWithHash("cm_contract_role", "role_type_id")
        ' This second assignment overwrites the first, so lists built by this constructor are
        ' keyed on contract_id rather than role_type_id.
        KeyColumn = DataNode.QualifyWithHash("cm_contract_role", "contract_id")
    End Sub

    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String, ByVal intContractId As Integer)
        MyBase.New(oclConnection, strListName, "cm_contract_role", "contract_id", LoadMode.Immediate, "role_type_id", LoadMode.Immediate)
        KeyColumn = DataNode.QualifyWithHash("cm_contract_role", "role_type_id")
        ' Restricts the list to one contract while keeping role_type_id as the key. Each role in
        ' the contract is therefore found by its role type.
        _queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", intContractId))
    End Sub

    ''' <summary>
    ''' Adds each filter only when the node holds that value. A node with neither contract_id nor
    ''' contract_type_id leaves the query unfiltered.
    ''' </summary>
    Public Sub New(ByVal oclConnection As DbConnectionSettings, ByVal strListName As String, ByVal objNode As DataNode)
        MyBase.New(oclConnection, strListName, "cm_contract_role", "contract_id", LoadMode.Immediate, "role_type_id", LoadMode.Immediate)
        KeyColumn = DataNode.QualifyWithHash("cm_contract_role", "role_type_id")
        If objNode.HasNamedValue("contract_id") Then
            _queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", CInt(objNode.GetRawValue("contract_id"))))
        End If
        If objNode.HasNamedValue("contract_type_id") Then
            ' The contract type is applied through FilterByContractType, which sets a virtual
            ' column value instead of adding a query condition.
            FilterByContractType(CInt(objNode.GetRawValue("contract_type_id")))
        End If
    End Sub
#End Region

#Region "Methods"
    Public Sub FilterByRecord(ByVal objSearch As ContractSearch)
        ' Limits the roles to the contracts matched by the search, through a sub-query join from
        ' contract_id to cm_contract.contract_id.
        _queryBuilder.AddSubQueryJoin(objSearch, "contract_id", CompareOperator.Equals, "cm_contract", "contract_id")
    End Sub

    Public Sub FilterByRoleNamespace(ByVal strRoleNamespace As String)
        ' Each Filter method adds one more condition to the same query builder, so calls combine
        ' with the constructor's conditions.
        _queryBuilder.AddCondition("role_ns", CompareOperator.Equals, New TextProperty("dummy", strRoleNamespace))
    End Sub

    Public Sub FilterByRoleType(ByVal intRoleType As Integer)
        _queryBuilder.AddCondition("role_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", intRoleType))
    End Sub

    Public Sub FilterByContractType(ByVal intContractType As Integer)
        SetColumnValue(DataNode.QualifyVirtual("cm_contract_role", "contract_type_id"), intContractType)
    End Sub
#End Region

#Region "EntityList methods"
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        ' Every new or loaded record gets this list's key column as its role type column, so the
        ' records are keyed the same way as the list.
        Dim objRole As New ContractRoleRecord(_database)
        objRole.RoleTypeColumn = GetListKeyNamespace()
        Return objRole
    End Function

    Protected Overrides Function CreateEntity(ByVal dtr As System.Data.IDataReader) As DataFieldBase
        Dim objRole As New ContractRoleRecord(_database, dtr)
        objRole.RoleTypeColumn = GetListKeyNamespace()
        Return objRole
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The two-argument constructor sets KeyColumn to contract_id, so the clone is reset to
        ' this list's current key straight afterwards. The clone gets no query conditions from
        ' this list.
        Dim lstRoles As New ContractRoleCollection(_database, _xmlNamespace)
        lstRoles.KeyColumn = GetListKeyNamespace()
        Return lstRoles
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return KeyColumn
    End Function
#End Region
End Class
