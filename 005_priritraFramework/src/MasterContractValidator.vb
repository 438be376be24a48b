' Rejects a contract whose master link is invalid. A contract whose SubRequirement is "M" must
' have a master_contract_id, and no contract may name itself as master. On failure the reason is
' kept for GetDeleteMessage and an entry is added to the supplied items.
Imports System.Data.OleDb

Friend NotInheritable Class MasterContractValidator
    Inherits SqlEntityBase
#Region "Private member variables"

    ''' <summary>
    ''' Holds the reason for failure, if the check fails
    ''' </summary>
    Private mstrMessage As String

#End Region
    Public Sub New(ByVal rec As DataNode)
        MyBase.New(rec)
        Me.Values = New ArrayList(1)
        ' The single checked column is master_contract_id, qualified by the record.
        Me.Values.Add(rec.GetQualifiedName("master_contract_id"))
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return mstrMessage
    End Function

    Public Overrides Function CanDelete(ByVal rec As DataNode, ByVal items As ItemCollection, ByVal conn As OleDbConnection, ByVal trans As OleDbTransaction) As Boolean
        Dim blnRequiresMaster As Boolean
        Dim result As Boolean = True
        blnRequiresMaster = rec.GetItemValue(DataNode.QualifyVirtual("CM_contract", "SubRequirement")).ToString() = "M"
        If blnRequiresMaster And Not rec.HasNamedValue("master_contract_id") Then
            Me.mstrMessage = "This contract requires a master"
            result = False
        ElseIf rec.HasNamedValue("contract_id") And rec.HasNamedValue("master_contract_id") AndAlso CInt(rec.GetRawValue("contract_id")) = CInt(rec.GetRawValue("master_contract_id")) Then
            Me.mstrMessage = "You may not select a contract as its own master"
            result = False
        End If
        If Not result Then
            Me.AddEntry(items)
        End If
        Return result

    End Function

End Class
