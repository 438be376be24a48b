''' <summary>
''' Record type for the sec_lock table, keyed on lock_id. The plain constructor marks the record as
''' new, while the reader overload marks it as loaded and fills it from the current row.
''' OnInitialized registers its rules: lock_id gets a unique key allocator, lock_type, lock_ns and
''' lock_descr are required, and lock_type is limited to F or D.
''' </summary>
Friend NotInheritable Class SecurityLock
    Inherits DataNode

    Public Sub New(ByVal dmd As DbConnectionSettings)
        MyBase.New(dmd)
        State = RecordState.[New]
    End Sub

    Public Sub New(ByVal dmd As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(dmd)
        State = RecordState.Loaded
        LoadFromReader(dr)
    End Sub

#Region " General Override "

#Region " Properties "
    Public Overrides Function GetKind() As String
        Return "Lock"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "sec_lock"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return GetText("lock_descr")
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim mypk() As String = New String() {"lock_id"}
        Return mypk
    End Function

#End Region

#Region " Methods "

    Public Overrides Sub OnInitialized()

        AddListEntry(New UniqueKeyAllocator(Me, GetQualifiedName("lock_id")))
        AddListEntry(New RequiredFieldRule(Me, GetQualifiedName("lock_type")))
        ' Codes and labels pair by position: F is Function Lock and D is Data Lock.
        AddListEntry(New AllowedValuesRule(Me, GetQualifiedName("lock_type"), New String() {"F", "D"}, _
                                                                            New String() {"Function Lock", "Data Lock"}))
        AddListEntry(New RequiredFieldRule(Me, GetQualifiedName("lock_ns")))
        AddListEntry(New RequiredFieldRule(Me, GetQualifiedName("lock_descr")))

    End Sub

    Public Overrides Function GetPathSegments() As String()
        ' Returns an empty array, unlike GetPathParts, which names lock_id.
        Return New String() {}
    End Function

#End Region

#End Region

End Class
