''' <summary>
''' Holds one row of the cm_contract_type_bu table as a DataNode. A new row starts in Edit state,
''' and a row built from a reader is marked Read before its columns load. The row is keyed by
''' contract_type_id, then bus_unit_id, and its source tag is the decoded bus_unit_id. On
''' initialization it adds a key allocator that links contract_type_id across cm_contract_type and
''' this table. Once added, it registers three definitions.
''' </summary>
Friend NotInheritable Class ContractTypeBusinessUnit2
    Inherits DataNode

    Public Sub New(ByVal Db As DbConnectionSettings)
        MyBase.New(Db)
        State = RecordState.Edit
    End Sub

    Public Sub New(ByVal Db As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(Db)
        State = RecordState.Read
        LoadFromReader(reader)
    End Sub

    ''' <summary>
    ''' the name of the grouping
    ''' </summary>
    Public Overrides Function GetKind() As String
        Return "Contract Type Business Unit"
    End Function

    ''' <summary>
    ''' the main table owning this grouping 
    ''' </summary>
    Protected Overrides Function GetItemName() As String
        Return "cm_contract_type_bu"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return GetDecodedString("bus_unit_id")
    End Function

    Public Overrides Function GetPathParts() As String()
        Return {"contract_type_id", "bus_unit_id"}
    End Function

    Public Overrides Function GetPathSegments() As String()
        ' Returns an empty array rather than Nothing, so callers iterate over zero segments.
        Dim keys As String() = {}
        Return keys
    End Function

    Public Overrides Sub OnInitialized()
        AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("cm_contract_type", "contract_type_id"),
                                            QualifyWithHash("cm_contract_type_bu", "contract_type_id")))
    End Sub

    Public Overrides Sub OnItemAdded()
        RegisterDefinition(New ContractTypeStatusLoader(GetItemName()))
        RegisterDefinition(New SelectionOptionField(GetItemName()))
        RegisterDefinition(New SecGroupNameField(GetQualifiedName("bus_unit_id")))
    End Sub

End Class
