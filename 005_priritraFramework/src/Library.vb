' Holds several small framework classes: a validation rule, field and lookup types, two screens, a
' configuration setting, a process record wrapper and a contact record. FieldTypeChangeValidator
' compares the old and new versions of a contract text-type record and refuses an entry-mode
' change when existing contract values would not fit the new mode. FieldTypeLabel turns the same
' T, D and N entry-mode codes into display labels. ScreenFunctionPanel lays out a content area
' above an Exit button, and routes the "return" action back while passing other actions to
' subclasses. ContactPerson sets defaults and registers the key, required-field, email and
' delete-dependency rules that govern a co_contact row.
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Holds the old and new text-type records and the screen mode for one check; message keeps the
''' text built by the most recent failing check and is what GetMessage returns.
''' </summary>
Friend NotInheritable Class FieldTypeChangeValidator
    Inherits ValidationRule
    Private mode As ScreenMode
    Private oldContractText As DataNode
    Private newContractText As DataNode
    ''' <summary>
    ''' Stays Nothing when Validate passes, including every call made outside Edit mode, so
    ''' GetMessage returns Nothing in those cases.
    ''' </summary>
    Private message As String = Nothing

    Public Sub New(ByVal mode As ScreenMode, ByVal oldContractText As DataNode, ByVal newContractText As DataNode)
        Me.mode = mode
        Me.oldContractText = oldContractText
        Me.newContractText = newContractText
    End Sub

    Public Overrides Function GetMessage() As String
        Return Me.message
    End Function

    ''' <summary>
    ''' At most one of the three branches runs, chosen by the first matching transition into D, N or
    ''' T; each one loads every existing contract text of the new record's text type and collects
    ''' the contract ids that would break.
    ''' </summary>
    Public Overrides Function Validate(ByVal formContext As ItemCollection, ByVal connection As System.Data.OleDb.OleDbConnection, ByVal transaction As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim valid As Boolean = True

        ' Currently Checks only apply when editing a contract
        If Me.mode <> ScreenMode.Edit Then
            Return True
        End If

        ' Check if entry mode has changed (this is done first as it prevents the other rules being evaluated)
        If Me.oldContractText.GetRawValue("entry_mode").ToString() <> "D" And Me.newContractText.GetRawValue("entry_mode").ToString() = "D" Then
            Dim affectedContracts As New System.Collections.Generic.List(Of Integer)

            Dim contractTexts As New ContractText2(Me.oldContractText.Owner, EntityList.QualifyListName("existingText"))
            contractTexts.FilterByTextType(CInt(Me.newContractText.GetRawValue("text_type_id")))
            ' Each branch assigns this column before calling Load on the list, in the same way.
            contractTexts.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
            contractTexts.Load()
            For Each contractText As ContractText In contractTexts
                Dim value As String
                ' The branch condition rules out an old mode of D, so the Else case reads
                ' numeric_value for a field that was not a text field.
                If Me.oldContractText.GetRawValue("entry_mode").ToString() = "T" Then
                    value = contractText.GetRecord().GetText("text_value").ToString().Trim()
                Else
                    value = contractText.GetRecord().GetText("numeric_value").ToString().Trim()
                End If
                ' The comparison uses the trimmed value: a 51-character text flags its contract,
                ' while exactly 50 characters passes.
                If value.Length > 50 Then
                    affectedContracts.Add(CInt(contractText.GetRecord().GetRawValue("contract_id")))
                End If
            Next
            ' Integer ids sort numerically, so contracts 12, 7 and 30 are listed as 7,12,30.
            affectedContracts.Sort()
            If affectedContracts.Count > 0 Then
                valid = False
                ' For contracts 7 and 12 this gives "...truncate values for 2 contracts. Affected
                ' contracts: 7,12". This branch does not call AddMessage, so the text is only
                ' available through GetMessage.
                message = "Converting this user defined field to a drop-down list would truncate values for " + affectedContracts.Count.ToString() + " contract"
                If affectedContracts.Count > 1 Then
                    message += "s"
                End If
                message += ". Affected contracts: " + affectedContracts(0).ToString()
                For index As Integer = 1 To affectedContracts.Count - 1
                    message += "," + affectedContracts(index).ToString()
                Next
            End If

        ElseIf Me.oldContractText.GetRawValue("entry_mode").ToString() <> "N" And Me.newContractText.GetRawValue("entry_mode").ToString() = "N" Then
            ' Check if the column has been converted to numeric data
            ' check for
            '   1 value that can't be converted to numeric
            '   2 values below minumum value
            '   3 values above maximum value

            Dim contractsNonNumeric As New System.Collections.Generic.List(Of String)
            Dim contractsBelowMinimum As New System.Collections.Generic.List(Of String)
            Dim contractsAboveMaximum As New System.Collections.Generic.List(Of String)

            ' An unset bound comes back without a value, and the matching comparison below is
            ' skipped.
            Dim min As Decimal? = Me.newContractText.GetNullableDecimal("minimum_number")
            Dim max As Decimal? = Me.newContractText.GetNullableDecimal("maximum_number")

            Dim contractTexts As New ContractText2(Me.oldContractText.Owner, EntityList.QualifyListName("existingText"))
            contractTexts.FilterByTextType(CInt(Me.newContractText.GetRawValue("text_type_id")))
            contractTexts.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
            contractTexts.Load()
            For Each contractText As ContractText In contractTexts
                ' This branch tests the record's source tag, not the text_value or numeric_value
                ' columns used in the drop-down branch.
                Dim value As String = contractText.GetRecord().GetSourceTag()
                ' Non-numeric characters are stripped before parsing, but the emptiness check uses
                ' the raw value, so a contract with an empty raw value is ignored entirely.
                Dim valueIntl As String = NumericField.StripNonNumeric(value)
                If Not String.IsNullOrEmpty(value) Then
                    Dim valueNum As Decimal
                    ' A value that still fails to parse after stripping is counted as non-numeric.
                    ' Only parsed values are compared with the bounds.
                    If Decimal.TryParse(valueIntl, valueNum) Then
                        If (min.HasValue AndAlso min.Value > valueNum) Then
                            contractsBelowMinimum.Add(contractText.GetRecord().GetRawValue("contract_id").ToString())
                        End If
                        If (max.HasValue AndAlso max.Value < valueNum) Then
                            contractsAboveMaximum.Add(contractText.GetRecord().GetRawValue("contract_id").ToString())
                        End If
                    Else
                        contractsNonNumeric.Add(contractText.GetRecord().GetRawValue("contract_id").ToString())
                    End If
                End If
            Next

            ' These lists hold ids as strings, so the sort is textual: "10" comes before "9".
            contractsNonNumeric.Sort()
            contractsBelowMinimum.Sort()
            contractsAboveMaximum.Sort()

            ' Each of the three checks overwrites message and posts it with AddMessage, so every
            ' failing category reaches formContext. GetMessage afterwards returns only the last
            ' one built.
            If contractsNonNumeric.Count > 0 Then
                valid = False
                message = "This field can not be converted to a numeric value due to non-numeric data in " + contractsNonNumeric.Count.ToString() + " contract"
                If contractsNonNumeric.Count > 1 Then
                    message += "s"
                End If
                message += ". Affected contracts: " + contractsNonNumeric(0).ToString()
                For index As Integer = 1 To contractsNonNumeric.Count - 1
                    message += "," + contractsNonNumeric(index).ToString()
                Next
                Me.AddMessage(formContext)
            End If

            If contractsBelowMinimum.Count > 0 Then
                valid = False
                message = "This field can not be converted to a numeric value due to values below the minimum in " + contractsBelowMinimum.Count.ToString() + " contract"
                If contractsBelowMinimum.Count > 1 Then
                    message += "s"
                End If
                message += ". Affected contracts: " + contractsBelowMinimum(0).ToString()
                For index As Integer = 1 To contractsBelowMinimum.Count - 1
                    message += "," + contractsBelowMinimum(index).ToString()
                Next
                Me.AddMessage(formContext)
            End If

            If contractsAboveMaximum.Count > 0 Then
                valid = False
                message = "This field can not be converted to a numeric value due to values above the maximum in " + contractsAboveMaximum.Count.ToString() + " contract"
                If contractsAboveMaximum.Count > 1 Then
                    message += "s"
                End If
                message += ". Affected contracts: " + contractsAboveMaximum(0).ToString()
                For index As Integer = 1 To contractsAboveMaximum.Count - 1
                    message += "," + contractsAboveMaximum(index).ToString()
                Next
                Me.AddMessage(formContext)
            End If

        ElseIf Me.oldContractText.GetRawValue("entry_mode").ToString() <> "T" And Me.newContractText.GetRawValue("entry_mode").ToString() = "T" Then
            Dim se As New System.Collections.Generic.List(Of String)
            ' A max_length of zero or less skips the check, and the change to text is allowed.
            Dim maxLength As Integer = CInt(Me.newContractText.GetRawValue("max_length"))
            If maxLength > 0 Then
                Dim contractTexts As New ContractText2(Me.oldContractText.Owner, EntityList.QualifyListName("existingText"))
                contractTexts.FilterByTextType(CInt(Me.newContractText.GetRawValue("text_type_id")))
                contractTexts.m_headerTextTypeIdCol = DataNode.QualifyWithHash("cm_contract_text", "contract_id")
                contractTexts.Load()
                For Each contractText As ContractText In contractTexts
                    Dim value As String = contractText.GetRecord().GetSourceTag()
                    ' Only values strictly longer than the limit count: with max_length 20, a
                    ' 25-character tag flags its contract and a 20-character tag does not.
                    If Not String.IsNullOrEmpty(value) AndAlso value.Length > maxLength Then
                        se.Add(contractText.GetRecord().GetRawValue("contract_id").ToString())
                    End If
                Next
                se.Sort()
                If se.Count > 0 Then
                    valid = False
                    Me.message = "This field can not be converted to a text value of length " + maxLength.ToString() + " because values will be truncated in " + se.Count.ToString() + " contract"
                    If se.Count > 1 Then
                        message += "s"
                    End If
                    message += ". Affected contracts: " + se(0).ToString()
                    For index As Integer = 1 To se.Count - 1
                        message += "," + se(index).ToString()
                    Next
                    Me.AddMessage(formContext)
                End If
            End If
        End If

        ' Returns False if any branch found an affected contract, and True otherwise, including
        ' when no transition matched.
        Return valid
    End Function

End Class



''' <summary>
''' A NumericField whose GetFormat returns the second constructor argument unchanged, instead of a
''' format of its own.
''' </summary>
Friend NotInheritable Class TextFieldKey
    Inherits NumericField


    Private ClassName As String

    Public Sub New(ByVal TableName As String, ByVal ClassName As String)
        MyBase.New(TableName)
        Me.ClassName = ClassName
    End Sub
    Public Overrides Function GetFormat() As String
        Return Me.ClassName
    End Function


End Class

''' <summary>
''' Screen showing a grant/deny radio list for security keys, grouped by lock group, whose groups
''' can be collapsed and expanded by toggle postbacks.
''' </summary>
Friend NotInheritable Class SecurityPagePanel
    Inherits NamedFormBase

    Protected _lockGroups As SecLockGroupList
    Protected _permissionPanel As MultiValueRadioList
    Protected _pageContext As LockCollection
    Protected _securityKey As String

    Sub New(ByVal sSortExpression As String, ByVal sSortDirection As String, ByVal dataset As DataNode, ByVal parentReg As SessionContext, ByVal menu As EditScreen, ByVal s As LockCollection, ByVal objecttype As String)
        MyBase.New(sSortExpression, sSortDirection, dataset, parentReg, menu)
        ' Lock groups are loaded once, at construction, from the session's current connection.
        ' InitializeScreen uses them to group the permission list.
        Me._lockGroups = New SecLockGroupList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("LockGroups"))
        Me._lockGroups.Load()
        Me._pageContext = s
        Me._securityKey = objecttype
    End Sub

    ''' <summary>
    ''' The container name is split on underscores. The second-to-last part must equal
    ''' MultiValueRadioList.CollapsedKey, and the last part is a group name or
    ''' collapseall/expandall. For example, "x_&lt;CollapsedKey&gt;_Admin" toggles group "Admin".
    ''' </summary>
    Protected Overrides Sub ProcessDetailAction(ByVal Request As HttpRequest, ByVal calledFrom As String, ByVal containerName As String, ByVal fldName As String)
        If calledFrom = "toggle" Then
            Dim containerSplit() As String = containerName.Split("_".ToCharArray)
            Dim objectCode As String = ""
            ' With a single part, objectCode keeps its empty default while groupName gets that
            ' part.
            If containerSplit.Length > 1 Then
                objectCode = containerSplit(containerSplit.Length - 2)
            End If
            Dim groupName As String = ""
            If containerSplit.Length > 0 Then
                groupName = containerSplit(containerSplit.Length - 1)
            End If
            Select Case objectCode
                Case MultiValueRadioList.CollapsedKey
                    Select Case groupName
                        Case "collapseall"
                            Me._permissionPanel.SetCollapsedState(True)
                        Case "expandall"
                            Me._permissionPanel.SetCollapsedState(False)
                        Case Else
                            Me._permissionPanel.ToggleCollapsed(groupName)
                    End Select
                    ' In all three collapse cases, the posted radio values are read back from the
                    ' request after the collapsed state has changed.
                    Me._permissionPanel.LoadPostedValue(Request)
            End Select
        End If
    End Sub

    Public Overrides Sub InitializeScreen()
        Dim Title As String = ""
        Dim Functionkey As String = EntityList.QualifyListName("UserFunctionKeys")
        Dim read_only As Boolean = True
        Dim dataset As ObjectDefinition = Me.Record
        Dim reg As EntityList
        ' The entity list comes from the record item whose name was passed to the constructor as
        ' objecttype.
        reg = Me.Record.GetItemValue(_securityKey)
        ' The codes and labels pair by index: N is None, G is Grant and D is Deny. The panel is
        ' built with read_only set to True and an empty title.
        Me._permissionPanel = New MultiValueRadioList(Title, Functionkey, dataset, read_only, reg, Me._pageContext, "N", DataNode.QualifyWithHash("sec_key", "grant_or_deny"), New String() {"N", "G", "D"}, New String() {"None", "Grant", "Deny"}, Me.Session, Me)
        Me._permissionPanel.SetActive(False)
        ' Groups come from _lockGroups, matched through sec_lock_group_id. This depends on the
        ' constructor having loaded that list before InitializeScreen runs.
        Me._permissionPanel.ConfigureGroups(Me._lockGroups, DataNode.QualifyWithHash("sec_lock", "sec_lock_group_id"), True)
        Me.AddField(Me._permissionPanel)
    End Sub

    Protected Overrides Function HasUserLicenceLimit() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' Column whose value is the start date read from a contract's first schedule, or an empty text
''' field when no usable date exists.
''' </summary>
Friend NotInheritable Class ContractStartDateColumn
    Inherits CachedFieldBase

    Public Sub New(ByVal pk As String)
        MyBase.New(pk, False)
    End Sub


    ''' <summary>
    ''' The key ignores reg and is the field name alone.
    ''' </summary>
    Protected Overrides Function GetCacheKey(ByVal reg As DataNode) As String
        Return Me.FieldName
    End Function


    ''' <summary>
    ''' A date is produced only when the record has contract_id, a ContractSchedules list containing
    ''' key "1", and a first schedule whose start_on_ref is eight numeric characters.
    ''' </summary>
    Protected Overrides Function CreateField(ByVal reg As DataNode) As EntityField
        Dim referenceDate As DateTime
        Dim res As EntityField
        Dim refDateSet As Boolean = False
        If reg.HasNamedValue("contract_id") Then
            If reg.HasValue(EntityList.QualifyListName("ContractSchedules")) Then
                Dim schedTab As EntityList
                schedTab = reg.GetItemValue(EntityList.QualifyListName("ContractSchedules"))
                If schedTab.ContainsKey("1") Then
                    Dim actionOnRef1 As String = schedTab.GetFirst().GetRecord().GetText("start_on_ref")
                    If actionOnRef1.Length = 8 And IsNumeric(actionOnRef1) Then
                        ' The reference is read as four year digits, then two month digits, then
                        ' two day digits. DateSerial rolls an out-of-range month or day over into
                        ' the following period rather than rejecting it.
                        referenceDate = DateSerial(CInt(actionOnRef1.Substring(0, 4)), CInt(actionOnRef1.Substring(4, 2)), CInt(actionOnRef1.Substring(6, 2)))
                        refDateSet = True
                    End If
                End If
            End If
        End If
        If refDateSet Then
            res = New DateTimeValue(Me.FieldName, referenceDate)
        Else
            ' Without a usable reference, the field is an empty TextProperty of the same name
            ' rather than a date.
            res = New TextProperty(Me.FieldName, "")
        End If

        Return res
    End Function


    Public Overrides Function GetValueText() As String
        ' Converts the stored value with CDate and shows it in the short date form.
        Return DateTimeValue.FormatShortDate(CDate(Me.GetValue()))
    End Function

End Class

''' <summary>
''' Configuration setting named STARTUPACTION. Each new key it hands out is a StaticConfigKey
''' constructed with False.
''' </summary>
Friend NotInheritable Class StartupActionSetting
    Inherits priritra.Framework.ConfigurationManager.ConfigSetting

    Private _defaultValue As String = "NONE"

    Public Sub New()
        MyBase.New(True)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "STARTUPACTION"
        End Get
    End Property

    Public Overrides Function getNewConfigKey() As priritra.Framework.ConfigurationManager.ConfigKey
        Return New StaticConfigKey(False)
    End Function

End Class

''' <summary>
''' Wrapper over the wf_process table whose records are ProcessEntity nodes sharing this wrapper's
''' connection.
''' </summary>
Friend NotInheritable Class ProcessRecord2
    Inherits DataFieldBase

    Public ProcessCode As String

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings, "wf_process")
        ' With no reader, the wrapper starts from a fresh empty ProcessEntity. The reader overload
        ' hands the reader to the base instead, and CreateRecord builds from it.
        Me.Record = Me.CreateEmptyRecord()
    End Sub
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As System.Data.IDataReader)
        MyBase.New(settings, "wf_process", reader)
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ProcessEntity(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal reader As System.Data.IDataReader) As DataNode
        Return New ProcessEntity(Me.Connection, reader)
    End Function

    ''' <summary>
    ''' The key is the hash-qualified wf_process.process_id name.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("wf_process", "process_id")
    End Function

End Class

''' <summary>
''' Lookup that maps the entry-mode codes T, D and N to display labels.
''' </summary>
Friend NotInheritable Class FieldTypeLabel

    Inherits CachedLookup
    Protected _fieldKey As String

    Public Sub New(tableName As String, propertyPath As String)
        MyBase.New(DataNode.QualifyWithHash(tableName, propertyPath))
        Me._fieldKey = propertyPath
    End Sub


    ''' <summary>
    ''' Matching is exact and case-sensitive: "t", unknown codes and any value that is not a String,
    ''' such as a numeric or null value, all resolve to "".
    ''' </summary>
    Protected Overrides Function ResolveValue(v As Object, reg As DataNode) As String
        If TypeOf v Is String Then
            Dim keyValue As String = CStr(v)
            Select Case keyValue
                Case "T"
                    Return "Text Field"
                Case "D"
                    Return "Drop Down List"
                Case "N"
                    Return "Numeric Value"
                Case Else
                    Return ""
            End Select
        Else
            Return ""
        End If
    End Function

End Class

''' <summary>
''' Base screen that places subclass content in a top row and an Exit button in a bottom row. The
''' title is built from the record.
''' </summary>
Friend MustInherit Class ScreenFunctionPanel
    Inherits ScreenBase

    Protected _title As String
    Protected Record As DataNode

    Protected MustOverride Sub AddMainContent(ByVal container As WebControl)

    Public Sub New(ByVal title As String, ByVal record As DataNode, ByVal parent As ScreenBase, ByVal context As SessionContext)
        MyBase.New(parent, context)
        Me._title = title
        Me.Record = record
    End Sub

    ''' <summary>
    ''' AddMainContent fills the content cell before the function row exists. AddExtraFunctions adds
    ''' to the function cell before the button table, so its controls come first, above the Exit
    ''' button.
    ''' </summary>
    Protected Overrides Sub AddScreenContent(ByVal container As WebControl)
        Dim functionCell As TableCell
        Dim functionRow As TableRow
        Dim contentCell As TableCell
        Dim contentRow As TableRow
        Dim buttonCell As TableCell
        Dim buttonRow As TableRow
        Dim buttonTable As Table
        Dim exitButton As ScreenFunctionButton
        Dim layout As New Table()

        container.Controls.Add(layout)
        contentCell = New TableCell()
        contentRow = New TableRow()
        contentRow.Cells.Add(contentCell)
        layout.Rows.Add(contentRow)
        Me.AddMainContent(contentCell)
        ' The "return" action given here is the one ProcessEvent checks to navigate back.
        exitButton = New ScreenFunctionButton("Exit", "Return to the previous screen", "return", "0")
        functionCell = New TableCell()
        functionCell.ColumnSpan = 2
        Me.AddExtraFunctions(functionCell)
        buttonTable = New Table()
        functionCell.Controls.Add(buttonTable)
        buttonRow = New TableRow()
        buttonTable.Rows.Add(buttonRow)
        buttonCell = New TableCell()
        buttonCell.CssClass = "screenfunctioncell"
        buttonRow.Cells.Add(buttonCell)
        buttonCell.Controls.Add(exitButton)
        functionRow = New TableRow()
        functionRow.Cells.Add(functionCell)
        layout.Rows.Add(functionRow)
    End Sub

    ''' <summary>
    ''' Hook for extra controls in the function row. By default it adds nothing.
    ''' </summary>
    Protected Overridable Sub AddExtraFunctions(ByVal cell As TableCell)
    End Sub

    ''' <summary>
    ''' Only "return" is handled here. Every other action goes to HandleOtherAction, which does
    ''' nothing unless a subclass overrides it.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal request As HttpRequest, ByVal response As HttpResponse, ByVal action As String, ByVal containerName As String, ByVal fieldName As String)
        If action = "return" Then
            Me.NavigateBack()
        Else
            Me.HandleOtherAction(request, response, action, containerName, fieldName)
        End If
    End Sub

    Protected Overridable Sub HandleOtherAction(ByVal request As HttpRequest, ByVal response As HttpResponse, ByVal action As String, ByVal containerName As String, ByVal fieldName As String)
    End Sub

    Public Overrides Function GetScreenTitle() As String
        ' For example, title "Edit", path "P1" and tag "Smith" give "Edit P1-Smith".
        Return Me._title & " " & Me.Record.GetPath() & "-" & Me.Record.GetSourceTag()
    End Function

    Protected Overrides Function ShowStandardButtons() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' Record for a co_contact row. New records start in criteria state with Active and
''' CourtesyNoteFlag set to "Y", while rows read from a reader start in view state.
''' </summary>
Friend NotInheritable Class ContactPerson
    Inherits DataNode

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings)
        Me.State = RecordState.criteria
        Me.SetValue("Active", "Y")
        Me.SetValue("CourtesyNoteFlag", "Y")
    End Sub
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As System.Data.IDataReader)
        MyBase.New(settings)
        Me.State = RecordState.view
        Me.LoadFromReader(reader)
    End Sub

    Protected Sub OnInitialize()
        ' custom initialisation
    End Sub

    Public Overrides Function GetKind() As String
        Return "Contact Person/Role"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "co_contact"
    End Function

    ''' <summary>
    ''' When courtesy notes are not allowed, " (Reminders Disabled)" is appended to the contact
    ''' name, so the label shows that reminders are off.
    ''' </summary>
    Public Overrides Function GetSourceTag() As String
        Dim s As String = Me.GetText("contact_name")
        If Not Me.IsCourtesyNoteAllowed() Then
            s &= " (Reminders Disabled)"
        End If
        Return s
    End Function

    Public Overrides Function GetPathParts() As String()
        ' The path is made of the single part contact_id.
        Dim arr(0) As String
        arr(0) = "contact_id"
        Return arr
    End Function

    Public Overrides Function GetPathSegments() As String()
        ' Declaring the bound as -1 gives a zero-length array, so there are no segments.
        Dim arr(-1) As String
        Return arr
    End Function

    ''' <summary>
    ''' Registers the rules in order: forced key allocation for contact_id, required name and email,
    ''' email list validation, required Active and CourtesyNoteFlag values, then a delete
    ''' dependency.
    ''' </summary>
    Public Overrides Sub OnInitialized()
        ' Add columns
        Dim Column As DependentRecordRule

        Dim keyAllocator As New UniqueKeyAllocator(Me, Me.GetQualifiedName("contact_id"))
        keyAllocator.ForceAllocate = True
        Me.AddListEntry(keyAllocator)
        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("contact_name")))
        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("contact_email")))
        Me.AddListEntry(New EmailListValidator(Me, Me.GetQualifiedName("contact_email")))
        Me.AddListEntry(New RequiredValueRule(Me, Me.GetQualifiedName("active")))
        Me.AddListEntry(New RequiredValueRule(Me, Me.GetQualifiedName("CourtesyNoteFlag")))


        ' Deletion is blocked while cm_contract_role rows refer to this contact through role_ref.
        ' The filter limits that check to rows whose role_ns is the qualified
        ' co_contact.contact_id name.
        Column = New DependentRecordRule(Me, "contact_id", "cm_contract_role", "role_ref", "This contact may not be deleted as there are contracts which require it")
        Column.AddFilterClause("role_ns = '" & DataNode.QualifyWithHash("co_contact", "contact_id") & "'")
        Me.AddSourceEntry(Column)
    End Sub

    Public Overrides Sub OnItemAdded()
        ' Registers the organisation name lookup against the organisation_id column of CO_contact.
        Me.RegisterDefinition(New OrganisationNameLookup("CO_contact", "organisation_id", ""))
    End Sub

    Public Overrides Sub OnSaved()
        ' Attaches the courtesy-note rule and field as children after a save.
        Me.AddChild(New CourtesyNoteRule())
        Me.AddChild(New CourtesyNoteField())
    End Sub

    Public Function IsCourtesyNoteAllowed() As Boolean
        ' Only the exact text "Y" in the virtual CourtesyNoteAllowed value counts as allowed. "N",
        ' "y" or any other text returns False.
        If Me.GetItemValue(DataNode.QualifyVirtual("co_contact", "CourtesyNoteAllowed")).ToString() = "Y" Then
            Return True
        End If
        Return False
    End Function

End Class
