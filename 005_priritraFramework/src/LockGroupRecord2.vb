''' <summary>
''' Record type for the sec_lock_group table, shown as "Lock Group" and labelled by its
''' lock_group_descr. The first constructor marks a new record as Added, and the reader constructor
''' loads an existing one as Loaded. OnInitialized attaches a key allocator for sec_lock_group_id
''' and a uniqueness check on lock_group_descr.
''' </summary>
Friend NotInheritable Class LockGroupRecord2
    Inherits DataNode

    Public Overrides Function GetKind() As String
        Return "Lock Group"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "sec_lock_group"
    End Function

    Public Overrides Function GetSourceTag() As String
        ' The description must be present; ToString is called on the raw value directly.
        Return Me.GetRawValue("lock_group_descr").ToString()
    End Function

    Public Overrides Function GetPathParts() As String()
        ' The single path part is the table's key column name.
        Dim astr(0) As String
        astr(0) = "sec_lock_group_id"
        Return astr
    End Function

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings)
        State = RecordState.Added
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As System.Data.IDataReader)
        MyBase.New(settings)
        State = RecordState.Loaded
        LoadFromReader(reader)
    End Sub

    Public Overrides Sub OnInitialized()
        Me.AddListEntry(New UniqueKeyAllocator(Me, GetQualifiedName("sec_lock_group_id")))
        Me.AddListEntry(New UniqueValueValidator(Me, New String() {GetQualifiedName("lock_group_descr")}))
    End Sub

    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function
End Class
