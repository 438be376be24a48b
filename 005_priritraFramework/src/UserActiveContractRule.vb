''' <summary>
''' Decides whether a user may be disabled by counting that user's roles on open contracts.
''' CanDelete counts CM_Contract_Role rows whose role_ns is the qualified sec_user user_id name and
''' whose role_ref is the user's id. Those rows are joined to contracts whose status type has
''' system_code "O". Any count above zero returns False and calls AddEntry on ePageParams.
''' </summary>
Friend NotInheritable Class UserActiveContractRule
    Inherits SqlEntityBase

    Public Sub New(ByVal eCurRow As DataNode)
        MyBase.New(eCurRow)

        Me.Values = New ArrayList
        Me.Values.Add(eCurRow.GetQualifiedName("active"))
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return "This user has a role in an active contract and may not be disabled"
    End Function

    Public Overrides Function CanDelete(ByVal eRow As DataNode, ByVal ePageParams As ItemCollection, ByVal cnDBConnection As System.Data.OleDb.OleDbConnection, ByVal trTransaction As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim blnReturnDefault As Boolean = True
        Dim sBuilder As New System.Text.StringBuilder(500)
        sBuilder.Append("SELECT COUNT(*) FROM CM_Contract_Role, CM_Contract, CM_Status_Type")
        ' Each literal is rendered by BuildValueText of a field object built just for this query.
        sBuilder.Append(" WHERE CM_Contract_Role.role_ns = " & New TextProperty("dummy", DataNode.QualifyWithHash("sec_user", "user_id")).BuildValueText(Nothing))
        sBuilder.Append(" AND CM_Contract_Role.role_ref = " & New XmlFieldValue("dummy", CInt(eRow.GetRawValue("user_id"))).BuildValueText(Nothing))
        sBuilder.Append(" AND CM_Contract_Role.contract_id = CM_Contract.Contract_id ")
        sBuilder.Append(" AND CM_Contract.status_type_id = CM_Status_Type.status_type_id")
        sBuilder.Append(" AND CM_Status_Type.system_code = " & New TextProperty("dummy", "O").BuildValueText(Nothing))

        Dim cmdRole As New System.Data.OleDb.OleDbCommand()
        cmdRole.CommandText = sBuilder.ToString()
        cmdRole.Transaction = trTransaction
        cmdRole.Connection = cnDBConnection

        Dim dr As System.Data.OleDb.OleDbDataReader = cmdRole.ExecuteReader

        If dr.Read() Then
            Dim intCount As Integer
            ' Example: a user with two roles on open contracts gives a count of 2, so False is
            ' returned. A count of 0 leaves True.
            intCount = CInt(dr.GetValue(0))
            If intCount > 0 Then blnReturnDefault = False
        End If
        dr.Close()

        If Not blnReturnDefault Then AddEntry(ePageParams)

        Return blnReturnDefault
    End Function
End Class
