''' <summary>
''' Turns a namespace key into a fixed role label. The qualified user, contact and workflow-role id
''' fields map to Internal User, Counterparty Contact and Workflow, and any other key gives an empty
''' string. The default constructor uses the qualified role_ns field of cm_contract_role.
''' </summary>
Friend NotInheritable Class ContractRoleColumn
    Inherits CachedLookup
#Region "Constructor"
    Public Sub New()
        MyBase.New(DataNode.QualifyWithHash("cm_contract_role", "role_ns"))
    End Sub
    Public Sub New(ByVal fieldName As String)
        MyBase.New(fieldName)
    End Sub
#End Region

    Protected Overrides Function ResolveValue(ByVal [namespace] As Object, ByVal source As DataNode) As String
        Dim ns As String = [namespace].ToString()
        If ns = DataNode.QualifyWithHash("sec_user", "user_id") Then
            Return "Internal User"
        ElseIf ns = DataNode.QualifyWithHash("co_contact", "contact_id") Then
            Return "Counterparty Contact"
        ElseIf ns = DataNode.QualifyWithHash("wf_role", "role_id") Then
            Return "Workflow"
        End If
        Return ""
    End Function
End Class
