' Builds a menu link button from a menu item record, and a paged entry item that walks a contract
' type's configured text fields one field per page. The file also holds a version list and two
' record types. MenuButton reads the title, description, action ref and action type from its
' MenuItem2's record while it is being constructed, and derives its ID, CSS class and command
' argument from them. ContractTextFieldList keeps its state in _selectedFields, _currentIndex and
' _lastIndex. LoadItems loads the fields once through LoadTextFields, IsVisible and IsComplete
' step through and test the index, GetMessages persists the current field, and Initialize and
' Resize reset or rewind. DmVersionList builds items only from a data reader, and the two record
' classes supply key parts, tags and, for security groups, a business unit id.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Friend NotInheritable Class MenuButton
    Inherits LinkButton

    ' the entity that determines this button's appearance and behaviour
    Public MenuSource As MenuItem2

    ' CSS class
    Protected CssClassOverride As String = ""

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal aMenu As MenuItem2)
        MyBase.New()

        MenuSource = aMenu
        ' Uses the plain button style, so the CSS class is mainmenubutton and the generated ID
        ' gets no prefix.
        setUpButton(standardButtonType.button)
    End Sub
    Public Sub New(ByVal aMenu As MenuItem2, ByVal buttonType As standardButtonType)
        MyBase.New()

        MenuSource = aMenu
        setUpButton(buttonType)
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub setUpButton(ByVal buttonType As standardButtonType)
        ' For a button type not handled below, the prefix stays empty and CssClass keeps whatever
        ' value LinkButton already had.
        Dim idPrefix As String = ""

        ' Example: a topLevelMenu button for a standard action with menu key 12 gets class
        ' toplevelmenubutton and ID "mainmenumenu_12".
        Select Case buttonType
            Case standardButtonType.button
                Me.CssClass = "mainmenubutton"
                idPrefix = ""
            Case standardButtonType.topLevelMenu
                Me.CssClass = "toplevelmenubutton"
                idPrefix = "mainmenu"
            Case standardButtonType.submenu
                Me.CssClass = "sublevelmenubutton"
                idPrefix = "mainmenu"
        End Select

        ' setUpButton is called only from the constructors, while this field still holds its
        ' initial empty string, so in practice the class chosen above stands and SetCssClass
        ' changes it later.
        If CssClassOverride.Length > 0 Then
            Me.CssClass = CssClassOverride
        End If

        ' The nobr wrapper keeps the title on one line in the rendered link.
        Me.Text = "<nobr>" & MenuSource.GetRecord().GetRawValue("menu_item_title").ToString & "</nobr>"
        Me.ToolTip = MenuSource.GetRecord().GetRawValue("menu_item_descr").ToString
        Me.CommandArgument = MenuSource.GetRecord().GetActionRef()

        ' When the button is clicked, the Command event passes this action type string and the
        ' CommandArgument to the handler, which uses them to dispatch the click.
        Me.CommandName = MenuSource.GetRecord().GetActionType().ToString()

        ' A standard action uses its menu key as the command argument, replacing the action ref
        ' set above. Basic-edit and return buttons keep the action ref.
        If (MenuSource.IsStandardAction()) Then
            Me.ID = idPrefix & "menu_" & MenuSource.GetMenuKey()
            CommandArgument = MenuSource.GetMenuKey()
        ElseIf MenuSource.GetActionType() = MenuItemKind.basicEdit Then
            Me.ID = idPrefix & "edit_" & MenuSource.GetRecord().GetActionRef()
        ElseIf MenuSource.GetActionType() = MenuItemKind.returnToPrevious Then
            ' Any other action type leaves ID unset, so the page assigns the control's ID itself.
            Me.ID = idPrefix & "return_" & MenuSource.GetRecord().GetActionRef()
        End If

    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub SetCssClass(ByVal css As String)
        ' CssClass is also set directly, because setUpButton has already run in the constructor
        ' and will not reapply the stored value.
        CssClassOverride = css
        Me.CssClass = css
    End Sub
End Class

''' <summary>
''' A PersistentItem page that shows a contract's selectable text fields one at a time and saves the
''' field being shown.
''' </summary>
Friend NotInheritable Class ContractTextFieldList
    Inherits PersistentItem

    ''' <summary>
    ''' The contract record; it supplies contract_type_id and holds the ContractTextFields list that
    ''' the entry pages edit.
    ''' </summary>
    Protected Record As DataNode

    Protected Session As SessionContext

    Protected ViewContext As ScreenBase

    ''' <summary>
    ''' Contract types, looked up by the record's contract_type_id.
    ''' </summary>
    Protected Store As ContractTypeCollection

    Protected ResultSet As ContractText2

    ' ArrayList containing list of ContractTextField ids; these are the ids of
    ' the ContractTextFields that are to be entered via the entryCollection.
    Protected _selectedFields As Collections.ArrayList

    ' tracks the current record being displayed
    Protected _currentIndex As Integer = -1

    ''' <summary>
    ''' Index of the final selected field, or -1 when none have been loaded; IsVisible and
    ''' IsComplete compare the current index against it.
    ''' </summary>
    Protected _lastIndex As Integer = -1

    ''' <summary>
    ''' Set by LoadTextFields and cleared by Initialize, so the field list is rebuilt only after a
    ''' reset.
    ''' </summary>
    Protected _isLoaded As Boolean = False

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal aRecord As DataNode, ByVal aStore As ContractTypeCollection, ByVal aSession As SessionContext, ByVal aViewContext As ScreenBase)
        Record = aRecord
        Store = aStore
        Session = aSession
        ViewContext = aViewContext
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function LoadItems() As System.Collections.IEnumerable
        Dim returnArray As New Collection

        If Not _isLoaded Then
            ' first time only
            LoadTextFields()
        End If

        ' The contract type is used here only to name the type in the message shown when no fields
        ' apply.
        Dim contractType As ContractTypeRecord2 = CType(Store.GetByKey(Record.GetRawValue("contract_type_id").ToString).GetRecord(), ContractTypeRecord2)

        ' The index stays at -1 when no fields were selected, so the page shows a single help
        ' control that displays the message on a throwaway Contract2.
        If CurrentIndex() < 0 Then
            Dim fa As New Contract2(Session.Options, Session.GetCurrentConnection())
            fa.SetItemValue("justadummy", "No text fields are configured for this type of contract (" & contractType.GetSourceTag() & ")")
            returnArray.Add(New EditFieldHelpControl("", "justadummy", fa, Session, ViewContext))
        Else
            ' the list of contract text fields held by the record: that is, the business
            ' objects that map to the contract_text table
            Dim contractDetailsList As ContractText2 = CType(Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), ContractText2)

            Dim thisTextFieldClassDef As ContractTextField2
            Dim textFieldKey As String
            ' The selected key is first resolved to the list entry's key value, and that key then
            ' gives the field record that the controls bind to.
            textFieldKey = contractDetailsList.GetByKey(_selectedFields.Item(CurrentIndex()).ToString).GetKeyValue()
            thisTextFieldClassDef = CType(contractDetailsList.GetByKey(textFieldKey).GetRecord(), ContractTextField2)

            ' When max_length is absent, the limit defaults to 50; a configured value of 0 selects
            ' EditableField instead of a length-limited TextFieldControl.
            Dim maxLength As Integer = 50
            If (thisTextFieldClassDef.HasValue(DataNode.QualifyVirtual("cm_contract_text", "max_length"))) Then
                maxLength = CInt(thisTextFieldClassDef.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "max_length")))
            End If

            ' Entry modes T (text), N (numeric) and D (drop-down) each get an entry control; any
            ' other code gets only the help and warning controls.
            Dim entryMode As String = thisTextFieldClassDef.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString

            ' display the current record

            If entryMode = "T" Then
                ' text field
                If maxLength = 0 Then
                    returnArray.Add(New EditableField(thisTextFieldClassDef.GetDecodedString("text_type_id"), DataNode.QualifyWithHash("cm_contract_text", "text_value"), thisTextFieldClassDef, True, 0, Session, ViewContext))
                Else
                    returnArray.Add(New TextFieldControl(thisTextFieldClassDef.GetDecodedString("text_type_id"), DataNode.QualifyWithHash("cm_contract_text", "text_value"), thisTextFieldClassDef, True, maxLength, Session, ViewContext))
                End If

            ElseIf entryMode = "N" Then

                ' Numeric entry is shaped by the field's significant_figures and decimal_places
                ' values.
                returnArray.Add(New EditableTextField(thisTextFieldClassDef.GetDecodedString("text_type_id"), DataNode.QualifyWithHash("cm_contract_text", "numeric_value"), CType(thisTextFieldClassDef, DataNode), True, CInt(thisTextFieldClassDef.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "significant_figures"))), CInt(thisTextFieldClassDef.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"))), True, "", _
                                Session, ViewContext))

            ElseIf thisTextFieldClassDef.GetItemValue(DataNode.QualifyVirtual("cm_contract_text", "entry_mode")).ToString = "D" Then
                ' drop-down -- first thing is to create the list of drop-down items for this text type

                Dim drpDwn As New DropDownItemTable(Session.GetCurrentConnection(), EntityList.QualifyListName("DropDownItems"))
                ' The text type id filters the drop-down items, and the field's stored
                ' drop_down_item_id, or Nothing when the field has none, is passed along with it.
                Dim ddItId As Int32 = CInt(thisTextFieldClassDef.GetRawValue("text_type_id"))
                Dim dropDownItemId As System.Nullable(Of System.Int32) = Nothing
                If thisTextFieldClassDef.HasNamedValue("drop_down_item_id") Then
                    dropDownItemId = Convert.ToInt32(thisTextFieldClassDef.GetRawValue("drop_down_item_id"))
                End If
                drpDwn.FilterActiveDropDownItems(ddItId, dropDownItemId)
                drpDwn.Load()
                Dim entryField As New SelectionField(thisTextFieldClassDef.GetDecodedString("text_type_id"), DataNode.QualifyWithHash("cm_contract_text", "drop_down_item_id"), CType(thisTextFieldClassDef, DataNode), True, _
                    CType(drpDwn, EntityList), Session, ViewContext)
                entryField.ShowPrompt = True
                returnArray.Add(entryField)

            End If

            ' Display the label, indicating which Type of text box is with the text box.
            returnArray.Add(New EditFieldHelpControl("", DataNode.QualifyWithHash("cm_contract_text", "text_type_id"), thisTextFieldClassDef, Session, ViewContext))

            ' The warning control is added only when the field has a non-empty default name.
            If Not String.IsNullOrEmpty(thisTextFieldClassDef.GetDefaultName()) Then
                returnArray.Add(New EditFieldWarning("", CType(thisTextFieldClassDef, DataNode), Session, ViewContext))
            End If
        End If

        Return returnArray
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Sub LoadTextFields()
        ' Set before loading starts, so LoadItems does not call this again until Initialize clears
        ' the flag, even if loading throws.
        _isLoaded = True

        Dim dataToBeCapturedList As ContractText2
        Dim contractType As ContractTypeRecord2 = CType(Store.GetByKey(Record.GetRawValue("contract_type_id").ToString).GetRecord(), ContractTypeRecord2)

        ' if the record doesn't have a list of contract text fields, create one
        If Not Record.HasValue(EntityList.QualifyListName("ContractTextFields")) Then
            ' The new list is attached under the same qualified name that LoadItems and
            ' GetMessages read, so they find it later.
            dataToBeCapturedList = New ContractText2(Session.GetCurrentConnection(), EntityList.QualifyListName("ContractTextFields"))
            Record.AddChild(New XmlBackedProperty(EntityList.QualifyListName("ContractTextFields"), CType(dataToBeCapturedList, EntityList)))
        Else
            dataToBeCapturedList = CType(Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), ContractText2)
        End If
        dataToBeCapturedList.SetContractTypeId(CInt(Record.GetRawValue("contract_type_id")))

        Dim selectableItem As DataFieldBase
        ' The contract type's configured text fields; the capacity is sized to their count.
        Dim llc As EntityList = CType(contractType.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList)
        _selectedFields = New Collections.ArrayList(llc.Count)

        ' whether it is text, drop-down, numeric (etc. entry method)
        Dim entryMode As String

        ' whether it is a selectable, required, non-selectable
        ' field
        Dim selectability As String

        ' Sorting by sortingOrder fixes the order in which the fields are paged.
        For Each selectableItem In llc.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder"), True)
            entryMode = "N"
            ' Both values default to "N", so an item with no selectionOption is left out.
            selectability = "N"

            If selectableItem.GetRecord().HasValue(DataNode.QualifyWithHash("cm_contract_type_text", "selectionOption")) Then
                selectability = selectableItem.GetRecord().GetItemValue(DataNode.QualifyWithHash("cm_contract_type_text", "selectionOption")).ToString
                If (selectability = "R") Then
                    entryMode = "Y"
                End If
            End If

            ' only consider required and optional fields. Non-selectable fields are not added to the
            ' list for data capture
            If selectability <> "N" And selectability <> "Y" Then
                ' Example: selectionOption values R, N, R keep the first and third keys, giving
                ' _currentIndex 0 and _lastIndex 1.
                _selectedFields.Add(selectableItem.GetKeyValue())

                ' if this has not already been added to the applicable text
                ' field list, add it now
                If Not dataToBeCapturedList.ContainsKey(selectableItem.GetKeyValue()) Then
                    ' Entries that already exist are left alone, so values already entered survive
                    ' a reload.
                    dataToBeCapturedList.RestoreKey(selectableItem.GetKeyValue())
                End If
            End If
        Next

        If _selectedFields.Count > 0 Then
            ' An array produced by ToArray is zero-based, so this sets the index to 0 and
            ' _lastIndex to Count - 1.
            SetCurrentIndex(_selectedFields.ToArray.GetLowerBound(0))
            _lastIndex = _selectedFields.ToArray.GetUpperBound(0)
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetTitle() As String
        Return "Contract Detail Entry"
    End Function


#Region "Navigating values only"
    ''' <summary>
    ''' Returns True once the last field is reached; otherwise it moves to the next field and
    ''' returns False. Example: with _lastIndex 2, index 0 becomes 1 and the call returns False,
    ''' while index 2 returns True. With no fields, -1 &gt;= -1 returns True.
    ''' </summary>
    Public Overrides Function IsVisible() As Boolean
        Dim i As Integer = CurrentIndex()

        If i >= _lastIndex Then
            Return True
        End If

        SetCurrentIndex(CurrentIndex() + 1)

        Return False
    End Function

    ''' <summary>
    ''' With no fields, both values are -1, so this returns True.
    ''' </summary>
    Public Overrides Function IsComplete() As Boolean
        Dim i As Integer = CurrentIndex()

        ' Finish is offered only on the last field.
        Return i = _lastIndex
    End Function


    ' returns a list of all data in the form
    Public Overrides Function GetMessages() As ItemCollection
        Dim result As ItemCollection

        ' Only the field at the current index is checked. The three value columns are passed as
        ' the populated fields. With no fields, an empty persister is applied so a result is always
        ' returned.
        If _lastIndex > -1 Then
            Dim contractDetailsList As ContractText2 = CType(Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), ContractText2)
            ' The field record is found through the key at the current index, so the index must
            ' lie between 0 and _lastIndex here.
            Dim currentText As ContractTextField2 = CType(contractDetailsList.GetByKey(_selectedFields(CurrentIndex()).ToString).GetRecord(), ContractTextField2)
            Dim persister As New DataPersister(Session.GetCurrentConnection(), False)
            persister.AddEntry(currentText)
            With persister
                .SetPopulatedFields(New String() {DataNode.QualifyWithHash("cm_contract_text", "numeric_value"), DataNode.QualifyWithHash("cm_contract_text", "text_value"), DataNode.QualifyWithHash("cm_contract_text", "drop_down_item_id")})
            End With
            ' Only the one field added above, limited to its three value columns, is written.
            result = persister.ApplyChanges()
        Else
            Dim emptyPersister As New DataPersister(Session.GetCurrentConnection(), False)
            result = emptyPersister.ApplyChanges()
        End If

        Return result
    End Function

    ''' <summary>
    ''' Replaces the list with an empty one bound to the record's owner and clears the flags. The
    ''' next LoadItems then rebuilds _selectedFields and adds the keys again.
    ''' </summary>
    Public Overrides Sub Initialize()
        'First remove all items stored by this entity
        Dim thisAppText As New ContractText2(Record.Owner, EntityList.QualifyListName("ContractTextFields"))
        Record.SetItemValue(EntityList.QualifyListName("ContractTextFields"), thisAppText)

        _isLoaded = False
        _lastIndex = -1
        SetCurrentIndex(-1)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub Resize(ByVal mode As Integer)
        ' Mode 1 fully resets the page. Any other mode rewinds to the first field without
        ' reloading, and does nothing if the fields were never loaded.
        If mode = 1 Then
            Initialize()
        Else
            If _selectedFields IsNot Nothing Then
                If _selectedFields.Count > 0 Then
                    SetCurrentIndex(_selectedFields.ToArray.GetLowerBound(0))
                Else
                    SetCurrentIndex(-1)
                End If
            End If
        End If
    End Sub
#End Region


#Region "get, set accessor methods"
    ' getter and setter for the current index
    Protected Function CurrentIndex() As Integer
        ' All reads and writes of the current index go through this getter and SetCurrentIndex.
        Return _currentIndex
    End Function
    Protected Sub SetCurrentIndex(ByVal index As Integer)
        _currentIndex = index
    End Sub
#End Region
End Class

Friend NotInheritable Class DmVersionList
    Inherits EntityList

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal appObject As DbConnectionSettings, ByVal propertyName As String)
        ' Binds the list to the dm_version table.
        MyBase.New(appObject, propertyName, "dm_version")
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        ' Items can only be created from a data reader; creating one with no parameters throws.
        Throw New Exception("DMVersionList: Can't call createListItem() with no parameters")
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Function CreateEntity(ByVal dr As IDataReader) As DataFieldBase
        ' Each reader row becomes a VersionListItem on this list's connection.
        Return New VersionListItem(_database, dr)
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Function CreateInstance() As EntityList
        ' An empty copy of this list cannot be made; this always throws.
        Throw New Exception("DMVersionList: Can't call getEmptyList()")
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetListKeyNamespace() As String
        ' Items in the list are keyed by their currentVersion value.
        Return DataNode.QualifyWithHash("dm_version", "currentVersion")
    End Function
End Class

Friend NotInheritable Class UserSettingRecord
    Inherits DataNode

    Public Sub New(ByVal appObject As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(appObject)
        ' A record read from the reader starts as unchanged, since it matches the stored row.
        State = RecordState.dsUnchanged
        LoadFromReader(dr)
    End Sub

    Public Sub New(ByVal appObject As DbConnectionSettings)
        MyBase.New(appObject)
        ' A record built without a reader has an unknown state until it is loaded or populated.
        State = RecordState.dsUnknown
    End Sub


    Public Overrides Function GetKind() As String
        Return "User Setting"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "app_user_setting"
    End Function

    Public Overrides Function GetSourceTag() As String
        ' The setting code serves as the record's display tag.
        Return (GetRawValue("setting_code").ToString)
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetPathParts() As String()
        ' A setting is identified by the combination of application, user and setting code.
        GetPathParts = New String() {"app_id", _
        "user_id", "setting_code"}
    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetPathSegments() As String()
        ' An empty array: this record contributes no path segments.
        Return New String() {}
    End Function
End Class

Friend NotInheritable Class SecurityGroupRecord
    Inherits UserGroup

    Public Sub New(ByVal appObject As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(appObject, dr)
    End Sub

    Public Sub New(ByVal appObject As DbConnectionSettings)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetSourceTag() As String
        ' The decoded sec_group_id serves as the group's tag.
        Return GetDecodedString("sec_group_id")
    End Function

    Public Overrides Sub OnInitialized()
        MyBase.OnInitialized()
        ' The business unit security list is attached after the base initialisation has run.
        AddListEntry(New BusinessUnitSecurity(Me))
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetBusUnitId() As Integer
        ' Prefers sec_group_id and falls back to bus_unit_id; when neither is present, the
        ' function returns the Integer default of 0. Example: a record with only bus_unit_id 7
        ' returns 7.
        If HasNamedValue("sec_group_id") Then
            GetBusUnitId = CInt(GetRawValue("sec_group_id"))
        ElseIf HasNamedValue("bus_unit_id") Then
            GetBusUnitId = CInt(GetRawValue("bus_unit_id"))
        End If
    End Function
End Class
