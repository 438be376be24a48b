''' <summary>
''' A sec_key record identified by lock_id, key_ns and key_ref, whose grant_or_deny flag is
''' described as access granted or denied to the lock_ns value. On initialization it registers its
''' rules: two filter chains that tie key_ref to user and group ids, a uniqueness check on the three
''' identifying columns, a lookup against sec_lock, and a G or D restriction on grant_or_deny.
''' </summary>
Friend NotInheritable Class SecurityKey

    Inherits DataNode

    Public Sub New(ByVal a As DbConnectionSettings)

        MyBase.New(a)
        MyBase.State = RecordState.NewRecord

    End Sub

    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.IDataReader)

        MyBase.New(a)
        MyBase.State = RecordState.Existing
        MyBase.LoadFromReader(b)

    End Sub

    Public Overrides Function GetKind() As String
        Return "Key"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "sec_key"
    End Function

    Public Overrides Function GetSourceTag() As String
        Dim a As Boolean = MyBase.HasNamedValue("grant_or_deny")
        ' Text is produced only when both values are present; otherwise the fallback is returned.
        If a And MyBase.HasNamedValue("lock_ns") Then
            ' Example: grant_or_deny G and lock_ns reports gives "Access granted to reports".
            If MyBase.GetRawValue("grant_or_deny").ToString = "G" Then
                Return "Access granted to " & MyBase.GetRawValue("lock_ns").ToString
            Else
                ' Any value other than G is described as denied, not only D.
                Return "Access denied to " & MyBase.GetRawValue("lock_ns").ToString
            End If
        Else
            Return "Unspecified privileges"
        End If
    End Function

    Public Overrides Function GetPathSegments() As String()
        Dim a() As String = {}
        Return a
    End Function

    Public Overrides Function GetPathParts() As String()
        ' These three columns form the record's path and match the columns that
        ' UniqueValueValidator checks below.
        Dim a(2) As String
        a(0) = "lock_id"
        a(1) = "key_ns"
        a(2) = "key_ref"
        Return a
    End Function

    Public Overrides Sub OnInitialized()

        Dim a As New ColumnFilter(DataNode.QualifyWithHash("sec_key", "key_ns"), FieldKind.Column, DataNode.QualifyWithHash("sec_user", "user_id"))
        Dim f As New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("sec_user", "user_id"), DataNode.QualifyWithHash("sec_key", "key_ref"))
        ' Each chain combines a ColumnFilter on key_ns with a UniqueKeyAllocator that ties key_ref
        ' to sec_user user_id; the second chain repeats this for sec_group_id.
        Dim h As New RecordFilterChain(Me, f, a)
        MyBase.AddListEntry(h)

        Dim b As New ColumnFilter(DataNode.QualifyWithHash("sec_key", "key_ns"), FieldKind.Column, DataNode.QualifyWithHash("sec_group", "sec_group_id"))
        Dim c As New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("sec_group", "sec_group_id"), DataNode.QualifyWithHash("sec_key", "key_ref"))
        Dim d As New RecordFilterChain(Me, c, b)
        MyBase.AddListEntry(d)

        Dim g As New UniqueValueValidator(Me, New String() {"lock_id", "key_ns", "key_ref"})
        MyBase.AddListEntry(g)

        ' Checks this key against the sec_lock row with the same lock_id, pairing the lock_type,
        ' lock_ns and lock_ref of the two tables.
        Dim i As New RecordValidationRule(Me, "sec_lock", DataNode.QualifyWithHash("sec_lock", "lock_type"), DataNode.QualifyWithHash("sec_key", "lock_type"))
        i.AddKeyValue(DataNode.QualifyWithHash("sec_key", "lock_id"), DataNode.QualifyWithHash("sec_lock", "lock_id"))
        i.AddFieldBinding(DataNode.QualifyWithHash("sec_lock", "lock_ns"), DataNode.QualifyWithHash("sec_key", "lock_ns"))
        i.AddFieldBinding(DataNode.QualifyWithHash("sec_lock", "lock_ref"), DataNode.QualifyWithHash("sec_key", "lock_ref"))
        MyBase.AddListEntry(i)

        MyBase.AddListEntry(New AllowedValuesRule(Me, MyBase.GetQualifiedName("grant_or_deny"), New String() {"G", "D"}, New String() {"Grant", "Deny"}))
    End Sub
End Class
