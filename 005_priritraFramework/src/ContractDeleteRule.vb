''' <summary>
''' Not allowed to delete contracts with children.
''' </summary>
''' <remarks></remarks>
Friend Class ContractDeleteRule
    Inherits ValidationRuleBase

    Protected _contractTable As String
    Protected _textColumn As String
    Protected _childCountQuery As String
    Protected _deleteMessage As String

    Public Sub New(ByVal a_record As DataNode)
        MyBase.New(a_record)
    End Sub

    ''' <summary>
    ''' Counts CM_contract rows whose master_contract_id equals this record's contract_id, using the
    ''' caller's connection and transaction so the check runs in the same unit of work as the
    ''' removal. Removal is allowed only when the count is zero; a count of 2, for example, leaves
    ''' p_bAllow False, so a violation is added and False is returned.
    ''' </summary>
    Public Overrides Function ValidateRemoval( _
    ByVal requestContract As DataNode, ByVal p_violations As ItemCollection, _
    ByVal pConn As System.Data.OleDb.OleDbConnection, _
    ByVal pTran As System.Data.OleDb.OleDbTransaction) As Boolean

        Dim p_bAllow As Boolean = False
        Dim p_command As Text.StringBuilder = New Text.StringBuilder(500)

        p_command.Append("SELECT COUNT(*) FROM CM_contract ")
        p_command.Append(" WHERE master_contract_id = ?")

        Dim p_oOleDBCommand As New System.Data.OleDb.OleDbCommand

        p_oOleDBCommand.CommandText = p_command.ToString
        p_oOleDBCommand.Transaction = pTran
        p_oOleDBCommand.Connection = pConn
        p_oOleDBCommand.Parameters.AddWithValue("master_contract_id", requestContract.GetRawValue("contract_id"))

        Dim p_oReader As System.Data.OleDb.OleDbDataReader

        p_oReader = p_oOleDBCommand.ExecuteReader
        ' If the query yields no row, p_bAllow stays False and the removal is refused as well.
        If p_oReader.Read Then
            If CInt(p_oReader.GetValue(0)) = 0 Then
                p_bAllow = True
            End If
        End If
        p_oReader.Close()

        If Not p_bAllow Then
            AddViolation(p_violations)
        End If
        Return p_bAllow
    End Function

    Public Overrides Function GetRuleName() As String
        Return "This contract may not be deleted because it has child contracts"
    End Function
End Class
