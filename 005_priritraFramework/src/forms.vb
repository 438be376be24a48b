' Two rules that guard a contract type's master_contract and sub_contract settings against
' contracts of that type already in use. Each rule registers its column in Values. Its CanDelete
' runs a ContractSearch on the type, returns False when any contract is found, and records an
' entry through AddEntry. SubContractUsageRule keeps the message of the check that failed for
' GetDeleteMessage.
Imports System.Data.OleDb

Friend NotInheritable Class MasterContractUsageRule
    Inherits SqlEntityBase

    Public Sub New(ByVal record As DataNode)
        MyBase.New(record)
        ' A list with one entry naming the watched column.
        Values = New ArrayList(1)
        Values.Add(record.GetQualifiedName("master_contract"))
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Dim message As String = "This contract type has been used as a master contract and must remain available as a master contract"
        Return message
    End Function

    Public Overrides Function CanDelete(ByVal record As DataNode, ByVal items As ItemCollection, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean
        Dim ruleResult As Boolean = True
        'Check master contract = 'N' ie not allowable as a master contract
        Dim ctAsMasterStatus As Boolean = (record.GetText("master_contract") = "N")
        If ctAsMasterStatus And record.HasNamedValue("contract_type_id") Then
            Dim mfrecs As New ContractSearch(0, record.Owner, EntityList.QualifyListName("Contracts"))
            mfrecs.FilterContractTypeId(record.FindIntValue().Value)
            mfrecs.RequireSubContracts()
            mfrecs._isDeferred = True
            mfrecs.Load()
            ' A single contract found by the search is enough to reject.
            If mfrecs.Count > 0 Then
                ruleResult = False
            End If
        End If
        ' An entry is added only on failure, so items collects violations alone.
        If Not ruleResult Then
            AddEntry(items)
        End If
        Return ruleResult
    End Function

End Class

Friend NotInheritable Class SubContractUsageRule
    Inherits SqlEntityBase

    ''' <summary>
    ''' Set only when a check fails; until then GetDeleteMessage returns "".
    ''' </summary>
    Private _message As String = ""

    Public Sub New(ByVal record As DataNode)
        MyBase.New(record)
        Values = New ArrayList(1)
        Values.Add(record.GetQualifiedName("sub_contract"))
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return _message
    End Function

    Public Overrides Function CanDelete(ByVal record As DataNode, ByVal items As ItemCollection, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean
        Dim ruleResult As Boolean = True
        'Check sub contract = 'N' ie not allowable as a child contract
        Dim ctAsChildStatus As Boolean = (record.GetText("sub_contract") = "N")
        If ctAsChildStatus And record.HasNamedValue("contract_type_id") Then
            Dim mfrecs As New ContractSearch(0, record.Owner, EntityList.QualifyListName("Contracts"))
            mfrecs.FilterContractTypeId(record.FindIntValue().Value)
            mfrecs.ExcludeMasterContractColumn()
            mfrecs._isDeferred = True
            mfrecs.Load()
            If mfrecs.Count > 0 Then
                ruleResult = False
                _message = "This contract type has been used as a child contract and must remain available as a child contract"
            End If
        ElseIf record.GetText("sub_contract") = "M" And record.HasNamedValue("contract_type_id") Then
            Dim orphans As New ContractSearch(0, record.Owner, EntityList.QualifyListName("Contracts"))
            orphans.FilterContractTypeId(record.FindIntValue().Value)
            orphans.IncludeMasterContractColumn()
            orphans._isDeferred = True
            orphans.Load()
            If orphans.Count > 0 Then
                ruleResult = False
                _message = "Some contracts of this type do not have master contracts. The child requirement can't be changed to mandatory."
            End If
        End If
        If Not ruleResult Then
            AddEntry(items)
        End If
        Return ruleResult
    End Function
End Class
