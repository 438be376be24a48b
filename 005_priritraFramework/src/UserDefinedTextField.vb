''' <summary>
''' Represents one user-defined text type row of cm_text_type, either new with defaults or loaded
''' from a reader. Both constructors flag the selected drop-down items list, and OnFlagProcessed
''' answers that flag by attaching a DropDownItemTable child filtered to this type's text_type_id.
''' OnInitialized registers the validation rules, and OnItemAdded and OnLoaded register how columns
''' are displayed and formatted. A dependent-record rule guards deletion while contracts refer to
''' the type.
''' </summary>
Friend NotInheritable Class UserDefinedTextField
    Inherits DataNode

    Public Sub New(ByVal p_connection As DbConnectionSettings)
        MyBase.New(p_connection)
        ' New rows start as text entry ("T") with numeric defaults that already fall inside the
        ' ranges checked in OnInitialized: 10 significant figures lies within 1 to 24, and 2
        ' decimal places lies within 0 to 10 and is not above 6.
        Me.State = RecordState.NewRecord
        Me.SetValue("max_length", "50")
        Me.SetValue("entry_mode", "T")
        Me.SetValue("significant_figures", 10)
        Me.SetValue("decimal_places", 2)
        Me.SetValue("display_format", "C")
        Me.SetValue("bus_unit_id", 7)
        SetSelectedAttributeList()
    End Sub

    Public Sub New(ByVal p_connection As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_connection)
        Me.State = RecordState.Existing
        Me.LoadFromReader(p_reader)
        SetSelectedAttributeList()
    End Sub

    Private Sub SetSelectedAttributeList()
        Me.FlagName(EntityList.QualifyListName("SelectedDropdownItems"))
    End Sub

    Public Overrides Function GetKind() As String
        Return "User Defined Field"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "cm_text_type"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return Me.GetText("text_type_title")
    End Function

    Public Overrides Function GetPathParts() As String()
        Return New String() {"text_type_id"}
    End Function

    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function

    Public Overrides Sub OnFlagProcessed(ByVal p_attributeName As String)
        Dim l_field As EntityList
        Dim l_generatedArg As String
        l_generatedArg = p_attributeName
        If l_generatedArg = EntityList.QualifyListName("SelectedDropdownItems") Then
            l_field = New DropDownItemTable(Me.Owner, EntityList.QualifyListName("SelectedDropdownItems"))
            ' A new record has no text_type_id yet, so its list stays empty instead of being
            ' filtered and loaded.
            If Me.HasNamedValue("text_type_id") Then
                CType(l_field, DropDownItemTable).FilterByTextTypeId(CInt(Me.GetRawValue("text_type_id")))
                CType(l_field, DropDownItemTable).Load()
            End If
            ' The list is wrapped in an XmlBackedProperty and added as a child under the same
            ' qualified list name that was flagged.
            Me.AddChild(New XmlBackedProperty(EntityList.QualifyListName("SelectedDropdownItems"), l_field))
        End If
    End Sub

    Public Overrides Sub OnSaved()
    End Sub

    Public Overrides Sub OnInitialized()
        Dim l_relation As ConditionalRelation
        Dim l_required As RequiredFieldRule
        Dim l_visibleFilter As ColumnFilter
        Dim l_numericFilter As ColumnFilter
        Dim l_requiredValue As RequiredValueRule
        Dim l_range As RangeValidator

        AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_text_type", "text_type_id")))
        AddListEntry(New RequiredValueRule(Me, DataNode.QualifyWithHash("cm_text_type", "max_length")))
        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_text_type", "text_type_title")))
        AddListEntry(New UniqueValueValidator(Me, New String() {DataNode.QualifyWithHash("cm_text_type", "text_type_title")}))

        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))
        ' bus_unit_id is tied to sec_group through sec_group_id and restricted to groups whose
        ' is_bus_unit is "Y".
        l_relation = New ConditionalRelation(Me, "sec_group")
        l_relation.AddUniqueField(GetQualifiedName("bus_unit_id"), DataNode.QualifyWithHash("sec_group", "sec_group_id"))
        l_relation.AddOperatorRule(DataNode.QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        AddListEntry(l_relation)

        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_text_type", "entry_mode")))
        ' The stored codes T, D and N pair by position with the labels Text Field, Drop Down List
        ' and Numeric Value. IsDropDownList and IsNumeric compare against these labels, not
        ' against the codes.
        AddListEntry(New AllowedValuesRule(Me, DataNode.QualifyWithHash("cm_text_type", "entry_mode"), New String() {"T", "D", "N"}, New String() {"Text Field", "Drop Down List", "Numeric Value"}))

        l_required = New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_text_type", "external_title"))
        l_visibleFilter = New ColumnFilter(DataNode.QualifyWithHash("cm_text_type", "external_visibility"), FieldKind.Equal, "Y")
        ' external_title is required only in combination with the filter external_visibility =
        ' "Y".
        AddListEntry(New RecordFilterChain(Me, l_required, l_visibleFilter))

        ' One filter on entry_mode = "N" is shared by every numeric rule below, so each of these
        ' checks is paired with numeric-entry types only.
        l_numericFilter = New ColumnFilter(GetQualifiedName("entry_mode"), FieldKind.Equal, "N")

        l_requiredValue = New RequiredValueRule(Me, GetQualifiedName("significant_figures"))
        AddListEntry(New RecordFilterChain(Me, l_requiredValue, l_numericFilter))

        l_range = New RangeValidator(Me, GetQualifiedName("significant_figures"), 1D, 24D)
        l_range.RangeMessage = "Significant figures must be between 1 and " & (24).ToString()
        AddListEntry(New RecordFilterChain(Me, l_range, l_numericFilter))

        l_requiredValue = New RequiredValueRule(Me, GetQualifiedName("decimal_places"))
        AddListEntry(New RecordFilterChain(Me, l_requiredValue, l_numericFilter))

        ' The upper bound here is the significant_figures column, not a constant, and the next
        ' rule adds a fixed cap of 6. With 10 significant figures, 7 decimal places passes this
        ' bound but not the cap.
        l_range = New RangeValidator(Me, GetQualifiedName("decimal_places"), 0D, GetQualifiedName("significant_figures"))
        l_range.RangeMessage = "Decimal places must be between 0 and the number of significant figures"
        AddListEntry(New RecordFilterChain(Me, l_range, l_numericFilter))

        l_range = New RangeValidator(Me, GetQualifiedName("decimal_places"), 0D, Convert.ToDecimal(6))
        l_range.RangeMessage = "Decimal places may not be more than " & (6).ToString()
        AddListEntry(New RecordFilterChain(Me, l_range, l_numericFilter))

        ' This rule is registered as a source entry rather than a list entry. Its message refuses
        ' deletion while cm_contract_text rows carry this text_type_id.
        AddSourceEntry(New DependentRecordRule(Me, "text_type_id", "cm_contract_text", "text_type_id", "This user-defined field may not be deleted as there are contracts which require it"))
    End Sub

    Public Function IsDropDownList() As Boolean
        Return Me.GetText("entry_mode") = "Drop Down List"
    End Function

    Public Function IsNumeric() As Boolean
        Return Me.GetText("entry_mode") = "Numeric Value"
    End Function

    Public Overrides Function GetSourceName() As String
        Return Me.GetText("text_type_descr")
    End Function

    Public Overrides Sub OnItemAdded()
        ' bus_unit_id is shown through SecGroupNameField, which replaces the stored id with the
        ' matching sec_group row's source tag.
        RegisterDefinition(New NumericFormatField(DataNode.QualifyWithHash("cm_text_type", "max_length")))
        RegisterDefinition(New SecGroupNameField(DataNode.QualifyWithHash("cm_text_type", "bus_unit_id")))

        RegisterDefinition(New FieldTypeLabel("cm_text_type", "entry_mode"))
    End Sub

    Public Overrides Sub OnLoaded()

        ' Format selectors for the minimum and maximum numbers are registered only once the record
        ' is loaded.
        RegisterResolver(New FormatSelector(Me.GetQualifiedName("minimum_number")))
        RegisterResolver(New FormatSelector(Me.GetQualifiedName("maximum_number")))
    End Sub


End Class
