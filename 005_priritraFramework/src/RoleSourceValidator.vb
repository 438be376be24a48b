''' <summary>
''' Decides whether a role type record passes CanDelete. When the record has a role_type_id, the
''' check picks the namespace opposite to its role_ns and loads contract roles of that namespace and
''' role type. If any exist, it refuses, adds an entry and stores the message that GetDeleteMessage
''' returns.
''' </summary>
Friend NotInheritable Class RoleSourceValidator
    Inherits SqlEntityBase

    Private _deleteMessage As String

    Public Sub New(ByVal record As DataNode)
        MyBase.New(record)
        Values = New ArrayList(1)
        Values.Add(record.GetQualifiedName("role_ns"))
    End Sub

    ''' <summary>
    ''' Holds the message chosen by the last CanDelete call that had a role_type_id, and is Nothing
    ''' before any such call.
    ''' </summary>
    Public Overrides Function GetDeleteMessage() As String
        Return Me._deleteMessage
    End Function

    Public Overrides Function CanDelete(ByVal record As DataNode, ByVal items As ItemCollection, ByVal connection As OleDb.OleDbConnection, ByVal transaction As OleDb.OleDbTransaction) As Boolean
        Dim result As Boolean = True
        ' Without a role_type_id no query runs and the result is True.
        If record.HasNamedValue("role_type_id") Then
            Dim roles As ContractRoleCollection
            Dim roleNamespace As String
            ' A role_ns equal to the sec_user user_id namespace makes the search look under the
            ' co_contact namespace; any other value looks under sec_user.
            If record.GetRawValue("role_ns").ToString() = DataNode.QualifyWithHash("sec_user", "user_id") Then
                Me._deleteMessage = "The source must stay as ""Workflow"" because it already been used on a contract."
                roleNamespace = DataNode.QualifyWithHash("co_contact", "contact_id")
            Else
                Me._deleteMessage = "The source must stay as ""Internal User"" because it has already been used on a contract."
                roleNamespace = DataNode.QualifyWithHash("sec_user", "user_id")
            End If
            roles = New ContractRoleCollection(record.Owner, EntityList.QualifyListName("RolesByNs"))
            roles.FilterByRoleNamespace(roleNamespace)
            roles.FilterByRoleType(CInt(record.GetRawValue("role_type_id")))
            roles._isDeferred = True
            roles.Load()
            If roles.Count > 0 Then
                result = False
                Me.AddEntry(items)
            End If
        End If
        Return result
    End Function
End Class
