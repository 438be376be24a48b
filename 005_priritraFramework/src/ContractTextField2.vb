''' <summary>
''' Represents one contract text entry whose value sits in one of three columns: text_value,
''' drop_down_item_id or numeric_value. The entry mode of its text type decides which column is
''' used. Both constructors flag eleven virtual cm_contract_text properties, and OnFlagProcessed
''' later fills each one from the text type record or from the contract-type/text-type link record;
''' each of those records is looked up on first use and then cached. OnInitialized links the row to
''' its parent contract and attaches validation chains that only fire for the matching entry mode.
''' The Set* updaters write one value column and clear the other two, and OnStateChanged clears the
''' unused columns once the record is Existing.
''' </summary>
Friend NotInheritable Class ContractTextField2
    Inherits DataNode

#Region "Constructors"
    ''' <summary>
    ''' Used for a record not yet in the database: there is no reader, so only the virtual property
    ''' names are flagged and every column starts empty.
    ''' </summary>
    Public Sub New(ByVal fm As DbConnectionSettings)
        MyBase.New(fm)
        Me.State = RecordState.NewRecord
        initialiseProperties()
    End Sub

    ''' <summary>
    ''' The state is set to Existing and the columns are loaded from the reader before the virtual
    ''' names are flagged, so the later lookups can read text_type_id and contract_id from the
    ''' loaded row.
    ''' </summary>
    Public Sub New(ByVal fm As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(fm)
        Me.State = RecordState.Existing
        LoadFromReader(reader)
        initialiseProperties()
    End Sub
#End Region 'Constructors

#Region "Private Properties"
    ''' <summary>
    ''' Each flagged name has a matching branch in OnFlagProcessed that supplies its value; a name
    ''' added here without a branch there never receives a value.
    ''' </summary>
    Private Sub initialiseProperties()
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "entry_mode"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "maximum_number"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "minimum_number"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "display_format"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "significant_figures"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "mandatory"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "max_length"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "sort_order"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "external_visibility"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_text", "external_title"))
    End Sub
#End Region

#Region "Public Interface"
    Public Overrides Function GetKind() As String
        Return "Contract Text"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "cm_contract_text"
    End Function

    ''' <summary>
    ''' Checks text, then drop-down, then numeric, and returns the first one present, so a row
    ''' holding several values reports the text one. The drop-down is returned as its decoded string
    ''' and the number as its resolved name rather than the raw value; if none is set, the result is
    ''' an empty string.
    ''' </summary>
    Public Overrides Function GetSourceTag() As String
        If Me.HasNamedValue("text_value") Then
            Return Me.GetRawValue("text_value").ToString
        ElseIf Me.HasNamedValue("drop_down_item_id") Then
            Return Me.GetDecodedString("drop_down_item_id")
        ElseIf Me.HasNamedValue("numeric_value") Then
            Return Me.GetResolvedName("numeric_value")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The row is identified by its contract and its text type together.
    ''' </summary>
    Public Overrides Function GetPathParts() As String()
        Dim fields(1) As String
        fields(0) = "contract_id"
        fields(1) = "text_type_id"
        Return fields
    End Function

    Public Overrides Function GetPathSegments() As String()
        ' Declaring the bound as -1 gives a zero-length array, so this record has no required path
        ' segments.
        Dim requiredOptions(-1) As String
        Return requiredOptions
    End Function

    ''' <summary>
    ''' Only the exact string "Y" counts as visible; any other value, including an empty one, gives
    ''' False.
    ''' </summary>
    Public Function IsExternallyVisible() As Boolean
        Return Me.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "external_visibility")).ToString = "Y"
    End Function

#End Region ' Public Interface

#Region "Private Interfaces"
    ''' <summary>
    ''' Cache for the text type record; it is filled on the first call and never reset, so a later
    ''' change to text_type_id is not picked up.
    ''' </summary>
    Private _textTypeWorkItem As UserDefinedTextField

    ''' <summary>
    ''' Loads the ContractText list filtered by this row's text_type_id and takes the record keyed
    ''' by that same id. text_type_id must therefore be set and convertible to Integer before any
    ''' text-type-based property is processed.
    ''' </summary>
    Private Function textTypeWorkItem() As UserDefinedTextField

        ' If have not already gotten text type work item, get it now
        If _textTypeWorkItem Is Nothing Then

            ' Work out the relevant entity
            Dim textType As New SelectableList(Me.Owner, EntityList.QualifyListName("ContractText"))

            'Set the main loading parameter
            textType.FilterByTextType(CInt(Me.GetRawValue("text_type_id")))

            ' Run the load
            textType.Load()

            ' Keep the text type record
            _textTypeWorkItem = CType(textType.GetByKey(Me.GetRawValue("text_type_id").ToString).GetRecord, UserDefinedTextField)

        End If

        ' Return Work Item 
        Return _textTypeWorkItem

    End Function


    ''' <summary>
    ''' Cache for the contract-type/text-type link record; like the text type cache, it lives as
    ''' long as this object.
    ''' </summary>
    Private _contractTypeText As ContractTypeTextEntity
    ''' <summary>
    ''' Chooses where the link comes from: the virtual contract_type_id if it is present, otherwise
    ''' the contract_id column, otherwise a freshly built entity with default values and no database
    ''' access. In the first two cases the loaded list is keyed by text_type_id.
    ''' </summary>
    Private Function contractTypeText() As ContractTypeTextEntity

        ' If have not already gotten text type <--> contract type work item, get it now
        If _contractTypeText Is Nothing Then

            ' Work out the relevant entity
            Dim contractTypeTextList As New ContractTypeTextForm(Me.Owner, EntityList.QualifyListName("ContractTypeText"))

            ' contract_type_id is tried before contract_id, so when both exist the contract type
            ' wins.
            If Me.HasValue(DataNode.QualifyVirtual("cm_contract_text", "contract_type_id")) Then

                'Set the main loading parameter
                contractTypeTextList.SetContractTypeId(CInt(Me.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "contract_type_id"))))

                'Set the text type parameter
                contractTypeTextList.SetTextTypeId(CInt(Me.GetRawValue("text_type_id")))

                ' Run the load
                contractTypeTextList.Load()

                '  Return Contract Text for a particular contract type
                _contractTypeText = CType(contractTypeTextList.GetByKey(Me.GetRawValue("text_type_id").ToString).GetRecord, ContractTypeTextEntity)

            ElseIf Me.HasNamedValue("contract_id") Then

                ' Load through the contract

                'Set the main loading parameter
                contractTypeTextList.SetContractId(CInt(Me.GetRawValue("contract_id")))

                'Set the text type parameter
                contractTypeTextList.SetTextTypeId(CInt(Me.GetRawValue("text_type_id")))

                ' Run the load
                contractTypeTextList.Load()

                '  Return Contract Text for a particular contract type
                _contractTypeText = CType(contractTypeTextList.GetByKey(Me.GetRawValue("text_type_id").ToString).GetRecord, ContractTypeTextEntity)

            Else

                'Don't do a database hit, but create a dummy object filled with  default values.  
                _contractTypeText = New ContractTypeTextEntity(Me.Owner)

            End If

        End If

        ' Return Work Item 
        Return _contractTypeText

    End Function
#End Region 'Private Interfaces

#Region "Commit and Validate"
    ''' <summary>
    ''' Runs once for each flagged name and adds a child carrying the copied value. mandatory and
    ''' sort_order come from the link record; all the others come from the text type record. An
    ''' optional source value that is missing leaves the property out, except decimal_places, which
    ''' falls back to 0, and external_title, which falls back to the text type title.
    ''' </summary>
    Public Overrides Sub OnFlagProcessed(ByVal propertyName As String)
        '-------------------------------------------------------------------------------
        ' This is the standard validate routine for setting predefined values. 
        ' A set of predefined values are used to simply set values to constants when updating.
        '-------------------------------------------------------------------------------
        '
        If propertyName = DataNode.QualifyVirtual("cm_contract_text", "entry_mode") Then
            ' entry_mode is added without a presence check, unlike the optional limits below.
            Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "entry_mode"), Me.textTypeWorkItem.GetRawValue("entry_mode").ToString))
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "maximum_number") Then
            If Me.textTypeWorkItem.HasNamedValue("maximum_number") Then
                ' Convert.ToDecimal turns the stored bound into a Decimal so it can be compared
                ' with numeric_value by the range rule.
                Me.AddChild(New DecimalField(DataNode.QualifyVirtual("cm_contract_text", "maximum_number"), Convert.ToDecimal(Me.textTypeWorkItem.GetRawValue("maximum_number"))))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "minimum_number") Then
            If Me.textTypeWorkItem.HasNamedValue("minimum_number") Then
                Me.AddChild(New DecimalField(DataNode.QualifyVirtual("cm_contract_text", "minimum_number"), Convert.ToDecimal(Me.textTypeWorkItem.GetRawValue("minimum_number"))))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "display_format") Then
            If Me.textTypeWorkItem.HasNamedValue("display_format") Then
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "display_format"), Me.textTypeWorkItem.GetRawValue("display_format").ToString))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "significant_figures") Then
            If Me.textTypeWorkItem.HasNamedValue("significant_figures") Then
                Me.AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_text", "significant_figures"), CInt(Me.textTypeWorkItem.GetRawValue("significant_figures"))))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "decimal_places") Then
            If Me.textTypeWorkItem.HasNamedValue("decimal_places") Then
                Me.AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"), CInt(Me.textTypeWorkItem.GetRawValue("decimal_places"))))
            Else
                ' Without a configured value the property still gets 0, so decimal_places always
                ' has a value, unlike the minimum, maximum and significant-figure limits.
                Me.AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"), 0))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "mandatory") Then
            ' Only the selection option "R" makes the field mandatory; any other value, including
            ' one from the default link entity, gives "N".
            If Me.contractTypeText.GetText("selectionOption") = "R" Then
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "mandatory"), "Y"))
            Else
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "mandatory"), "N"))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "max_length") Then
            If Me.textTypeWorkItem.HasNamedValue("max_length") Then
                Me.AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_text", "max_length"), CInt(Me.textTypeWorkItem.GetRawValue("max_length"))))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "sort_order") Then
            ' Sort order comes from the link record's sortingOrder, so the same text type can sort
            ' differently per contract type.
            If Me.contractTypeText.HasNamedValue("sortingOrder") Then
                Me.AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_text", "sort_order"), CInt(Me.contractTypeText.GetRawValue("sortingOrder"))))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "external_visibility") Then
            If Me.textTypeWorkItem.HasNamedValue("external_visibility") Then
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "external_visibility"), Me.textTypeWorkItem.GetRawValue("external_visibility").ToString))
            End If
        ElseIf propertyName = DataNode.QualifyVirtual("cm_contract_text", "external_title") Then
            If Me.textTypeWorkItem.HasNamedValue("external_title") Then
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "external_title"), Me.textTypeWorkItem.GetRawValue("external_title").ToString))
            Else
                ' Example: a text type with no external_title but titled "Payment Terms" gets
                ' "Payment Terms" as its external title.
                Me.AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_text", "external_title"), Me.textTypeWorkItem.GetRawValue("text_type_title").ToString))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The allocator copies the parent cm_contract contract_id into this row's contract_id, and the
    ''' six validation chains are then attached.
    ''' </summary>
    Public Overrides Sub OnInitialized()
        '-------------------------------------------------------------------------------
        ' This inherits values from parent rows.
        '-------------------------------------------------------------------------------

        ' Inherit the contract reference 
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract", "contract_id"), DataNode.QualifyWithHash("cm_contract_text", "contract_id")))

        ' Validate mandatory fields
        Me.validateMandatory()

    End Sub

    ''' <summary>
    ''' Returns an empty string unless external_visibility is "Y". Example: with external_title
    ''' "Payment Terms", the second line reads: The counterparty will see this information under the
    ''' heading 'Payment Terms'.
    ''' </summary>
    Public Overrides Function GetDefaultName() As String
        '-------------------------------------------------------------------------------
        ' Returns the help text to be displayed for the fields external visibility and external title 
        '-------------------------------------------------------------------------------

        If Me.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract_text", "external_visibility")) = "Y" Then
            Return "This information will be included in any courtesy emails sent to the counterparty." _
                & vbCrLf & "The counterparty will see this information under the heading '" _
                & Me.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract_text", "external_title")) & "'."
        Else
            Return ""
        End If

    End Function


#End Region 'Commit and Validate

#Region "Updaters"

    ''' <summary>
    ''' The drop-down item is registered as a child under its qualified drop_down_item_id so its id
    ''' can flow into this row. The text and numeric columns are cleared, and the list entries are
    ''' reset to a single allocator that copies cm_drop_down_item drop_down_item_id into this row's
    ''' drop_down_item_id.
    ''' </summary>
    Public Sub SetDropDownItem(ByVal dropDownItem As DropDownItem2)
        ' Update drop down item id as it is a dropdown
        Dim dd As String = dropDownItem.GetQualifiedName("drop_down_item_id")
        Me.RegisterChild(dd, dropDownItem)

        'Make sure we haven't got other values
        Me.SetValue("text_value", Nothing)
        Me.SetValue("numeric_value", Nothing)

        ' The clear runs before the allocator is added, so the new allocator is not itself
        ' removed.
        Me.ClearListEntries()

        ' Make sure parent is added
        Dim parent As New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_drop_down_item", "drop_down_item_id"), DataNode.QualifyWithHash("cm_contract_text", "drop_down_item_id"))
        Me.AddListEntry(parent)
    End Sub

    ''' <summary>
    ''' Stores the text as given with no trimming or length check; max_length is not enforced in
    ''' this class.
    ''' </summary>
    Public Sub SetTextValue(ByVal strValue As String)

        Me.SetValue("text_value", strValue)

        ' Make sure we haven't got other values
        Me.SetValue("numeric_value", Nothing)
        Me.SetValue("drop_down_item_id", Nothing)

        ' Clears any list entries, including a drop-down allocator left by an earlier
        ' SetDropDownItem.
        Me.ClearListEntries()
    End Sub

    ''' <summary>
    ''' Input that still fails Decimal.TryParse after cleaning, for example an empty string, stores
    ''' Nothing rather than raising. TryParse uses the current thread culture, so the decimal and
    ''' group separators follow whatever culture CultureSelector applied.
    ''' </summary>
    Public Sub SetNumericValue(ByVal strValue As String)

        Dim dblVal As Decimal

        ' Clean value
        strValue = NumericField.StripNonNumeric(strValue)
        If Decimal.TryParse(strValue, dblVal) Then
            ' Holds decimal so convert and insert
            Me.SetValue("numeric_value", dblVal)
        Else
            ' Holds a blank
            Me.SetValue("numeric_value", Nothing)
        End If

        ' Make sure we haven't got other values
        Me.SetValue("text_value", Nothing)
        Me.SetValue("drop_down_item_id", Nothing)

        ' Like the other updaters, this removes any drop-down allocator so a stale parent link is
        ' not kept.
        Me.ClearListEntries()
    End Sub

    ''' <summary>
    ''' Builds six chains, each pairing a rule with a filter that decides whether the rule applies.
    ''' Text is required when mandatory is "Y" and the mode is "T"; a drop-down item is required
    ''' when mandatory is "Y" and the mode is "D". The numeric format, minimum/maximum range and
    ''' significant-figure checks apply whenever the mode is "N", and a numeric value is required
    ''' when the field is also mandatory. Every chain reports against text_type_id.
    ''' </summary>
    Private Sub validateMandatory()
        'Sub to add a required by validation on the relevant field.

        'Use the standard validate functions
        Dim rValidateText As New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_contract_text", "text_value"))
        rValidateText.MessageTemplate = "A value is required for '{0}'"
        rValidateText.FieldName = Me.GetQualifiedName("text_type_id")
        Dim lookupToTextValue As New TextEntryMandatoryRule
        Me.AddListEntry(New RecordFilterChain(Me, rValidateText, lookupToTextValue))

        ' The required-value rule here, like the numeric one below, sets its display field through
        ' the _fieldName member instead of FieldName.
        Dim rValidateDropDown As New RequiredValueRule(Me, Me.GetQualifiedName("drop_down_item_id"))
        rValidateDropDown._fieldName = Me.GetQualifiedName("text_type_id")
        Dim lookupToDropDown As New DropDownMandatoryRule
        Me.AddListEntry(New RecordFilterChain(Me, rValidateDropDown, lookupToDropDown))

        Dim validateDecimal As New NumericValueRule(Me, Me.GetQualifiedName("numeric_value"))
        validateDecimal._displayNameKey = Me.GetQualifiedName("text_type_id")
        Dim lookupToDecimal As New NoEntryModeRule
        Me.AddListEntry(New RecordFilterChain(Me, validateDecimal, lookupToDecimal))

        ' The bounds are read from the virtual minimum_number and maximum_number, which
        ' OnFlagProcessed adds only when the text type defines them.
        Dim validateInteger As New RangeValidator(Me, Me.GetQualifiedName("numeric_value"), DataNode.QualifyVirtual("cm_contract_text", "minimum_number"), DataNode.QualifyVirtual("cm_contract_text", "maximum_number"))
        validateInteger.DisplayNameOverride = Me.GetQualifiedName("text_type_id")
        Dim lookupToInteger As New NoEntryModeRule
        Me.AddListEntry(New RecordFilterChain(Me, validateInteger, lookupToInteger))

        ' Checks that numeric_value is present; NumericMandatoryRule limits this check to
        ' mandatory numeric entries.
        Dim validateDateString As New RequiredValueRule(Me, Me.GetQualifiedName("numeric_value"))
        validateDateString._fieldName = Me.GetQualifiedName("text_type_id")
        Dim lookupToDateString As New NumericMandatoryRule
        Me.AddListEntry(New RecordFilterChain(Me, validateDateString, lookupToDateString))

        ' The precision limits come from the virtual significant_figures and decimal_places;
        ' decimal_places is always present because OnFlagProcessed defaults it to 0.
        Dim validateNumeric As New SignificantFiguresRule(Me, Me.GetQualifiedName("numeric_value"), DataNode.QualifyVirtual("cm_contract_text", "significant_figures"), DataNode.QualifyVirtual("cm_contract_text", "decimal_places"))
        validateNumeric.ReferenceField = Me.GetQualifiedName("text_type_id")
        Dim lookupToNumeric As New NoEntryModeRule
        Me.AddListEntry(New RecordFilterChain(Me, validateNumeric, lookupToNumeric))
    End Sub
#End Region ' Updaters

#Region "Other Modification"
    Public Overrides Sub OnItemAdded()
        '----------------------------------------------------------------
        ' Add fields 
        '----------------------------------------------------------------

        Me.RegisterDefinition(New TextTypeLookup("cm_contract_text", "text_type_id"))

        ' Both this query and the text type lookup are keyed on text_type_id.
        Me.RegisterDefinition(New PageCountQuery("cm_contract_text", "text_type_id"))

        Me.RegisterDefinition(New DropDownItemLookup("cm_contract_text"))

    End Sub

    Public Overrides Sub OnLoaded()

        ' One resolver is registered with no target, plus one each for the virtual minimum_number
        ' and maximum_number.
        Me.RegisterResolver(New ContractTextField())
        Me.RegisterResolver(New ContractTextField(DataNode.QualifyVirtual("cm_contract_text", "minimum_number")))
        Me.RegisterResolver(New ContractTextField(DataNode.QualifyVirtual("cm_contract_text", "maximum_number")))

    End Sub

    ''' <summary>
    ''' The source name is the text type id as a string, not its title.
    ''' </summary>
    Public Overrides Function GetSourceName() As String
        Return Me.GetStringValue("text_type_id")
    End Function

    ' Translate field to corresponding Document Manager property
    Public Overrides Function MapFieldType(ByVal fieldName As String) As String

        ' Each value column maps to a Document Manager property type that matches its data; any
        ' other field returns an empty string, meaning it has no property.
        If fieldName = Me.GetQualifiedName("text_value") Then
            Return "DMPropertyString"
        ElseIf fieldName = Me.GetQualifiedName("drop_down_item_id") Then
            Return "DMPropertyInteger"
        ElseIf fieldName = Me.GetQualifiedName("numeric_value") Then
            Return "DMPropertyDecimal"
        Else
            Return "" ' Indicates no property (eg, for QC Logs)
        End If

    End Function

    ''' <summary>
    ''' When the record becomes Existing, every value column the entry mode does not use is cleared.
    ''' "T" keeps text, "D" keeps the drop-down and "N" keeps the number; an empty or unknown mode
    ''' clears all three. Example: mode "N" with both text_value and numeric_value set keeps only
    ''' numeric_value.
    ''' </summary>
    Public Overrides Sub OnStateChanged(ByVal changeType As RecordState)
        ' This sub clears the values that the entry mode does not use

        If changeType = RecordState.Existing Then

            Dim entryMode As String = Me.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract_text", "entry_mode"))

            If entryMode <> "T" And Me.HasNamedValue("text_value") Then
                Me.SetValue("text_value", Nothing)
            End If

            If entryMode <> "D" And Me.HasNamedValue("drop_down_item_id") Then
                Me.SetValue("drop_down_item_id", Nothing)
            End If

            If entryMode <> "N" And Me.HasNamedValue("numeric_value") Then
                Me.SetValue("numeric_value", Nothing)
            End If

        End If

    End Sub

#End Region ' Other Modification

#Region "Specialised Validators"

    ''' <summary>
    ''' Returns True only for entry mode "N", whatever mandatory says, so it gates the format, range
    ''' and precision checks that apply to any numeric entry.
    ''' </summary>
    Private NotInheritable Class NoEntryModeRule
        'This class encapsulates the logic for checking whether the entry mode is numeric.
        Inherits TargetFilter

        ''' <summary>
        ''' Virtual function that allows the logic for the dependency mapping to be specified.
        ''' </summary>
        Public Overrides Function IsApplicable(ByVal workItem As DataNode) As Boolean
            If workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString = "N" Then
                Return True
            Else
                Return False
            End If


        End Function
    End Class
    ''' <summary>
    ''' Returns True only when the field is mandatory and the entry mode is "T".
    ''' </summary>
    Private NotInheritable Class TextEntryMandatoryRule
        'This class encapsulates the logic for checking whether a text value is required.
        Inherits TargetFilter

        ''' <summary>
        ''' Virtual function that allows the logic for the dependency mapping to be specified.
        ''' </summary>
        Public Overrides Function IsApplicable(ByVal workItem As DataNode) As Boolean
            Dim mandatoryIsY As Boolean = workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "mandatory")).ToString = "Y"

            If mandatoryIsY And workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString = "T" Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class
    ''' <summary>
    ''' Returns True only when the field is mandatory and the entry mode is "D".
    ''' </summary>
    Private NotInheritable Class DropDownMandatoryRule
        'This class encapsulates the logic for checking whether a drop down value is required.
        Inherits TargetFilter

        ''' <summary>
        ''' Virtual function that allows the logic for the dependency mapping to be specified.
        ''' </summary>
        Public Overrides Function IsApplicable(ByVal workItem As DataNode) As Boolean
            Dim mandatoryIsY As Boolean = workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "mandatory")).ToString = "Y"

            If mandatoryIsY And workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString = "D" Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class
    ''' <summary>
    ''' Returns True only when the field is mandatory and the entry mode is "N".
    ''' </summary>
    Private NotInheritable Class NumericMandatoryRule
        'This class encapsulates the logic for checking whether a numeric value is required.
        Inherits TargetFilter

        ''' <summary>
        ''' Virtual function that allows the logic for the dependency mapping to be specified.
        ''' </summary> 
        Public Overrides Function IsApplicable(ByVal workItem As DataNode) As Boolean
            Dim mandatoryIsY As Boolean = workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "mandatory")).ToString = "Y"

            If mandatoryIsY And workItem.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString = "N" Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

#End Region ' Specialised Validators

End Class
