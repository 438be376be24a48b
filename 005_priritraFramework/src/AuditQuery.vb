''' <summary>
''' Pairs a list query over the vw_APP_audit view with the record type it yields. AuditQuery narrows
''' the rows with equality conditions on audit_source and audit_ref, then turns each reader row into
''' an AuditRecord, which in turn builds AuditTrail nodes. Both classes key rows by the
''' hash-qualified audit_id of the same view, so the list and its records agree on identity.
''' </summary>
Friend NotInheritable Class AuditQuery
    Inherits EntityList

    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As String)
        MyBase.New(a, b, "vw_APP_audit")

    End Sub

    Public Sub SetAuditSource(ByVal a As String)

        ' The value is wrapped in a property object because AddCondition takes a property here
        ' rather than a raw string.
        MyBase._queryBuilder.AddCondition("audit_source", CompareOperator.Equal, New TextProperty("dummy", a))

    End Sub

    Public Sub SetAuditReference(ByVal a As Integer)
        MyBase._queryBuilder.AddCondition("audit_ref", CompareOperator.Equal, New XmlFieldValue("dummy", a))

    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New AuditRecord(MyBase._database)
    End Function

    Protected Overrides Function CreateEntity(ByVal a As System.Data.IDataReader) As DataFieldBase
        ' The cast requires the reader to be an OleDbDataReader; any other IDataReader throws
        ' InvalidCastException here.
        Return New AuditRecord(MyBase._database, CType(a, System.Data.OleDb.OleDbDataReader))
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("vw_APP_audit", "audit_id")
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The new instance gets only the connection and namespace; the conditions set through
        ' SetAuditSource or SetAuditReference are not passed to it here.
        Return New AuditQuery(MyBase._database, MyBase._xmlNamespace)
    End Function

End Class

Friend NotInheritable Class AuditRecord
    Inherits DataFieldBase

    Public Sub New(ByVal a As DbConnectionSettings)

        MyBase.New(a, "vw_APP_audit")

    End Sub

    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.OleDb.OleDbDataReader)
        MyBase.New(a, "vw_APP_audit", b)

    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New AuditTrail(MyBase.Connection)

    End Function

    Protected Overrides Function CreateRecord(ByVal a As System.Data.IDataReader) As DataNode
        Return New AuditTrail(MyBase.Connection, a)

    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("vw_APP_audit", "audit_id")
    End Function
End Class
