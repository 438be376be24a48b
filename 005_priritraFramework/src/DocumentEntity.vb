''' <summary>
''' Represents a doc_document row as a DataNode. A new record starts with state NewRecord, while one
''' built from a reader starts as Existing and loads its columns. When the reader supplied
''' document_id but not the document column, a DocumentContentField child is added; it fetches the
''' bytes with its own query by that id when the value is asked for. OnInitialized attaches a forced
''' key allocator for document_id, a 100-character limit on filename and a required rule for
''' filename. MapFieldType marks document as binary and dtloaded as a timestamp, and gives "" for
''' every other field. GetChildNames leaves document out while the loaded flag is set through
''' SetLoadedFlag. OnItemAdded registers a user-name lookup for loadedby, and OnSaved adds a
''' DocumentTypeField child.
''' </summary>
Friend NotInheritable Class DocumentEntity
    Inherits DataNode

    Private mblnLoadedFlag As Boolean = False

    Public Sub New(ByVal pDBConnection As DbConnectionSettings)
        MyBase.New(pDBConnection)
        State = RecordState.NewRecord
    End Sub

    Public Sub New(ByVal Conn As DbConnectionSettings, ByVal pReader As IDataReader)
        MyBase.New(Conn)
        Me.State = RecordState.Existing
        Me.LoadFromReader(pReader)
        If Me.HasNamedValue("document_id") And Not Me.HasNamedValue("document") Then
            Me.AddChild(New DocumentContentField())
        End If
    End Sub

    Public Overrides Function GetKind() As String
        Return "Document"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "doc_document"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return Me.GetText("description")
    End Function

    Public Overrides Function GetPathParts() As String()
        Return New String() {"document_id"}
    End Function

    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function

    Public Overrides Sub OnInitialized()
        Dim lobjKeyAllocator As New UniqueKeyAllocator(CType(Me, DataNode), Me.GetQualifiedName("document_id"))
        lobjKeyAllocator.ForceAllocate = True
        Me.AddListEntry(lobjKeyAllocator)
        Me.AddListEntry(New MaxLengthValidator(Me, Me.GetQualifiedName("filename"), 100))
        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("filename")))
    End Sub

    Public Overrides Function MapFieldType(ByVal pstrFieldName As String) As String
        Dim strPropertyName As String
        If pstrFieldName = Me.GetQualifiedName("document") Then
            strPropertyName = "DMPropertyBinary"
        ElseIf pstrFieldName = Me.GetQualifiedName("dtloaded") Then
            strPropertyName = "DMPropertyTimestamp"
        Else
            strPropertyName = ""
        End If
        Return strPropertyName
    End Function

    Public Overrides Sub OnItemAdded()
        Me.RegisterDefinition(New UserNameLookup(Me.GetQualifiedName("loadedby")))
    End Sub

    Public Function GetLoadedFlag() As Boolean
        Return mblnLoadedFlag
    End Function

    Public Sub SetLoadedFlag(ByVal pblnLoaded As Boolean)
        mblnLoadedFlag = pblnLoaded
    End Sub

    Public Overrides Function GetChildNames() As String()
        If Me.GetLoadedFlag() Then
            Return New String() {"source_ns", "source_ref", "dtloaded", "loadedby"}
        Else
            Return New String() {"source_ns", "source_ref", "document", "dtloaded", "loadedby"}
        End If
    End Function

    Public Overrides Sub OnSaved()
        Me.AddChild(New DocumentTypeField())
    End Sub

End Class

''' <summary>
''' The document column of a doc_document row read without it: the bytes are read by the row's
''' document_id when the value is asked for.
''' </summary>
Friend NotInheritable Class DocumentContentField
    Inherits CachedFieldBase

    Public Sub New()
        MyBase.New(DataNode.QualifyWithHash("doc_document", "document"), False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal record As DataNode) As String
        ' The key is the field name alone, so it does not vary with the record passed in.
        Return FieldName
    End Function

    Protected Overrides Function CreateField(ByVal record As DataNode) As EntityField
        Dim query As New QueryBuilder(record.Owner)
        query.AddSelectColumn("document")
        query.SetFrom("doc_document")
        ' The filter value is the record's own document_id item, so the record must already hold
        ' that value.
        query.AddCondition("document_id", CompareOperator.Equals, record.FindItem(record.GetQualifiedName("document_id"), False))
        Dim reader As IDataReader = query.ExecuteReader()
        Dim content As Object = Nothing
        ' No row, or a null document, gives a field without a value.
        If reader.Read() AndAlso Not reader.IsDBNull(0) Then
            content = reader.GetValue(0)
        End If
        ' The reader is closed before the field is built, whether or not a row was found.
        reader.Close()
        Return New BinaryDataProperty(FieldName, content)
    End Function

End Class
