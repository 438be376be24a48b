''' <summary>
''' Supplied with the value from ContractRole.role_ns field.
''' Returns either the sec_user.user_id value from the sec_user table or the co_contact.contact_id from the co_contact table, or Unassigned
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class RoleOwnerResolver
    Inherits CachedLookup

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RoleOwnerResolver" /> class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Cached values are looked up per role_ref column value.
        MyBase.New(DataNode.QualifyWithHash("cm_contract_role", "role_ref"))
    End Sub

    ''' <summary>
    ''' Returns the name of the role the record relates to.
    ''' </summary>
    ''' <param name="roleRef">The roleRef value of the record i.e. the user or contact id.</param>
    ''' <param name="parentObject">The parent object. This will be a ContractRole in all cases.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ResolveValue(ByVal roleRef As Object, ByVal parentObject As DataNode) As String

        Dim dx As New QueryBuilder(parentObject.Owner)

        Dim rx As IDataReader
        'get the namespace
        Dim res As String = "Unassigned"

        ' Both a namespace and a numeric reference are needed; otherwise, or for an unrecognised
        ' namespace, the result stays "Unassigned".
        If parentObject.HasValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns")) And IsNumeric(roleRef) Then

            Dim ety As String = parentObject.GetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns")).ToString()
            If ety = DataNode.QualifyWithHash("sec_user", "user_id") Then
                rx = dx.ReadByNumber("sec_user", "user_id", CInt(roleRef))
                ' When no row matches the id, the result stays "Unassigned".
                If rx.Read Then
                    Dim u As New UserRecord2(parentObject.Owner, rx)
                    res = u.GetSourceTag()
                End If
                rx.Close()

            ElseIf ety = DataNode.QualifyWithHash("co_contact", "contact_id") Then
                rx = dx.ReadByNumber("co_contact", "contact_id", CInt(roleRef))
                If rx.Read Then
                    Dim u2 As New ContactPerson(parentObject.Owner, rx)
                    res = u2.GetSourceTag()
                End If
                rx.Close()
            End If

        End If

        Return res
    End Function

    ''' <summary>
    ''' Combines the NS with the REF to provide a unique browser tree node id
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Function BuildCacheKey(ByVal roleRef As Object, ByVal parentObject As DataNode) As String
        ' Including the namespace keeps user 12 and contact 12 apart: namespace "N" with ref 12
        ' gives "N#12", and no namespace gives "12".
        Dim res As String
        If parentObject.HasValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns")) Then
            Dim ns As String = parentObject.GetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns")).ToString()
            Dim sep As String = "#"
            res = ns & sep & roleRef.ToString
        Else
            res = roleRef.ToString
        End If
        Return res
    End Function
End Class
