' Decides whether a contract may be removed by counting workflow events recorded against schedules
' attached to it. One count query runs on the caller's connection and transaction. A zero count
' allows removal; otherwise a violation is added to the supplied collection.
Imports System.Text

'*******************************************
' ContractDeletionRule
'*******************************************
Friend NotInheritable Class ContractDeletionRule
  Inherits ValidationRuleBase

  Protected SourceNamespace As String
  Protected SourceReference As String
  Protected ContractTable As String
  Protected ContractKey As String

  Public Sub New(ByVal tab As DataNode)
    MyBase.New(tab)
  End Sub

  ''' <summary>
  ''' Returns True only when the count row is read and holds zero. Because result starts False, a
  ''' query that returns no row also refuses removal.
  ''' </summary>
  Public Overrides Function ValidateRemoval(ByVal tab As DataNode, ByVal w As ItemCollection, ByVal oConn As OleDb.OleDbConnection, ByVal oTran As OleDb.OleDbTransaction) As Boolean
    Dim result As Boolean = False
    Dim sql As New StringBuilder(500)
    sql.Append("SELECT COUNT(*) FROM WF_sched_event, WF_schedule ")
    sql.Append(" WHERE WF_sched_event.sched_id = WF_schedule.sched_id ")
    ' Schedules are matched by the hash-qualified contract_id namespace together with the contract
    ' id read from tab, so only this contract's schedules are counted.
    sql.Append(" AND WF_schedule.source_ns = '" & DataNode.QualifyWithHash("cm_contract", "contract_id") & "'")
    sql.Append(" AND WF_schedule.source_ref = " & CInt(tab.GetItemValue(DataNode.QualifyWithHash("cm_contract", "contract_id")))).ToString()
    ' Events under schedules of type 1 are not counted, so they never block deletion.
    sql.Append(" AND WF_schedule.sched_type_id <> 1")
    Dim oCmd As New OleDb.OleDbCommand
    oCmd.CommandText = sql.ToString()
    ' The command joins the caller's transaction so that the count sees changes already made
    ' within the same removal.
    oCmd.Transaction = oTran
    oCmd.Connection = oConn
    Dim oReader As OleDb.OleDbDataReader = oCmd.ExecuteReader()
    If oReader.Read AndAlso CInt(oReader.GetValue(0)) = 0 Then
      result = True
    End If
    oReader.Close()
    If Not result Then
      AddViolation(w)
    End If
    Return result
  End Function

  Public Overrides Function GetRuleName() As String
    Return "This contract may not be deleted because it has an event history"
  End Function

End Class
