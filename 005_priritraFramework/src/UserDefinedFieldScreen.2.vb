''' <summary>
''' Builds an edit screen for a user-defined field type and keeps its stored contract values
''' consistent when the field's entry mode changes. InitializeScreen creates the controls and groups
''' them into a general section and three mode-specific sections, and func_texttypescreen enables
''' only the section that matches the current entry mode. OnAutoPostBack reacts to entry-mode and
''' display-format changes, and seeds the drop-down list from existing values when the mode becomes
''' drop-down. ExecuteLoad then queues rows on the DataPersister through prepListSelLine, converting
''' existing contract text rows between text, numeric and drop-down forms, and OnSaveCompleted
''' reloads the drop-down items from the database. RoleTypeNameResolver is a separate lookup that
''' turns a role type number into a display tag.
''' </summary>
Friend NotInheritable Class UserDefinedFieldPage
    Inherits EditScreen

    ''' <summary>
    ''' Editable, sortable list of drop-down items; InitializeScreen creates it, and the postback,
    ''' load and save-completed handlers read or replace its rows.
    ''' </summary>
    Private _dropDownItems As PriorityListControl

    ''' <summary>
    ''' Built lazily by GetNumberOptions and reused for the rest of this page instance; holds the
    ''' stored values "0" to "100" of the maximum length selector.
    ''' </summary>
    Protected NumberOptionsCache As String()

    ''' <summary>
    ''' Built lazily by GetLimitOptions; its entries pair index by index with NumberOptionsCache as
    ''' display names, so the stored value "0" shows as "Unlimited".
    ''' </summary>
    Protected LimitOptionsCache As String()

    ''' <summary>
    ''' Business units offered by the selector; it is only built in the enterprise edition and
    ''' otherwise stays Nothing.
    ''' </summary>
    Protected _restrictedBusUnits As BusUnitList

    ''' <summary>
    ''' Section handles returned by AddSection; func_texttypescreen toggles the three mode-specific
    ''' ones, while _fieldGroup is never toggled.
    ''' </summary>
    Private _fieldGroup As FieldCollection
    Private _textGroup As FieldCollection
    Private _numericGroup As FieldCollection
    Private _dropDownGroup As FieldCollection
    ''' <summary>
    ''' Replacement drop-down rows built when the entry mode switches to drop-down; it is reset to
    ''' Nothing at construction and at the start of ExecuteLoad.
    ''' </summary>
    Private _newItems As DropDownItemTable
    ''' <summary>
    ''' Virtual selector of standard numeric formats; its choice decides whether _displayFormat can
    ''' be typed into.
    ''' </summary>
    Private _formatOption As SelectionField
    Private _displayFormat As TextFieldControl

    ''' <summary>
    ''' Stored values of the format selector, set in InitializeScreen and searched by both
    ''' InitializeScreen and OnAutoPostBack; "CUSTOM" is the choice that leaves the format text free
    ''' to edit.
    ''' </summary>
    Private _formatOptions As String()

    ''' <summary>
    ''' Passes everything to the base screen, then clears the pending drop-down rows and hides the
    ''' toolbar.
    ''' </summary>
    Public Sub New(ByVal node As DataNode, ByVal context As SessionContext, ByVal parentScreen As ScreenBase, ByVal initialMode As ScreenMode)
        MyBase.New(node, context, parentScreen, initialMode)
        _newItems = Nothing
        ShowToolbar = False
    End Sub

    ''' <summary>
    ''' Forwards the whole detail action request to the drop-down item list so that control can
    ''' apply the posted changes to its rows.
    ''' </summary>
    Protected Overrides Sub ProcessDetailAction(ByVal req As System.Web.HttpRequest, ByVal sessId As String, ByVal appName As String, ByVal dataVer As String)
        Me._dropDownItems.HandlePostBack(req)
    End Sub

    ''' <summary>
    ''' The entry mode and display format selectors are both set to post back, so this runs after
    ''' either one changes.
    ''' </summary>
    Protected Overrides Sub OnAutoPostBack(ByVal req As System.Web.HttpRequest, ByVal sessId As String, ByVal appName As String, ByVal dataVer As String)

        ' Seeds the list only on the postback where the edited mode has just become drop-down: the
        ' stored mode is not drop-down, and the drop-down section is still disabled because
        ' func_texttypescreen has not been rerun yet. Once the section is enabled, later postbacks
        ' skip this block and keep the user's edits.
        If Record.GetRawValue("entry_mode").ToString = "D" And Not Definition.GetRawValue("entry_mode").ToString = "D" And Not _dropDownGroup.IsEnabled And Me.Mode = ScreenMode.Edit Then
            ' Loads every contract value stored for this field type so that each distinct one
            ' becomes a starting drop-down item.
            Dim textList As New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("existingText"))
            'Need to add a where clause to load just text for this text type
            textList.FilterByTextType(CInt(Record.GetRawValue("text_type_id")))
            textList.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
            textList.Load()

            Dim tempTexts As New Dictionary(Of String, String)
            Dim tempTextList As New List(Of String)
            Dim tempListEntries As New Dictionary(Of String, List(Of String))
            ' Groups values case-insensitively: the first spelling seen is kept for display, and
            ' every row key is filed under the upper-case form. For example, Red, red and Blue
            ' give the list Red and Blue, with two row keys under RED.
            For Each listEntry As ContractText In textList

                Dim rptText As String
                ' The value is read from the column of the stored mode: numeric when that mode is
                ' N, text otherwise.
                If Definition.GetRawValue("entry_mode").ToString = "N" Then
                    rptText = listEntry.GetRecord().GetResolvedName("numeric_value")
                Else
                    rptText = listEntry.GetRecord().GetText("text_value").ToString
                End If
                Dim uprText As String = rptText.ToUpper
                If Not tempTexts.ContainsKey(uprText) Then
                    tempTexts.Add(uprText, rptText)
                    tempTextList.Add(rptText)
                    tempListEntries.Add(uprText, New List(Of String))
                End If
                tempListEntries(uprText).Add(listEntry.GetKeyValue())
            Next
            ' Sorting makes display order follow the kept spellings; in the example, Blue gets
            ' order 1 and Red order 2.
            tempTextList.Sort()

            Dim displOrder As Integer = 0
            ' Builds a fresh table under the same list name the control uses, so SetItems below
            ' replaces the rows shown.
            _newItems = New DropDownItemTable(Session.GetCurrentConnection(), EntityList.QualifyListName("SelectedDropdownItems"))

            For Each entryText As String In tempTextList
                ' Blank values get no item; instead, their rows have the text and the item link
                ' cleared.
                If entryText.Trim = "" Then
                    'Delete this one (none will exist, but just in case)
                    For Each listEntry As String In tempListEntries(entryText.ToUpper)
                        Dim listItemRow As ContractTextField2 = CType(textList.GetByKey(listEntry).GetRecord(), ContractTextField2)
                        listItemRow.SetValue("text_value", Nothing)
                        listItemRow.SetValue("drop_down_item_id", Nothing)
                    Next
                Else
                    ' Only non-blank values are counted, so orders run 1, 2, 3 without gaps.
                    displOrder += 1
                    ' The row key comes from the control's item numbering and is registered with
                    ' RestoreKey before GetByKey fetches the row for it.
                    Dim rowHandle As String = _dropDownItems.NextItemNumber().ToString
                    _newItems.RestoreKey(rowHandle)
                    Dim newSel As DataFieldBase = _newItems.GetByKey(rowHandle)
                    Dim newRow As DropDownItem2 = CType(newSel.GetRecord(), DropDownItem2)
                    newRow.SetValue("sortingOrder", displOrder)
                    newRow.SetValue("displayName", entryText)
                    newRow.SetValue("active", "Y")
                End If
            Next
            'Make sure the new rowset is loaded to the screen
            _dropDownItems.SetItems(_newItems)

        End If
        ' Recomputed after the seeding check, so that check sees the section state from before
        ' this postback.
        func_texttypescreen()

        ' The application name identifies the posting control; this value belongs to the virtual
        ' format selector.
        If appName = "edit_http://www.priritra.com/ns/data/cm_text_type/virtual#numeric_format_option" Then
            'See if the selected format is one of the standard options

            Dim oldVal As String = Record.GetStringOrEmpty(DataNode.QualifyVirtual("cm_text_type", "numeric_format_option"))
            ' A standard choice such as C is copied into display_format and locked; CUSTOM, or a
            ' value not in the list, unlocks the field and leaves its text as it was.
            If Array.IndexOf(_formatOptions, oldVal) >= 0 And oldVal <> "CUSTOM" Then
                Record.SetValue("display_format", oldVal)
                Me._displayFormat.IsEditable = False
            Else
                Me._displayFormat.IsEditable = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enables exactly one mode section when the entry mode is T, N or D, and none for any other
    ''' value.
    ''' </summary>
    Private Sub func_texttypescreen()
        'Show the settings group that belongs to the entry mode.

        Me._textGroup.IsEnabled = Record.GetRawValue("entry_mode").ToString() = "T"
        Me._numericGroup.IsEnabled = Record.GetRawValue("entry_mode").ToString() = "N"
        Me._dropDownGroup.IsEnabled = Record.GetRawValue("entry_mode").ToString() = "D"

    End Sub

    ''' <summary>
    ''' Builds every control, adds the controls to their sections, and finishes by enabling the
    ''' section for the current mode.
    ''' </summary>
    Public Overrides Sub InitializeScreen()
        Dim ri As TextFieldControl = New TextFieldControl("Field Name", DataNode.QualifyWithHash("cm_text_type", "text_type_title"), Record, True, 50, Session, Me)

        Dim rbu As SelectionField = Nothing

        ' The business unit selector exists only in the enterprise edition; the same check guards
        ' adding it to the section, so a Nothing rbu is never added.
        If Session.Policy.IsEnterpriseEdition() Then
            'Business unit selector
            Dim busView As String = ""
            ' The lock path depends on the screen's default mode; any other mode leaves busView
            ' empty.
            Select Case Me.DefaultMode
                Case ScreenMode.CreateNew
                    busView = Definition.GetNamespacedName() + "/locks/Add"
                Case ScreenMode.DisplayOnly
                    busView = Definition.GetNamespacedName() + "/locks/View"
                Case ScreenMode.Edit
                    busView = Definition.GetNamespacedName() + "/locks/Edit"
            End Select
            ' Units are limited by viewer security and by the session's limiting expression, and
            ' the default group is excluded, before the list is loaded for the selector.
            _restrictedBusUnits = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Session.Options.GetValidLists(busView, ""), SecurityGroup.GroupScope.ByViewerSecurity)
            _restrictedBusUnits.AddLimitingExpression(Session.Options, True)
            _restrictedBusUnits.ExcludeDefaultGroup()
            _restrictedBusUnits.Load()

            rbu = New SelectionField("Business Unit", DataNode.QualifyWithHash("cm_text_type", "bus_unit_id"), Record, True, _restrictedBusUnits, Session, Me)

        End If
        'Entry mode
        Dim rst As SelectionField = New SelectionField("Entry Mode", DataNode.QualifyWithHash("cm_text_type", "entry_mode"), Record, True, New String() {"T", "N", "D"}, New String() {"Text Field", "Numeric Value", "Drop Down List"}, Session, Me)
        ' Posting back on change lets OnAutoPostBack switch sections and seed drop-down items
        ' straight away.
        rst.AutoPostBack = True
        'Counterparty visibility
        Dim vis As SafetyCheckField = New SafetyCheckField("Visible to counterparty", "", DataNode.QualifyWithHash("cm_text_type", "external_visibility"), Record, True, Session, Me)

        'Counterparty field title
        Dim xtitl As TextFieldControl = New TextFieldControl("Counterparty Title", DataNode.QualifyWithHash("cm_text_type", "external_title"), Record, True, 100, Session, Me)

        'Maximum text length
        Dim rtxt As SelectionField = New SelectionField("Maximum length", DataNode.QualifyWithHash("cm_text_type", "max_length"), Record, True, GetNumberOptions(), GetLimitOptions(), Session, Me)

        'User Help
        Dim rhelp As EditableField = New EditableField("User Help", DataNode.QualifyWithHash("cm_text_type", "text_type_descr"), Record, True, 0, Session, Me)

        ' The list is bound to the record's SelectedDropdownItems list and ordered by
        ' sortingOrder. It edits the active column with the codes D, N and Y, shown as Delete,
        ' Inactive and Active; ExecuteLoad treats rows coded D as deletions.
        _dropDownItems = New PriorityListControl("Drop Down Item Configuration", EntityList.QualifyListName("SelectedDropdownItems"), Record, CType(Record.GetItemValue(EntityList.QualifyListName("SelectedDropdownItems")), EntityList), DataNode.QualifyWithHash("cm_drop_down_item", "sortingOrder"), "Availability", DataNode.QualifyWithHash("cm_drop_down_item", "active"), "D", New String() {"D", "N", "Y"}, New String() {"Delete", "Inactive", "Active"}, True, Session, Me)
        _dropDownItems.ConfigureNewItems(DataNode.QualifyWithHash("cm_drop_down_item", "displayName"), True, True, "Y", 50)
        Me._dropDownItems._enableSorting = True

        'Total length for numeric
        Dim numx As EditableTextField = New EditableTextField("Total Length (1-24)", Record.GetQualifiedName("significant_figures"), Record, True, 2, Session, Me)

        'Maximum decimal part for numeric
        Dim numd As EditableTextField = New EditableTextField("Decimal Places (0-6)", Record.GetQualifiedName("decimal_places"), Record, True, 1, Session, Me)

        'Minimum value for numeric
        Dim numm As EditableTextField = New EditableTextField("Minimum Value", DataNode.QualifyWithHash("cm_text_type", "minimum_number"), Record, True, 24, 6, False, "", Session, Me)

        'Maximum value for numeric
        Dim numx2 As EditableTextField = New EditableTextField("Maximum Value", DataNode.QualifyWithHash("cm_text_type", "maximum_number"), Record, True, 24, 6, False, "", Session, Me)

        ' The stored values are the .NET standard numeric format specifiers C, P, F0, E and G,
        ' plus CUSTOM for a hand-written format string.
        _formatOptions = New String() {"C", "P", "F0", "E", "G", "CUSTOM"}
        ' Display names pair index by index with _formatOptions.
        Dim displayNames() As String = {"Currency (C)", "Percentage (P)", "Whole Number (F0)", "Scientific (E)", "General (G)", "Custom"}
        'Numeric value display format
        _formatOption = New SelectionField("Display Format", DataNode.QualifyVirtual("cm_text_type", "numeric_format_option"), Record, True, _formatOptions, displayNames, Session, Me)
        ' Posts back so OnAutoPostBack can copy the choice into display_format and lock or unlock
        ' it.
        _formatOption.AutoPostBack = True
        _formatOption.ShowPrompt = False

        _displayFormat = New TextFieldControl("", DataNode.QualifyWithHash("cm_text_type", "display_format"), Record, True, 20, Session, Me)
        Dim currentval As String = Record.GetText("display_format")
        ' Maps the stored format onto the selector: P selects P and locks the text box, while a
        ' string such as #,##0.00 selects CUSTOM and leaves the box editable.
        If Array.IndexOf(_formatOptions, currentval) >= 0 Then
            'If the value is a simple option then select it and disable the custom screen item
            Record.SetItemValue(DataNode.QualifyVirtual("cm_text_type", "numeric_format_option"), currentval)
            _displayFormat.IsEditable = False
        Else
            'Otherwise select custom and enable the custom screen item
            Record.SetItemValue(DataNode.QualifyVirtual("cm_text_type", "numeric_format_option"), "CUSTOM")
            _displayFormat.IsEditable = True
        End If

        _fieldGroup = AddSection("User Defined Field", "Definition of user defined field")
        _fieldGroup.AddItem(ri)
        If Session.Policy.IsEnterpriseEdition() Then _fieldGroup.AddItem(rbu)
        _fieldGroup.AddItem(rst)
        _fieldGroup.AddItem(rhelp)
        _fieldGroup.AddItem(vis)
        _fieldGroup.AddItem(xtitl)

        _textGroup = AddSection("Text Field Settings", "Configure text field settings")
        _textGroup.AddItem(rtxt)

        _numericGroup = AddSection("Numeric Field Settings", "Configure numeric field settings")
        _numericGroup.AddItem(numx)
        _numericGroup.AddItem(numd)
        _numericGroup.AddItem(numm)
        _numericGroup.AddItem(numx2)
        _numericGroup.AddItem(_formatOption)
        _numericGroup.AddItem(_displayFormat)

        _dropDownGroup = AddSection("Drop Down Items", "Configure items on drop down list")
        _dropDownGroup.AddItem(_dropDownItems)

        ' Sets the initial section visibility from the loaded entry mode.
        func_texttypescreen()

    End Sub

    ''' <summary>
    ''' Queues the rows to save on rl. In edit mode it compares the stored entry mode in Definition
    ''' with the edited one in Record and converts existing contract values to suit the change. With
    ''' no conversion, or when creating, it saves the drop-down items as edited; display-only mode
    ''' queues nothing beyond the validator.
    ''' </summary>
    Protected Overrides Sub ExecuteLoad(ByVal rl As DataPersister, ByVal saveFirst As Boolean)
        ' The validator is registered before anything is queued, including on the saveFirst path.
        rl.AddPreValidator(New FieldTypeChangeValidator(Me.Mode, Definition, Record))
        _newItems = Nothing
        Dim saveDropDownItems As Boolean = False

        ' With saveFirst, the whole drop-down list is saved directly and all conversion below is
        ' skipped.
        If saveFirst Then
            rl.SaveAll(CType(Record.GetItemValue(EntityList.QualifyListName("SelectedDropdownItems")), EntityList), True)
            Return
        End If

        If Me.Mode = ScreenMode.Edit Then
            ' Switch to drop-down: existing values become items, merged with the list the user
            ' edited, and every contract row is linked to its item.
            If Not Definition.GetRawValue("entry_mode").ToString = "D" And Record.GetRawValue("entry_mode").ToString = "D" Then
                Dim existingText As New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("existingText"))
                existingText.FilterByTextType(CInt(Record.GetRawValue("text_type_id")))
                existingText.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
                existingText.Load()
                Dim tempTexts As New Dictionary(Of String, String)
                Dim tempTextList As New List(Of String)
                Dim tempListEntries As New Dictionary(Of String, List(Of String))
                ' Uses the same case-insensitive grouping as OnAutoPostBack, but here a stored
                ' mode of T reads text and any other mode reads the numeric value.
                For Each listEntry As ContractText In existingText
                    Dim rptText As String
                    If Definition.GetRawValue("entry_mode").ToString = "T" Then
                        rptText = listEntry.GetRecord().GetText("text_value").ToString
                    Else
                        rptText = listEntry.GetRecord().GetResolvedName("numeric_value").ToString
                    End If
                    Dim uprText As String = rptText.ToUpper
                    If Not tempTexts.ContainsKey(uprText) Then
                        tempTexts.Add(uprText, rptText)
                        tempTextList.Add(rptText)
                        tempListEntries.Add(uprText, New List(Of String))
                    End If
                    tempListEntries(uprText).Add(listEntry.GetKeyValue())
                Next
                tempTextList.Sort()
                Dim templateDropDownItems As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("SelectedDropdownItems")), EntityList)
                Dim templateDdItemsOrder As New List(Of String)

                Dim templateDdItems As New Dictionary(Of String, DataNode)

                ' Indexes the items already stored for this type by upper-case name, with the
                ' first in sort order winning; these stored rows are reused so their records carry
                ' through the switch.
                For Each tempDdItem As DataFieldBase In templateDropDownItems.GetSortedBy(DataNode.QualifyWithHash("cm_drop_down_item", "sortingOrder"), True)
                    Dim uprDisplay As String = tempDdItem.GetRecord().GetText("displayName")
                    Dim cuprDisplay As String = uprDisplay.ToUpper

                    If Not templateDdItems.ContainsKey(cuprDisplay) Then
                        templateDdItemsOrder.Add(uprDisplay)
                        templateDdItems(cuprDisplay) = tempDdItem.GetRecord()
                    End If
                Next
                'Load all existing items into a list in display order
                Dim displorder As Integer = 0
                Dim dropExtract As EntityList = Me._dropDownItems.GetItems()
                Dim newDropDownItems As New List(Of String)
                Dim newTemplateItems As New Dictionary(Of String, DataNode)
                ' Walks the control's rows, skips those coded D, and renumbers the rest from 1. A
                ' name that matches a stored item reuses the stored row; otherwise the control's
                ' row is saved. With Blue and Green in the control and values Blue and Red, Blue
                ' gets 1, Green gets 2, and Red is added below as 3.
                For Each ddItem As DataFieldBase In dropExtract
                    If ddItem.GetRecord().GetText("active") <> "D" Then 'Ignore deleted rows
                        Dim uprdispName As String = ddItem.GetRecord().GetText("displayName")
                        Dim cuprDisplName As String = uprdispName.ToUpper
                        newDropDownItems.Add(uprdispName)
                        displorder += 1
                        Dim setddItem As DataNode
                        If templateDdItems.ContainsKey(cuprDisplName) Then
                            setddItem = templateDdItems(cuprDisplName)
                        Else
                            setddItem = ddItem.GetRecord()
                        End If
                        setddItem.SetValue("sortingOrder", displorder)
                        prepListSelLine(rl, setddItem)
                        ' Names of active rows must be distinct ignoring case, because
                        ' Dictionary.Add throws ArgumentException on a repeated key.
                        newTemplateItems.Add(cuprDisplName, setddItem)
                    End If
                Next
                ' Any non-blank value with no matching active row becomes a new active item for
                ' this text type, placed after all the control's rows.
                For Each newText As String In tempTextList
                    'New entries will be inserted at the bottom.
                    Dim cnewTextText As String = newText.ToUpper
                    If newText.Trim <> "" AndAlso Not newTemplateItems.ContainsKey(cnewTextText) Then

                        Dim newTextItem As New DropDownItem2(Session.GetCurrentConnection())
                        displorder += 1
                        newTextItem.SetValue("sortingOrder", displorder)
                        newTextItem.SetValue("displayName", newText)
                        newTextItem.SetValue("active", "Y")
                        newTextItem.SetValue("text_type_id", Record.GetRawValue("text_type_id"))

                        prepListSelLine(rl, newTextItem)
                        newDropDownItems.Add(newText)
                        newTemplateItems.Add(cnewTextText, newTextItem)
                    End If
                Next

                ' Stored items whose names no longer appear among the active rows are put into
                ' edit mode and queued, so they are saved with the rest.
                For Each ddItem As String In templateDdItemsOrder
                    Dim cddItem As String = ddItem.ToUpper
                    If Not newTemplateItems.ContainsKey(cddItem) Then
                        'Add in any template items that were deleted in the dropdown list
                        Dim deletedItem As DataNode = templateDdItems(cddItem)
                        deletedItem.BeginEdit()

                        prepListSelLine(rl, deletedItem)
                    End If
                Next
                _newItems = New DropDownItemTable(Session.GetCurrentConnection(), EntityList.QualifyListName("SelectedDropdownItems"))
                ' Each contract row now gets its item: blank values are cleared in all three value
                ' columns, and others are looked up by upper-case value. Every non-blank value is
                ' in newTemplateItems, either as an active row or as an item added above, so the
                ' lookup always finds its key.
                For Each textvalue As String In tempTextList
                    If textvalue.Trim = "" Then
                        'Delete all entries with this name
                        For Each listEntry As String In tempListEntries(textvalue.ToUpper)
                            Dim listItemRow As ContractTextField2 = CType(existingText.GetByKey(listEntry).GetRecord(), ContractTextField2)
                            listItemRow.SetValue("text_value", Nothing)
                            listItemRow.SetValue("numeric_value", Nothing)
                            listItemRow.SetValue("drop_down_item_id", Nothing)
                            prepListSelLine(rl, listItemRow)
                        Next
                    Else
                        For Each listEntry As String In tempListEntries(textvalue.ToUpper)
                            Dim listItemRow As ContractTextField2 = CType(existingText.GetByKey(listEntry).GetRecord(), ContractTextField2)
                            'Get the display text from the list item to look it up on the dropdown list
                            Dim lookupKey As String
                            If Definition.GetRawValue("entry_mode").ToString = "T" Then
                                lookupKey = listItemRow.GetText("text_value").ToString.ToUpper
                            Else
                                lookupKey = listItemRow.GetResolvedName("numeric_value").ToString.ToUpper
                            End If

                            listItemRow.SetDropDownItem(CType(newTemplateItems(lookupKey), DropDownItem2))
                            prepListSelLine(rl, listItemRow)
                        Next
                    End If
                Next
            ElseIf Definition.GetRawValue("entry_mode").ToString = "D" And Not Record.GetRawValue("entry_mode").ToString = "D" Then

                ' Switch away from drop-down: each linked row takes its item's display name as a
                ' numeric or text value, depending on the new mode; if the item key is not in the
                ' list, Nothing is passed instead.
                Dim existingText As New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("existingText"))
                existingText.FilterByTextType(CInt(Record.GetRawValue("text_type_id")))
                existingText.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
                existingText.Load()
                Dim ddItemRows As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("SelectedDropdownItems")), EntityList)
                For Each textEntry As ContractText In existingText
                    Dim ctext As ContractTextField2 = CType(textEntry.GetRecord(), ContractTextField2)
                    If ctext.HasNamedValue("drop_down_item_id") Then
                        Dim textDdItem As DataFieldBase = ddItemRows.GetByKey(ctext.GetRawValue("drop_down_item_id").ToString)
                        Dim dispText As String = Nothing
                        If textDdItem IsNot Nothing Then
                            dispText = textDdItem.GetRecord().GetRawValue("displayName").ToString
                        End If
                        If Record.GetRawValue("entry_mode").ToString = "N" Then
                            ctext.SetNumericValue(dispText)
                        Else
                            ctext.SetTextValue(dispText)
                        End If

                        prepListSelLine(rl, ctext)
                    End If
                Next
                ' The source and list entries of each item are cleared before the whole item list
                ' is saved.
                For Each ddItem As DataFieldBase In ddItemRows
                    ddItem.GetRecord().ClearSourceEntries()
                    ddItem.GetRecord().ClearListEntries()
                Next
                rl.SaveAll(ddItemRows, True)
            ElseIf Definition.GetRawValue("entry_mode").ToString = "T" And Record.GetRawValue("entry_mode").ToString = "N" Then
                ' Text to numeric: each stored text is passed unchanged to SetNumericValue.
                Dim existingText As New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("existingText"))
                existingText.FilterByTextType(CInt(Record.GetRawValue("text_type_id")))
                existingText.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
                existingText.Load()
                For Each textEntry As ContractText In existingText
                    Dim ctext As ContractTextField2 = CType(textEntry.GetRecord(), ContractTextField2)
                    If ctext.HasNamedValue("text_value") Then
                        ctext.SetNumericValue(CStr(ctext.GetRawValue("text_value")))
                        prepListSelLine(rl, ctext)
                    End If
                Next
            ElseIf Definition.GetRawValue("entry_mode").ToString = "N" And Record.GetRawValue("entry_mode").ToString = "T" Then
                ' Numeric to text: the resolved name of each numeric value becomes the text.
                Dim existingText As New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("existingText"))
                existingText.FilterByTextType(CInt(Record.GetRawValue("text_type_id")))
                existingText.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
                existingText.Load()
                For Each textEntry As ContractText In existingText
                    Dim ctext As ContractTextField2 = CType(textEntry.GetRecord(), ContractTextField2)
                    If ctext.HasNamedValue("numeric_value") Then
                        ctext.SetTextValue(ctext.GetResolvedName("numeric_value"))
                        prepListSelLine(rl, ctext)
                    End If
                Next
            Else
                ' An unchanged mode, or a change not covered above, saves the drop-down items as
                ' edited.
                saveDropDownItems = True
            End If
        ElseIf Me.Mode = ScreenMode.CreateNew Then
            saveDropDownItems = True
        End If

        If saveDropDownItems Then
            For Each rlsbj As DataFieldBase In CType(Record.GetItemValue(EntityList.QualifyListName("SelectedDropdownItems")), EntityList)
                ' Reconciles record state with the active code: a modified row coded D becomes
                ' Deleted, and a Deleted row whose code is no longer D becomes Modified again.
                If rlsbj.GetRecord().GetRawValue("active").ToString = "D" And rlsbj.GetRecord().State = RecordState.Modified Then
                    rlsbj.GetRecord().State = RecordState.Deleted
                ElseIf Not rlsbj.GetRecord().GetRawValue("active").ToString = "D" And rlsbj.GetRecord().State = RecordState.Deleted Then
                    rlsbj.GetRecord().State = RecordState.Modified
                End If
                'Save unchanged items that have a display name and all changed items
                If (rlsbj.GetRecord().State = RecordState.Unchanged And rlsbj.GetRecord().HasNamedValue("displayName")) Or Not rlsbj.GetRecord().State = RecordState.Unchanged Then
                    ' Unchanged rows are still queued when they have a display name; only
                    ' unchanged rows without one are skipped.
                    prepListSelLine(rl, rlsbj.GetRecord())
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stamps the edited entry mode onto the row's virtual entry_mode item and then queues the row,
    ''' so every row queued through here carries the mode being saved.
    ''' </summary>
    Private Sub prepListSelLine(ByVal rl As DataPersister, ByVal newObj As DataNode)
        'Copy the current entry mode onto the row and add it to the save list
        Dim entryModeName As String = newObj.GetVirtualName("entry_mode")
        newObj.SetItemValue(entryModeName, Record.GetRawValue("entry_mode"))
        rl.AddEntry(newObj)
    End Sub

    ''' <summary>
    ''' After the save, the items for this type are reloaded from the database and replace the
    ''' control's rows, so the control shows what was stored rather than the rows edited before the
    ''' save.
    ''' </summary>
    Protected Overrides Sub OnSaveCompleted()
        'Reload the drop down items of this text type
        Dim newTextRows As New DropDownItemTable(Session.GetCurrentConnection(), EntityList.QualifyListName("SelectedDropdownItems"))
        newTextRows.FilterByTextTypeId(CInt(Me.Record.GetRawValue("text_type_id")))
        newTextRows.Load()
        _dropDownItems.SetItems(newTextRows)

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "User Defined Field Maintenance Screen"
    End Function

    ''' <summary>
    ''' The loop produces "0,1,...,100", which Split turns into 101 strings; the array is built only
    ''' on the first call for each page instance.
    ''' </summary>
    Protected Function GetNumberOptions() As String()
        'create an array of the numbers 0 to 100
        If NumberOptionsCache Is Nothing Then
            Dim q As Integer
            Dim p As New Text.StringBuilder(300)
            p.Append("0")
            For q = 1 To 100
                p.Append("," + q.ToString)
            Next
            NumberOptionsCache = p.ToString.Split(",".ToCharArray)
        End If
        Return NumberOptionsCache
    End Function

    ''' <summary>
    ''' Gives the same count as GetNumberOptions, 101 entries, so index 0 pairs the value 0 with
    ''' Unlimited and every other index shows its own number.
    ''' </summary>
    Protected Function GetLimitOptions() As String()
        'create an array of Unlimited and the numbers 1 to 100
        If LimitOptionsCache Is Nothing Then
            Dim q As Integer
            Dim p As New Text.StringBuilder(300)
            p.Append("Unlimited")
            For q = 1 To 100
                p.Append("," + q.ToString)
            Next
            LimitOptionsCache = p.ToString.Split(",".ToCharArray)
        End If
        Return LimitOptionsCache
    End Function

End Class

'Displays the name of the role type whose number is held in the field
Friend NotInheritable Class RoleTypeNameResolver
    Inherits CachedLookup

    ''' <summary>
    ''' Column name used when reading cm_role_type by number; the constructor sets it to fname.
    ''' </summary>
    Protected RoleType As String
    Public Sub New(ByVal tableName As String, ByVal fname As String)
        MyBase.New(DataNode.QualifyWithHash(tableName, fname))
        RoleType = fname
    End Sub
    ''' <summary>
    ''' Returns an empty string unless dataval is a non-empty String. That string goes through CInt,
    ''' so text that is not a number raises InvalidCastException instead of returning empty.
    ''' </summary>
    Protected Overrides Function ResolveValue(ByVal dataval As Object, ByVal node As DataNode) As String
        Dim texto As String = ""
        If TypeOf dataval Is String AndAlso Not String.IsNullOrEmpty(CStr(dataval)) Then

            ' Reads by number through a query builder on the node's owner; the first row, if there
            ' is one, supplies the source tag, and the reader is closed after the read.
            With New QueryBuilder(node.Owner)
                Dim [oR] As IDataReader = .ReadByNumber("cm_role_type", RoleType, CInt(dataval))
                If [oR].Read() Then
                    'If the read fails then the table doesn't contain the number
                    Dim xraux As RoleType = New RoleType(node.Owner, [oR])
                    texto = xraux.GetSourceTag()
                End If
                [oR].Close()
            End With
        End If

        Return texto
    End Function

End Class
