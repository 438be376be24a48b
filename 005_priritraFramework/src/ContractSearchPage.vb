' Builds a contract search screen whose filter controls all write into one shared criteria node,
' then turns those criteria into a ContractSearch that becomes the list's record source. On every
' postback HandleAction first loads each control from the request and then acts on the recommended
' action. The search actions build a fresh ContractSearch, apply the ID, business unit, type,
' status, days, other party, keyword-line and role filters, and reload the list. The other actions
' open a contract, clear the criteria or switch between simple and advanced mode. Simple mode
' applies only the exact contract ID, the enterprise business unit source, open status and one
' any-field keyword line, while advanced mode applies every filter and shows the full panels in
' PrepareTable. The lazy Get/Create functions build each control once, and reset flags raised in
' OnChildReturn make several lists rebuild while keeping the values already chosen.
Imports System.Web.UI.WebControls

''' <summary>
''' Every filter control is created with _searchCriteria as its data node and a key from
''' GetQualifiedName, so reading the criteria is how this page reads the posted form.
''' </summary>
Friend NotInheritable Class ContractSearchPage
    Inherits PicklistControl

    ' Filter criteria
    Protected _searchCriteria As DataNode = New ObjectDefinition(Session.GetCurrentConnection(), "dummy")
    Protected _contractIdBox As TextFieldControl
    Protected _idSearchOption As SafetyCheckField
    Protected _businessUnitFilter As SelectionField
    Protected _businessUnitSource As EntityList

    ''' <summary>
    ''' Holds the ndays criteria key, which HandleAction converts with CInt and applies only in
    ''' advanced mode.
    ''' </summary>
    Protected _nDaysBox As TextFieldControl

    Protected _otherPartyFilter As SelectionField
    ''' <summary>
    ''' _otherPartyReset, _statusReset, _searchTypesReset, _roleTypeReset and _roleUserReset are
    ''' raised by OnChildReturn. The matching builder then recreates its list but skips clearing the
    ''' criteria value, so the user's choice survives the rebuild.
    ''' </summary>
    Protected _otherPartyReset As Boolean = False

    Protected _contractTypeFilter As SelectionField
    Protected _reservedFilter As SelectionField
    Protected _statusFilter As SelectionField
    Protected _statusReset As Boolean = False
    Protected _searchTypesReset As Boolean = False
    Protected _roleTypeReset As Boolean = False

    ''' <summary>
    ''' Each of these lists holds four controls, one per keyword line indexed 0 to 3, and its getter
    ''' fills all four in one pass the first time any index is asked for.
    ''' </summary>
    Protected _searchTypeFilters As List(Of SelectionField) = Nothing
    Protected _searchModeFilters As List(Of SelectionField) = Nothing
    Protected _searchValueBoxes As List(Of TextFieldControl) = Nothing
    Protected _searchValueToBoxes As List(Of TextFieldControl) = Nothing

    ''' <summary>
    ''' Collects either the "Items found" count set by Reload or validation messages from AddMessage
    ''' joined by &lt;br /&gt;. PrepareTable renders it only when it is non-empty.
    ''' </summary>
    Protected _resultMessage As String = ""
    ''' <summary>
    ''' Set back to True at the start of each search. AddMessage turns it off, so a search with
    ''' invalid date or day input is not reloaded and its messages are not replaced by the count.
    ''' </summary>
    Protected _refreshOnSearch As Boolean = True

    Protected _roleTypeFilter As SelectionField
    Protected _roleUserFilter As SelectionField
    Protected _roleUserReset As Boolean = False

    ''' <summary>
    ''' Holds the simple/advanced choice outside the page instance: the constructor reads it to set
    ''' searchlevel, and the mode actions write it back.
    ''' </summary>
    Private _searchModeSelector As SearchModeSelector = New SearchModeSelector(Session)

    Public Sub New(ByVal parent As ScreenBase, ByVal context As SessionContext)
        ' Column order below is the display order.
        MyBase.New(ContainerKind.css, DataNode.QualifyName("cm_contract"), parent, context)

        ' Establish columns

        Me.AddColumn(FieldKind2.Standard, "contract_id", "ID#")
        Me._allowAdd = False
        ' The header texts "Relationship" and "Master#" are looked up again by ToggleColumn in
        ' HandleAction, so renaming them here stops those columns from being toggled.
        Me.AddColumn(FieldKind2.Title, "", "Contract Title")
        Me.AddColumn(FieldKind2.Standard, "other_party_id", "Other Party")
        Me.AddColumn(FieldKind2.Standard, "status_type_id", "Status")
        ' _businessUnitSource is assigned only in enterprise edition, and every later use of it
        ' sits behind the same IsEnterpriseEdition test. CreateContractTypeFilter is the
        ' exception: outside enterprise edition it loads its own BusUnitList instead.
        If Session.Policy.IsEnterpriseEdition() Then
            Me.AddColumn(FieldKind2.Standard, "bus_unit_id", "Business Unit")
            ' Business units valid for the View lock on cm_contract. Searches fall back to this
            ' whole set whenever no single unit is chosen in advanced mode.
            Me._businessUnitSource = Session.Options.GetValidLists(DataNode.QualifyName("cm_contract") & "/locks/View", "")
        End If
        Me.AddColumn(FieldKind2.Virtual, DataNode.QualifyVirtual("cm_contract", "start_date"), "Start Date")
        Me.AddColumn(FieldKind2.Standard, "master_contract_id", "Master#")
        Me.AddColumn(FieldKind2.Virtual, Contract2.MasterChildBaseColumn, "Relationship")
        ' Each row's action posts searchrelated with that row's id, which HandleAction treats as a
        ' related-contract search in advanced mode.
        Me.AddActionColumn("searchrelated", "Search", "Relations")
        Me.AddColumn(FieldKind2.Action, "view", "View")
        Me.AddColumn(FieldKind2.Action, "", "")
        ' The initial record source is a ContractSearch filtered by FilterContractId(-1). Each
        ' search action replaces it with a new search.
        Dim search As ContractSearch = New ContractSearch(CInt(Session.Options.GetRawValue("user_id")), Session.GetCurrentConnection(), EntityList.QualifyListName("AllContracts"))
        search.FilterContractId(-1)
        Me._records = search
        ' Sets searchlevel at construction so the first PrepareTable and HandleAction calls
        ' already see the stored mode.
        If _searchModeSelector.GetValue2() = SearchMode.simple Then
            SetSimpleMode()
        Else
            SetAdvancedMode()
        End If
        ' The controls below reference script functions by name (onContractIdKeypress,
        ' onNDaysKeypress, OnSearchTypeChanged, OnSearchModeChanged, ValidateOnSearchClick), so
        ' those names must stay in step with this script.
        AddScriptFile("ContractSearch.js")

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Search for Contracts"
    End Function

    ''' <summary>
    ''' Every control is handed the request before the action is examined, so the criteria reflect
    ''' the posted form whatever the action. Calling a Create/Get function here also builds any
    ''' control not yet created, which writes its default into the criteria before the posted value
    ''' is loaded.
    ''' </summary>
    Protected Overrides Sub HandleAction(ByVal request As System.Web.HttpRequest, ByVal recommendedAction As String, ByVal selectedId As String, ByVal navigationPath As String)

        GetContractIdBox().LoadPostedValue(request)
        GetIdSearchOptionField().LoadPostedValue(request)
        ' The business unit control is loaded only in enterprise edition, matching PrepareTable,
        ' which adds it to the form only then.
        If (Session.Policy.IsEnterpriseEdition()) Then
            CreateBusinessUnitFilter().LoadPostedValue(request)

        End If
        CreateContractTypeFilter().LoadPostedValue(request)

        CreateStatusFilter().LoadPostedValue(request)
        GetNDaysBox().LoadPostedValue(request)
        CreateOtherPartyFilter().LoadPostedValue(request)

        Dim z As Integer
        For z = 0 To 3
            Me.GetSearchTypeFilter(z).LoadPostedValue(request)
            Me.GetSearchModeFilter(z).LoadPostedValue(request)
            Me.GetSearchValueBox(z).LoadPostedValue(request)
            Me.GetSearchValueToBox(z).LoadPostedValue(request)
        Next
        CreateRoleTypeFilter().LoadPostedValue(request)
        CreateRoleUserFilter().LoadPostedValue(request)

        Dim editPage As ContractEditPage
        Dim newContract As Contract2
        Dim nextScreen As ScreenBase

        ' Action names match the ActionLink names built in PrepareTable and the action columns
        ' added in the constructor.
        Select Case recommendedAction

            Case "select"
                If selectedId = "NEW" Then
                    newContract = New Contract2(Me.Session.Options, Me.Session.GetCurrentConnection())

                    editPage = New ContractEditPage(Me.Session, Me)

                ElseIf Me._records.ContainsKey(selectedId) Then
                    editPage = New ContractEditPage(Me._records.GetByKey(selectedId).GetRecord(), Me.Session, Me, ScreenMode.Edit)

                End If

            ' Opens the chosen record read-only by making the edit page the current template. An
            ' id not found in _records leaves the screen unchanged.
            Case "view"

                If Me._records.ContainsKey(selectedId) Then
                    nextScreen = New ContractEditPage(Me._records.GetByKey(selectedId).GetRecord(), Me.Session, Me, ScreenMode.DisplayOnly)
                    Session.SetTemplate(nextScreen)
                End If

            ' Both actions build the search from scratch, so nothing from the previous search
            ' carries over except through the criteria node.
            Case "search", "searchrelated"

                ' Per-search reset: messages from a previous run are dropped, and reloading stays
                ' enabled unless AddMessage reports bad input.
                _refreshOnSearch = True
                _resultMessage = ""

                ' searchrelated wipes all criteria, forces advanced mode and asks for contracts
                ' related to the row's id. selectedId must be numeric here, because CInt raises an
                ' exception otherwise.
                If recommendedAction = "searchrelated" Then

                    Me.ClearFilter()
                    Me.SetAdvancedMode()

                    _searchCriteria.SetValue("id_search_option", "Y")
                    _searchCriteria.SetValue("contract_id", CInt(selectedId))

                End If

                ' Uses the SearchContracts list name, not the constructor's AllContracts.
                Dim search As ContractSearch = New ContractSearch(CInt(Session.Options.GetRawValue("user_id")), Session.GetCurrentConnection(), EntityList.QualifyListName("SearchContracts"))
                ' Filter

                If (_searchCriteria.HasNamedValue("contract_id") And _searchCriteria.GetText("id_search_option") = "N") Then
                    ' With the related option off ("N"), the id is an exact match in simple and
                    ' advanced mode alike. The id text must be numeric, because CInt raises an
                    ' exception otherwise.
                    search.FilterContractId(CInt(_searchCriteria.GetText("contract_id")))
                End If

                ' With the option on ("Y"), and only in advanced mode, the id selects related
                ' contracts and the Relationship column is shown; every other search hides it. For
                ' example, searchrelated on contract 42 sets the option to Y and contract_id to
                ' 42, so this branch runs.
                If InAdvanced() And _searchCriteria.HasNamedValue("contract_id") And _searchCriteria.GetText("id_search_option") = "Y" Then
                    search.ApplyContractFilters(CInt(_searchCriteria.GetText("contract_id")), True, True, True)
                    Me.ToggleColumn("Relationship", True)

                Else

                    Me.ToggleColumn("Relationship", False)
                End If

                ' A unit chosen in advanced mode becomes a BusinessUnitCollection restored from
                ' that single posted key. Otherwise the search is limited to the units in
                ' _businessUnitSource.
                If (Session.Policy.IsEnterpriseEdition()) Then

                    Dim units As EntityList
                    If (InAdvanced() And _searchCriteria.HasNamedValue("bus_unit_id")) Then
                        units = New BusinessUnitCollection(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("BusunitFilter"))
                        units.RestoreKey(_searchCriteria.GetRawValue("bus_unit_id").ToString())

                    Else
                        units = _businessUnitSource

                    End If

                    search.FilterBusinessUnit(units)

                End If

                ' Contract type, ndays, other party, keyword lines after the first and the role
                ' filters apply only in advanced mode. Simple mode ignores any values they still
                ' hold.
                If (InAdvanced() And _searchCriteria.HasNamedValue("contract_type_id")) Then

                    Dim contract_type_id As Integer
                    contract_type_id = CInt(_searchCriteria.GetText("contract_type_id"))
                    search.FilterContractTypeId(contract_type_id)

                End If

                ' "o" maps to FilterStatusType("O") and "i" to ApplyStatusFilters, matching the
                ' "All active contracts" and "All inactive contracts" items added in
                ' CreateStatusFilter. Any other value is converted to a status type id. Simple
                ' mode always restricts to "O".
                If InAdvanced() Then
                    If (_searchCriteria.HasNamedValue("status_option")) Then
                        Select Case _searchCriteria.GetText("status_option").ToString()
                            Case "o"
                                search.FilterStatusType("O")
                            Case "i"
                                search.ApplyStatusFilters()

                            Case Else
                                search.FilterStatusTypeId(Convert.ToInt32(_searchCriteria.GetText("status_option")))

                        End Select
                    End If
                Else
                    search.FilterStatusType("O")

                End If

                If (InAdvanced() And _searchCriteria.HasNamedValue("ndays")) Then

                    Dim days As Integer
                    ' CInt raises an exception on non-numeric ndays text.
                    days = CInt(_searchCriteria.GetText("ndays"))
                    search.FilterScheduleDueInDays(days)

                End If


                ' otherparty holds a key from the organisation list built in
                ' CreateOtherPartyFilter, converted to an integer id.
                If (InAdvanced() And _searchCriteria.HasNamedValue("otherparty")) Then

                    search.FilterOtherPartyId(Convert.ToInt32(_searchCriteria.GetText("otherparty")))
                End If

                If InAdvanced() Then
                    For z = 0 To 4
                        Me.ApplySearchLine(search, "search_type_" + z.ToString(), "search_mode_" + z.ToString(), "search_value_" + z.ToString(), "search_value_to_" + z.ToString(), z + 1)
                    Next

                Else
                    z = 0
                    _searchCriteria.SetValue("search_type_" + z.ToString(), "")
                    _searchCriteria.SetValue("search_mode_" + z.ToString(), "CONTAINS")
                    Me.ApplySearchLine(search, "search_type_" + z.ToString(), "search_mode_" + z.ToString(), "search_value_" + z.ToString(), "search_value_to_" + z.ToString(), z + 1)
                End If

                ' role_user uses -1 for ASSIGNED, -2 for NOT ASSIGNED and -3 for ASSIGNED TO ME,
                ' and -3 is replaced by the session's user_id; any other value is a user id. With
                ' both lists set, the user choice narrows the chosen role type; with only one set,
                ' the other branches apply.
                If InAdvanced() Then
                    If _searchCriteria.HasNamedValue("role_type") And _searchCriteria.HasNamedValue("role_user") Then
                        Dim user_id As Integer
                        Dim role_type_id As Integer
                        user_id = CInt(_searchCriteria.GetText("role_user"))
                        role_type_id = CInt(_searchCriteria.GetText("role_type"))

                        ' For example, role_type 5 with role_user -3 becomes
                        ' SearchContractRoles(current user id, 5).
                        If user_id = -1 Then
                            search.FilterRoleTypeAssigned(role_type_id)
                        ElseIf user_id = -2 Then
                            search.SearchRoleTypeAssignments(role_type_id)
                        ElseIf user_id = -3 Then
                            search.SearchContractRoles(CInt(Me.Session.Options.GetRawValue("user_id")), role_type_id)
                        Else
                            search.SearchContractRoles(user_id, role_type_id)

                        End If
                    ElseIf _searchCriteria.HasNamedValue("role_type") Then
                        ' A role type with "Any Assignment" requires that role to be defined for
                        ' the contract's type.
                        Dim role_type_id As Integer
                        role_type_id = CInt(_searchCriteria.GetText("role_type"))
                        search.FilterContractTypeRoleRequired(role_type_id)
                    ElseIf _searchCriteria.HasNamedValue("role_user") Then
                        Dim user_id As Integer
                        user_id = CInt(_searchCriteria.GetText("role_user"))
                        ' Without a role type, -1 and -2 test contract type roles in general,
                        ' while -3 or a user id filter contracts by the person holding a role.
                        If user_id = -1 Then

                            search.RequireContractTypeRole()
                        ElseIf user_id = -2 Then
                            search.FilterUnassignedContractTypeRoles()
                        ElseIf user_id = -3 Then
                            search.FilterContractRole(CInt(Me.Session.Options.GetRawValue("user_id")))
                        Else
                            search.FilterContractRole(user_id)
                        End If

                    End If
                End If
                ' The new search replaces the record source before Reload, so both the list and
                ' its count use it.
                Me._records = search

                ' Skipped when AddMessage reported bad input, so the messages stay in place of the
                ' count.
                If _refreshOnSearch Then
                    Me.Reload()
                End If

                ' Master# is shown only when at least one listed contract has a
                ' master_contract_id; the loop stops at the first such record.
                Dim showID As Boolean = False
                For Each field As DataFieldBase In Me._records
                    If field.GetRecord().HasNamedValue("master_contract_id") Then
                        showID = True
                        Exit For
                    End If
                Next

                ToggleColumn("Master#", showID)


            ' Resets the criteria only; the list keeps its current records until the next search.
            Case "clear"
                Me.ClearFilter()

            Case "simplemode"
                Me.SetSimpleMode()
                ' Storing the choice in the selector lets the next constructed page start in the
                ' same mode.
                _searchModeSelector.SetValue(SearchMode.simple)

            Case "advancedmode"
                Me.SetAdvancedMode()
                _searchModeSelector.SetValue(SearchMode.advanced)
        End Select

    End Sub

    ''' <summary>
    ''' The count overwrites _resultMessage, which is why HandleAction skips Reload after AddMessage
    ''' has recorded an error.
    ''' </summary>
    Public Overrides Sub Reload()
        MyBase.Reload()
        Me._resultMessage = "Items found: " & CStr(Me._records.Count)
    End Sub

    ''' <summary>
    ''' searchlevel is the only mode flag. InAdvanced compares it with "ADVANCED", so any other
    ''' value counts as simple.
    ''' </summary>
    Private Sub SetAdvancedMode()
        _searchCriteria.SetValue("searchlevel", "ADVANCED")
    End Sub

    Private Sub SetSimpleMode()
        _searchCriteria.SetValue("searchlevel", "SIMPLE")
    End Sub

    Private Function InAdvanced() As Boolean
        Return (_searchCriteria.GetText("searchlevel") = "ADVANCED")

    End Function

    Private Function NotInAdvanced() As Boolean
        Return InAdvanced() = False
    End Function

    ''' <summary>
    ''' Empties the criteria keys, putting id_search_option back to "N" and status_option to "o" as
    ''' their builders do. Modes become "", which ApplySearchLine treats like CONTAINS. Search type
    ''' keys are removed rather than emptied, so HasNamedValue sends those lines down the any-field
    ''' path.
    ''' </summary>
    Private Sub ClearFilter()

        _searchCriteria.SetValue("contract_id", "")
        _searchCriteria.SetValue("id_search_option", "N")
        _searchCriteria.SetValue("contract_type_id", "")
        _searchCriteria.SetValue("bus_unit_id", "")
        _searchCriteria.SetValue("ndays", "")
        _searchCriteria.SetValue("otherparty", "")
        _searchCriteria.SetValue("status_option", "o")
        _searchCriteria.SetValue("role_type", "")
        _searchCriteria.SetValue("role_user", "")

        Dim z As Integer
        For z = 0 To 3
            _searchCriteria.RemoveChild(_searchCriteria.GetQualifiedName("search_type_" + z.ToString()))
            _searchCriteria.SetValue("search_mode_" + z.ToString, "")
            _searchCriteria.SetValue("search_value_" + z.ToString, "")
            _searchCriteria.SetValue("search_value_to_" + z.ToString, "")

        Next

    End Sub

    ''' <summary>
    ''' f1name to f4name are one line's type, mode, value and to-value keys, and rv collects the
    ''' filters. A line applies only if it has a value, is a BETWEEN with a to-value, or uses
    ''' ISNULL/ISNOTNULL. For example, EQUALS with an empty value adds nothing, while BETWEEN with
    ''' only a to-value still applies.
    ''' </summary>
    Private Sub ApplySearchLine(ByVal rv As ContractSearch, ByVal f1name As String, ByVal f2name As String, ByVal f3name As String, ByVal f4name As String, ByVal linenumber As Integer)
        ' Set WHERE criteria for a generic dataitem based search (text and dates)
        ' (either dates or values, whichever is appropriate), base on the search/mode
        ' field elements provided
        If (_searchCriteria.GetText(f3name) <> "" Or ((_searchCriteria.GetText(f2name) = "BETWEEN") And _searchCriteria.GetText(f4name) <> "") Or _searchCriteria.GetText(f2name) = "ISNULL" Or _searchCriteria.GetText(f2name) = "ISNOTNULL") Then

            ' The session policy cast to LanroRexApplication; CType raises an exception if the
            ' policy is another type. It supplies the full-text flag used for CONTAINS and
            ' document searches.
            Dim tf As LanroRexApplication = CType(Session.Policy, LanroRexApplication)

            ' No search type chosen means "Any field". This path handles the comparison modes
            ' only, so ISNULL, ISNOTNULL and DUENDAYS match no case here and add nothing.
            If Not _searchCriteria.HasNamedValue(f1name) Then

                Select Case _searchCriteria.GetText(f2name).ToString

                    ' An empty mode is the "contains" prompt of the mode list, so it is handled
                    ' exactly like CONTAINS throughout.
                    Case "CONTAINS", ""
                        rv.FilterTextContains(_searchCriteria.GetText(f3name), tf.IsFullTextSearchEnabled())

                    Case "EQUALS"
                        rv.FilterTextEquals(_searchCriteria.GetText(f3name))

                    Case "BETWEEN"
                        rv.SearchContractText(_searchCriteria.GetText(f3name), _searchCriteria.GetText(f4name))

                    Case "LESSTHANOREQUALTO"
                        rv.FilterTextAtMost(_searchCriteria.GetText(f3name))

                    Case "GREATERTHANOREQUALTO"
                        rv.FilterTextAtLeast(_searchCriteria.GetText(f3name))

                    Case "LESSTHAN"
                        rv.FilterTextBelow(_searchCriteria.GetText(f3name))

                    Case "GREATERTHAN"
                        rv.FilterTextAbove(_searchCriteria.GetText(f3name))

                End Select


                ' Standard fields
            Else

                ' The type value picks the target: -1 title, -2 summary, -3 documents, -4 other
                ' party, -5 any schedule date, matching the fixed items added in
                ' GetSearchTypeFilter.
                Dim fieldvalue As String = _searchCriteria.GetText(f3name).ToString()
                Dim fieldvalueto As String = _searchCriteria.GetText(f4name).ToString()

                Select Case _searchCriteria.GetRawValue(f1name).ToString()

                    Case "-1"
                        Select Case _searchCriteria.GetText(f2name).ToString()

                            Case "CONTAINS", ""
                                rv.FilterTitleContains(fieldvalue)

                            Case "EQUALS"
                                rv.FilterTitleEquals(fieldvalue)

                            Case "BETWEEN"
                                rv.FilterTitleRange(fieldvalue, fieldvalueto)

                            Case "LESSTHANOREQUALTO"
                                rv.FilterTitleAtMost(fieldvalue)

                            Case "GREATERTHANOREQUALTO"
                                rv.FilterTitleAtLeast(fieldvalue)

                            Case "LESSTHAN"
                                rv.FilterTitleBelow(fieldvalue)

                            Case "GREATERTHAN"
                                rv.FilterTitleAbove(fieldvalue)

                            Case "ISNULL"
                                rv.IncludeTitleColumn()

                            Case "ISNOTNULL"
                                rv.ExcludeTitleColumn()

                        End Select

                    Case "-2"
                        Select Case _searchCriteria.GetText(f2name).ToString()

                            Case "CONTAINS", ""
                                rv.FilterSummaryContains(fieldvalue)

                            Case "EQUALS"
                                rv.FilterSummaryEquals(fieldvalue)

                            Case "BETWEEN"
                                rv.FilterSummaryRange(fieldvalue, fieldvalueto)

                            Case "LESSTHANOREQUALTO"
                                rv.FilterSummaryAtMost(fieldvalue)

                            Case "GREATERTHANOREQUALTO"
                                rv.FilterSummaryAtLeast(fieldvalue)

                            Case "LESSTHAN"
                                rv.FilterSummaryBelow(fieldvalue)

                            Case "GREATERTHAN"
                                rv.FilterSummaryAbove(fieldvalue)

                            Case "ISNULL"
                                rv.IncludeSummaryColumn()

                            Case "ISNOTNULL"
                                rv.ExcludeSummaryColumn()

                        End Select

                    Case "-3"
                        ' Document lines ignore the mode and always search the value, passing the
                        ' full-text flag.
                        rv.SearchDocuments(fieldvalue, tf.IsFullTextSearchEnabled())

                    Case "-4"
                        Select Case _searchCriteria.GetText(f2name).ToString()

                            Case "CONTAINS", ""
                                rv.FilterOtherPartyContains(fieldvalue)

                            Case "EQUALS"
                                rv.FilterOtherPartyEquals(fieldvalue)

                            Case "BETWEEN"
                                rv.FilterOtherPartyName(fieldvalue, fieldvalueto)

                            Case "LESSTHANOREQUALTO"
                                rv.FilterOtherPartyAtMost(fieldvalue)

                            Case "GREATERTHANOREQUALTO"
                                rv.FilterOtherPartyAtLeast(fieldvalue)

                            Case "LESSTHAN"
                                rv.FilterOtherPartyBelow(fieldvalue)

                            Case "GREATERTHAN"
                                rv.FilterOtherPartyAbove(fieldvalue)

                            Case "ISNULL"
                                rv.IncludeOtherPartyColumn()

                            Case "ISNOTNULL"
                                rv.ExcludeOtherPartyColumn()

                        End Select

                    ' Input is checked and rewritten before filtering. A parsable date is written
                    ' back in short date form, so the box redisplays the date as read, and
                    ' DUENDAYS expects a whole number ("07" is written back as "7"). A non-empty
                    ' value that fails to parse adds a message, which also stops the reload.
                    Case "-5"

                        Dim dateparse As Boolean
                        Dim dateparseto As Boolean
                        Dim dateparsedays As Boolean
                        Dim datevalue As Date
                        Dim datevalueto As Date
                        Dim daysvalue As Integer

                        ' Date.TryParse follows the current culture, so both the accepted formats
                        ' and the rewritten short date depend on the server's culture settings.
                        dateparse = Date.TryParse(fieldvalue, datevalue)
                        dateparseto = Date.TryParse(fieldvalueto, datevalueto)
                        dateparsedays = Integer.TryParse(fieldvalue, daysvalue)

                        If _searchCriteria.GetText(f2name) = "DUENDAYS" Then
                            If dateparsedays Then
                                _searchCriteria.SetValue(f3name, daysvalue.ToString())
                            ElseIf (Not String.IsNullOrEmpty(fieldvalue)) Then
                                Me.AddMessage("Invalid number of days at line " + linenumber.ToString())
                            End If
                        Else
                            If dateparse Then
                                _searchCriteria.SetValue(f3name, datevalue.ToShortDateString())
                            ElseIf (Not String.IsNullOrEmpty(fieldvalue)) Then
                                Me.AddMessage("Invalid date at line " + linenumber.ToString())
                            End If

                            If dateparseto Then
                                _searchCriteria.SetValue(f4name, datevalueto.ToShortDateString())
                            ElseIf (Not String.IsNullOrEmpty(fieldvalueto)) Then
                                Me.AddMessage("Invalid to-date at line " + linenumber.ToString())
                            End If
                        End If

                        ' A comparison filters only when its date parsed. BETWEEN uses whichever
                        ' ends parsed: both give a range, only the from-date gives from-onwards,
                        ' and only the to-date gives up-to.
                        Select Case _searchCriteria.GetText(f2name).ToString()

                            Case "CONTAINS", "EQUALS", ""

                                If dateparse Then
                                    rv.FilterScheduleEqualsDate(datevalue)
                                End If

                            Case "BETWEEN"
                                If dateparse And dateparseto Then
                                    rv.FilterScheduleRange(datevalue, datevalueto)

                                ElseIf dateparse Then
                                    rv.FilterScheduleFromDate(datevalue)

                                ElseIf dateparseto Then
                                    rv.FilterScheduleUntilDate(datevalueto)

                                End If

                            Case "LESSTHANOREQUALTO"
                                If dateparse Then
                                    rv.FilterScheduleUntilDate(datevalue)

                                End If

                            Case "GREATERTHANOREQUALTO"
                                If dateparse Then
                                    rv.FilterScheduleFromDate(datevalue)

                                End If

                            Case "LESSTHAN"
                                If dateparse Then
                                    rv.FilterScheduleBeforeDate(datevalue)

                                End If

                            Case "GREATERTHAN"

                                If dateparse Then
                                    rv.FilterScheduleAfterDate(datevalue)
                                End If

                            Case "DUENDAYS"
                                rv.FilterScheduleDueInDays(daysvalue)

                        End Select

                    ' Other type values are expected to carry the one-letter prefix given to
                    ' AddAll, "U" for text field types and "N" for schedule types, followed by a
                    ' numeric id. "U12" gives prefix "U" and fieldid 12. A non-numeric remainder
                    ' makes Convert.ToInt32 raise an exception, and any other prefix adds no
                    ' filter.
                    Case Else
                        Dim fieldprefix As String = _searchCriteria.GetText(f1name).ToString().Substring(0, 1)
                        Dim fieldid As Integer = Convert.ToInt32(_searchCriteria.GetText(f1name).ToString().Substring(1))

                        If fieldprefix = "U" Then

                            Select Case _searchCriteria.GetText(f2name).ToString()

                                Case "CONTAINS", ""
                                    rv.FilterTypedTextContains(fieldvalue, fieldid, True)

                                Case "EQUALS"
                                    rv.FilterTypedTextEquals(fieldvalue, fieldid)

                                Case "BETWEEN"
                                    rv.SearchTypedText(fieldvalue, fieldvalueto, fieldid)

                                Case "LESSTHANOREQUALTO"
                                    rv.FilterTypedTextAtMost(fieldvalue, fieldid)

                                Case "GREATERTHANOREQUALTO"
                                    rv.FilterTypedTextAtLeast(fieldvalue, fieldid)

                                Case "LESSTHAN"
                                    rv.FilterTypedTextBelow(fieldvalue, fieldid)

                                Case "GREATERTHAN"
                                    rv.FilterTypedTextAbove(fieldvalue, fieldid)

                                Case "ISNULL"
                                    rv.RequireTextType(fieldid)

                                Case "ISNOTNULL"
                                    rv.ExcludeTextType(fieldid)

                            End Select

                        ElseIf fieldprefix = "N" Then

                            ' Repeats the any-schedule date handling, passing fieldid so each
                            ' filter targets that schedule type. Unlike the -5 case, ISNULL and
                            ' ISNOTNULL are accepted here.
                            Dim dateparse As Boolean
                            Dim dateparseto As Boolean
                            Dim dateparsedays As Boolean
                            Dim datevalue As Date
                            Dim datevalueto As Date
                            Dim daysvalue As Integer

                            dateparse = Date.TryParse(fieldvalue, datevalue)
                            dateparseto = Date.TryParse(fieldvalueto, datevalueto)
                            dateparsedays = Integer.TryParse(fieldvalue, daysvalue)

                            If _searchCriteria.GetText(f2name) = "DUENDAYS" Then
                                If dateparsedays Then
                                    _searchCriteria.SetValue(f3name, daysvalue.ToString())
                                ElseIf (Not String.IsNullOrEmpty(fieldvalue)) Then
                                    Me.AddMessage("Invalid number of days at line " + linenumber.ToString())
                                End If
                            Else
                                If dateparse Then
                                    _searchCriteria.SetValue(f3name, datevalue.ToShortDateString())
                                ElseIf (Not String.IsNullOrEmpty(fieldvalue)) Then
                                    Me.AddMessage("Invalid date at line " + linenumber.ToString())
                                End If

                                If dateparseto Then
                                    _searchCriteria.SetValue(f4name, datevalueto.ToShortDateString())
                                ElseIf (Not String.IsNullOrEmpty(fieldvalueto)) Then
                                    Me.AddMessage("Invalid to-date at line " + linenumber.ToString())
                                End If
                            End If

                            Select Case _searchCriteria.GetText(f2name).ToString()

                                Case "CONTAINS", "EQUALS", ""

                                    If dateparse Then
                                        rv.FilterScheduleEqualsDays(datevalue, fieldid)
                                    End If

                                Case "BETWEEN"
                                    If dateparse And dateparseto Then
                                        rv.FilterScheduleBetween(datevalue, datevalueto, fieldid)

                                    ElseIf dateparse Then
                                        rv.FilterScheduleFromDays(datevalue, fieldid)

                                    ElseIf dateparseto Then
                                        rv.FilterScheduleUntilDays(datevalueto, fieldid)

                                    End If

                                Case "LESSTHANOREQUALTO"
                                    If dateparse Then
                                        rv.FilterScheduleUntilDays(datevalue, fieldid)

                                    End If

                                Case "GREATERTHANOREQUALTO"
                                    If dateparse Then
                                        rv.FilterScheduleFromDays(datevalue, fieldid)

                                    End If

                                Case "LESSTHAN"
                                    If dateparse Then
                                        rv.FilterScheduleBeforeDays(datevalue, fieldid)

                                    End If

                                Case "GREATERTHAN"

                                    If dateparse Then
                                        rv.FilterScheduleAfterDays(datevalue, fieldid)
                                    End If
                                Case "ISNULL"
                                    rv.RequireScheduleEvents(fieldid)

                                Case "ISNOTNULL"
                                    rv.SelectScheduleEvents(fieldid)

                                Case "DUENDAYS"
                                    rv.FilterScheduleTypeDue(daysvalue, fieldid)

                            End Select

                        End If


                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Messages are joined by an HTML line break; HandleAction cleared _resultMessage, so the first
    ''' message of a search stands alone. Turning off _refreshOnSearch keeps Reload from replacing
    ''' them with the count.
    ''' </summary>
    Private Sub AddMessage(ByVal message As String)
        If Not String.IsNullOrEmpty(Me._resultMessage) Then
            Me._resultMessage += "<br />"
        End If
        Me._resultMessage += message
        Me._refreshOnSearch = False
    End Sub

    ''' <summary>
    ''' Each getter builds its control once, first writing the control's default into the criteria.
    ''' Later calls return the same instance, so loading posted values and rendering work on one
    ''' object.
    ''' </summary>
    Protected Function GetContractIdBox() As TextFieldControl

        If Me._contractIdBox Is Nothing Then
            Me._searchCriteria.SetValue("contract_id", "")
            Me._contractIdBox = New TextFieldControl("", _searchCriteria.GetQualifiedName("contract_id"), _searchCriteria, True, 10, Me.Session, Me)
            Me._contractIdBox.SetKeyPressScript("onContractIdKeypress()")
            Me._contractIdBox.SetWidth(New Unit(80, UnitType.Pixel))

        End If

        Return Me._contractIdBox

    End Function

    ''' <summary>
    ''' id_search_option starts at "N"; HandleAction treats "Y" as the "show related contracts"
    ''' option labelled in PrepareTable.
    ''' </summary>
    Protected Function GetIdSearchOptionField() As SafetyCheckField
        If Me._idSearchOption Is Nothing Then
            _searchCriteria.SetValue("id_search_option", "N")
            Me._idSearchOption = New SafetyCheckField("", "", _searchCriteria.GetQualifiedName("id_search_option"), _searchCriteria, True, Me.Session, Me)
        End If
        Return Me._idSearchOption
    End Function

    Protected Function GetNDaysBox() As TextFieldControl
        If Me._nDaysBox Is Nothing Then
            _searchCriteria.SetValue("ndays", "")
            Me._nDaysBox = New TextFieldControl("", _searchCriteria.GetQualifiedName("ndays"), _searchCriteria, True, 10, Me.Session, Me)
            Me._nDaysBox.SetKeyPressScript("onNDaysKeypress()")
            Me._nDaysBox.SetWidth(New Unit(80, UnitType.Pixel))

        End If

        Return Me._nDaysBox

    End Function

    ''' <summary>
    ''' Built when first needed or after OnChildReturn, and a rebuild keeps the current otherparty
    ''' value. The list holds active organisations matched on other_party_id against the ConFilter
    ''' contract search, which in enterprise edition is itself limited to _businessUnitSource.
    ''' </summary>
    Protected Function CreateOtherPartyFilter() As SelectionField

        ' NOTE: In shared contract  world, this KVP can not simply be a LOV on the
        ' other party, but we want a lookup with an "All Other parties" option
        ' we make this option by specifying the nested "ConFilter" list

        ' NOTE: In future, the "All Contracts" this is operating out of, and/or
        ' other filters may result in the otherparty list "kvp".  So this point here
        ' should be moved down when testing nested filters....

        If Me._otherPartyFilter Is Nothing Or Me._otherPartyReset Then

            If Not Me._otherPartyReset Then
                Me._searchCriteria.SetValue("otherparty", "")
            End If
            Dim contractFilter As New ContractSearch(Convert.ToInt32(Me.Session.Options.GetRawValue("user_id")), Me.Session.GetCurrentConnection(), EntityList.QualifyListName("ConFilter"))
            If (Me.Session.Policy.IsEnterpriseEdition()) Then
                contractFilter.FilterBusinessUnit(Me._businessUnitSource)
            End If

            Dim organisations As New OrganisationRecord(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("OtherParties"))
            organisations.AddEqualsFilter(contractFilter, "organisation_id", "cm_contract", "other_party_id")

            organisations.FilterByActive(True)
            organisations.Load()

            Me._otherPartyFilter = New SelectionField("", _searchCriteria.GetQualifiedName("otherparty"), _searchCriteria, True, CType(organisations, EntityList), Session, Me)

            Me._otherPartyFilter.PromptText = "All Other Parties"
            Me._otherPartyFilter.SetWidth(New Unit(190, UnitType.Pixel))

            Me._otherPartyReset = False

        End If

        Return Me._otherPartyFilter

    End Function

    ''' <summary>
    ''' Never reset by OnChildReturn, so this list is loaded once per page instance. Outside
    ''' enterprise edition a BusUnitList is loaded here because _businessUnitSource is not set then.
    ''' </summary>
    Protected Function CreateContractTypeFilter() As SelectionField

        If Me._contractTypeFilter Is Nothing Then

            _searchCriteria.SetValue("contract_type_id", "")
            ' Init filter

            Dim contractTypes As ContractTypeCollection
            Dim units As BusUnitList
            If (Not Session.Policy.IsEnterpriseEdition()) Then
                units = New BusUnitList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("dummyBusinessUnitList"), Me.Session.Options)
                units.Load()
                contractTypes = New ContractTypeCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("ContractTypes"), CType(units, EntityList), False)
            Else
                contractTypes = New ContractTypeCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("ContractTypes"), _businessUnitSource, False)
            End If

            contractTypes.Load()
            Me._contractTypeFilter = New SelectionField("", _searchCriteria.GetQualifiedName("contract_type_id"), _searchCriteria, True, contractTypes, Session, Me)
            Me._contractTypeFilter.PromptText = "All Contract Types"
            Me._contractTypeFilter.SetWidth(New Unit(190, UnitType.Pixel))

        End If

        Return Me._contractTypeFilter

    End Function

    ''' <summary>
    ''' The "All statuses" prompt is always offered. The two extra items carrying the "o" and "i"
    ''' codes that HandleAction interprets are added only when CheckEnterpriseLicence is true.
    ''' </summary>
    Protected Function CreateStatusFilter() As SelectionField

        If Me._statusFilter Is Nothing Or Me._statusReset Then

            If Not Me._statusReset Then
                _searchCriteria.SetValue("status_option", "o")
            End If

            Dim statuses As StatusType = New StatusType(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("Statuses"), Me.Session.Policy.CheckEnterpriseLicence())

            If Me.Session.Policy.IsEnterpriseEdition() Then
                statuses.FilterByUser(Me._businessUnitSource, Me.Session.Options)
            End If

            statuses.Load()

            Me._statusFilter = New SelectionField("", _searchCriteria.GetQualifiedName("status_option"), _searchCriteria, True, statuses, Session, Me)
            Me._statusFilter.PromptText = "All statuses"

            If Me.Session.Policy.CheckEnterpriseLicence() Then
                Me._statusFilter.AddItem("All active contracts", "o")
                Me._statusFilter.AddItem("All inactive contracts", "i")
            End If
            Me._statusFilter.SetWidth(New Unit(190, UnitType.Pixel))
            Me._statusReset = False

        End If

        Return Me._statusFilter
    End Function

    ''' <summary>
    ''' Starts the criteria at "*" and lists the units valid for the View lock, without the default
    ''' group. HandleAction reads the choice only in enterprise edition and advanced mode.
    ''' </summary>
    Protected Function CreateBusinessUnitFilter() As SelectionField

        If Me._businessUnitFilter Is Nothing Then

            Me._searchCriteria.SetValue("bus_unit_id", "*")

            ' Init filter
            Dim SecurityLocation As String = DataNode.QualifyName("cm_contract") & "/locks/View"

            Dim units As BusUnitList = New BusUnitList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("BusinessUnits"), Me.Session.Options.GetValidLists(SecurityLocation, ""), SecurityGroup.GroupScope.All)

            units.ExcludeDefaultGroup()
            units.Load()

            Me._businessUnitFilter = New SelectionField("", _searchCriteria.GetQualifiedName("bus_unit_id"), _searchCriteria, True, units, Session, Me)
            Me._businessUnitFilter.PromptText = "All Business Units"

            Me._businessUnitFilter.SetWidth(New Unit(190, UnitType.Pixel))

        End If

        Return Me._businessUnitFilter

    End Function

    ''' <summary>
    ''' Nothing and an empty list both tell a getter to build its four controls.
    ''' </summary>
    Private Function IsEmptyList(ByVal x As IList) As Boolean
        If x Is Nothing Then
            Return True
        ElseIf x.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' All four type lists share one searchTypes source made from text field types (prefix "U") and
    ''' schedule types (prefix "N"), and each list then gets the fixed negative-coded items. A reset
    ''' rebuilds all four and keeps their values. z must be 0 to 3, because the List indexer raises
    ''' ArgumentOutOfRangeException otherwise.
    ''' </summary>
    Protected Function GetSearchTypeFilter(ByVal z As Integer) As SelectionField

        If Me.IsEmptyList(Me._searchTypeFilters) Or Me._searchTypesReset Then

            Me._searchTypeFilters = New List(Of SelectionField)(4)

            Dim tf As LanroRexApplication = CType(Me.Session.Policy, LanroRexApplication)

            Dim searchTypes As DescriptionKeyList = New DescriptionKeyList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("SearchTypes"))

            Dim textFieldTypes As SelectableList = New SelectableList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("TextFieldTypes"))

            If Me.Session.Policy.IsEnterpriseEdition() Then
                textFieldTypes.AddContractTextFilter(Me._businessUnitSource, Me.Session.Options)

            End If

            textFieldTypes.Load()
            searchTypes.AddAll(textFieldTypes, "U", "Field: ")

            Dim scheduleTypes As ScheduleType2 = New ScheduleType2(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("ScheduleFieldTypes"))

            If Me.Session.Policy.IsEnterpriseEdition() Then
                scheduleTypes.ApplyBusUnitSecurity(Me._businessUnitSource, Me.Session.Options)

            End If

            scheduleTypes.Load()

            searchTypes.AddAll(scheduleTypes, "N", "Event Date: ")

            For i As Integer = 0 To 3
                Dim kjf As String
                kjf = "search_type_" + i.ToString()

                If Not Me._searchTypesReset Then
                    _searchCriteria.SetValue(kjf, "")
                End If
                Dim withField As SelectionField = New SelectionField("", _searchCriteria.GetQualifiedName(kjf), _searchCriteria, True, CType(searchTypes, EntityList), Session, Me)

                withField.AddItem("Contract Title", "-1")
                withField.AddItem("Contract Summary", "-2")

                ' The -3 document item and the longer prompt depend on the same full-text flag
                ' that ApplySearchLine tests.
                If (tf.IsFullTextSearchEnabled()) Then

                    withField.AddItem("Contract Documents", "-3")
                End If

                withField.AddItem("Other Party", "-4")

                withField.AddItem("Event Date for any schedule", "-5")

                withField.ShowPrompt = True

                If (tf.IsFullTextSearchEnabled()) Then
                    withField.PromptText = "Any field or document"

                Else
                    withField.PromptText = "Any field"

                End If
                withField.SetWidth(New Unit(275, UnitType.Pixel))
                withField.OnChangeScript = "OnSearchTypeChanged(this)"

                Me._searchTypeFilters.Add(withField)

            Next
            Me._searchTypesReset = False

        End If

        Return Me._searchTypeFilters(z)

    End Function

    ''' <summary>
    ''' CONTAINS is not among the values: the "contains" prompt is the empty value, which
    ''' ApplySearchLine treats as CONTAINS. Each line's criteria starts at "CONTAINS".
    ''' </summary>
    Protected Function GetSearchModeFilter(ByVal z As Integer) As SelectionField

        If Me.IsEmptyList(Me._searchModeFilters) Then
            Me._searchModeFilters = New List(Of SelectionField)(4)
            For i As Integer = 0 To 3
                Dim kjf As String
                kjf = "search_mode_" + i.ToString()
                _searchCriteria.SetValue(kjf, "CONTAINS")

                ' DUENDAYS is acted on only for the -5 and "N" search types; other types have no
                ' case for it.
                Dim toAdd As SelectionField = New SelectionField("", _searchCriteria.GetQualifiedName(kjf), _searchCriteria, True, New String() {"EQUALS", "BETWEEN", "LESSTHANOREQUALTO", "GREATERTHANOREQUALTO", "LESSTHAN", "GREATERTHAN", "ISNOTNULL", "ISNULL", "DUENDAYS"}, New String() {"equals", "is between", "is less than or equals", "is greater or equals", "is less than", "is greater than", "is defined", "is undefined", "is due in N days"}, Session, Me)
                toAdd.SetWidth(New Unit(150, UnitType.Pixel))
                toAdd.PromptText = "contains"
                toAdd.OnChangeScript = "OnSearchModeChanged(this)"


                Me._searchModeFilters.Add(toAdd)

            Next

        End If

        Return Me._searchModeFilters(z)

    End Function

    Protected Function GetSearchValueBox(ByVal z As Integer) As TextFieldControl

        If Me.IsEmptyList(Me._searchValueBoxes) Then
            Me._searchValueBoxes = New List(Of TextFieldControl)(4)
            For i As Integer = 0 To 3
                Dim kjf As String
                kjf = "search_value_" + i.ToString()

                _searchCriteria.SetValue(kjf, "")

                Dim toAdd As TextFieldControl = New TextFieldControl("", _searchCriteria.GetQualifiedName(kjf), _searchCriteria, True, 300, Session, Me)
                toAdd.ColumnCount = 100

                Me._searchValueBoxes.Add(toAdd)

            Next

        End If

        ' The width is reset to 140 on every call because PrepareTable widens box 0 to 300 in
        ' simple mode; without this the wider box would carry into advanced mode.
        Dim returnObj As TextFieldControl = Me._searchValueBoxes(z)
        returnObj.SetWidth(New Unit(140, UnitType.Pixel))
        Return returnObj

    End Function

    Protected Function GetSearchValueToBox(ByVal z As Integer) As TextFieldControl

        If Me.IsEmptyList(Me._searchValueToBoxes) Then
            Me._searchValueToBoxes = New List(Of TextFieldControl)(4)
            For i As Integer = 0 To 3
                Dim kjf As String
                kjf = "search_value_to_" + i.ToString()

                _searchCriteria.SetValue(kjf, "")

                Dim toAdd As TextFieldControl = New TextFieldControl("", _searchCriteria.GetQualifiedName(kjf), _searchCriteria, True, 300, Session, Me)
                toAdd.ColumnCount = 100
                toAdd.SetWidth(New Unit(140, UnitType.Pixel))

                Me._searchValueToBoxes.Add(toAdd)

            Next

        End If

        Return Me._searchValueToBoxes(z)

    End Function

    ''' <summary>
    ''' Unlike most builders, the width and the clearing of the reset flag happen on every call,
    ''' outside the build block.
    ''' </summary>
    Protected Function CreateRoleTypeFilter() As SelectionField
        If Me._roleTypeFilter Is Nothing Or Me._roleTypeReset Then

            Dim tf As LanroRexApplication = CType(Me.Session.Policy, LanroRexApplication)

            If Not Me._roleTypeReset Then
                _searchCriteria.SetValue("role_type", "")
            End If

            ' Init filter
            Dim roleTypes As RoleTypeRepository = New RoleTypeRepository(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("RoleTypes"))
            If Me.Session.Policy.IsEnterpriseEdition() Then
                roleTypes.ApplyContractFilter(Me._businessUnitSource, Me.Session.Options)

            End If


            roleTypes.Load()
            Me._roleTypeFilter = New SelectionField("", _searchCriteria.GetQualifiedName("role_type"), _searchCriteria, True, roleTypes, Session, Me)

            Me._roleTypeFilter.ShowPrompt = True

            Me._roleTypeFilter.PromptText = "Any Role"

        End If

        Me._roleTypeFilter.SetWidth(New Unit(200, UnitType.Pixel))

        Me._roleTypeReset = False

        Return Me._roleTypeFilter
    End Function

    ''' <summary>
    ''' Users are the active ones from the session's business units. The three negative codes are
    ''' the assignment choices that HandleAction decodes before treating a value as a user id.
    ''' </summary>
    Protected Function CreateRoleUserFilter() As SelectionField
        If Me._roleUserFilter Is Nothing Or Me._roleUserReset Then

            Dim tf As LanroRexApplication = CType(Me.Session.Policy, LanroRexApplication)

            If Not Me._roleUserReset Then
                _searchCriteria.SetValue("role_user", "")
            End If

            ' Init filter
            Dim users As SecUserList = New SecUserList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("Users"), CType(Me.Session.Options.GetBusinessUnits(), EntityList))
            users.FilterActiveUsers()
            users.Load()

            Me._roleUserFilter = New SelectionField("", _searchCriteria.GetQualifiedName("role_user"), _searchCriteria, True, users, Session, Me)
            Me._roleUserFilter.ShowPrompt = True
            Me._roleUserFilter.AddItem("ASSIGNED", (-1).ToString())
            Me._roleUserFilter.AddItem("ASSIGNED TO ME", (-3).ToString())
            Me._roleUserFilter.AddItem("NOT ASSIGNED", (-2).ToString())

            Me._roleUserFilter.PromptText = "Any Assignment"

        End If

        Me._roleUserFilter.SetWidth(New Unit(200, UnitType.Pixel))

        Me._roleUserReset = False

        Return Me._roleUserFilter
    End Function

    ''' <summary>
    ''' ls is inserted as raw HTML inside a paragraph with editfieldtitle styling.
    ''' </summary>
    Private Function CreateTitleCell(ByVal row As TableRow, ByVal ls As String) As TableCell

        ' Create a table cell to be displayed in a given table row, and if a field name is specified then create a field title
        ' already nested as literal text within, and add the cell to the row before returning a reference to it.
        Dim cell As New TableCell
        With cell
            .Text = "<p>" + ls + "</p>"
            .CssClass = "editfieldtitle"

        End With
        row.Cells.Add(cell)

        Return cell

    End Function

    Private Function CreateCell(ByVal row As TableRow) As TableCell

        ' Create a table cell to be displayed in a given table row, add it to the row object and then return a reference to it.
        Dim sq As New TableCell

        With row.Cells

            Dim ctr As Integer = .Add(sq)

        End With
        Return sq
    End Function

    Protected Overrides Sub PrepareTable(ByVal o As System.Web.UI.WebControls.WebControl)
        ' simple holds InAdvanced(), so it is True in advanced mode: the link then offers "Hide
        ' Advanced" and the full panels render. False gives "Show Advanced" and the two-field
        ' standard search.
        Dim simple As Boolean = InAdvanced()

        Dim cl As New ActionLink("search", "Search", "Search for contracts matching the given criteria", "0")
        ' Returning false from the click script cancels the postback, so the search action is
        ' posted only when ValidateOnSearchClick returns true.
        cl.OnClientClick = "if (!ValidateOnSearchClick()) return(false);"

        Dim ra As New ActionLink("clear", "Clear", "Clear the existing search criteria to begin a new search", "0")

        Dim pl As New GroupedDetailBox("Commands", _searchCriteria, True, Session, Me)
        pl._showHeading = False
        pl._showGroupRows = False
        pl.AddWebControlItem("Search", cl)
        pl.AddWebControlItem("Clear", ra)

        Dim changeMode As ActionLink

        If simple Then
            changeMode = New ActionLink("simplemode", "Hide Advanced", "Hide the advanced search options", "0")
            pl.AddWebControlItem("Simple", changeMode)
        Else
            changeMode = New ActionLink("advancedmode", "Show Advanced", "Show advanced search options", "0")
            pl.AddWebControlItem("Advanced", changeMode)

        End If

        pl.ShowEditor(o)

        ' Building these panels also creates any control not yet built, writing its default into
        ' the criteria.
        If simple Then


            Dim idsearch As GroupedDetailBox = New GroupedDetailBox("Search by contract ID", _searchCriteria, True, Session, Me)

            idsearch.AddControlItem("Contract ID", GetContractIdBox())
            idsearch.AddControlItem("", GetIdSearchOptionField())
            idsearch.AddTextItem("show related contracts")
            idsearch.ShowEditor(o)

            ' The Business Unit row appears only in enterprise edition, the only case in which
            ' HandleAction loads that control.
            Dim fc As New GroupedDetailBox("Search by filter", _searchCriteria, True, Session, Me)
            fc.AddControlItem("Contract Type", CreateContractTypeFilter())
            fc.AddControlItem("Other Party", CreateOtherPartyFilter())
            If Me.Session.Policy.IsEnterpriseEdition() Then
                fc.AddControlItem("Business Unit", CreateBusinessUnitFilter())
            End If
            fc.AddControlItem("Status", CreateStatusFilter())

            fc.StartNewGroup()
            fc.ShowEditor(o)


            ' Role type and role user read together as "<role> is <assignment>", matching how
            ' HandleAction combines the two values.
            Dim roleassigned As GroupedDetailBox = New GroupedDetailBox("Search by role", _searchCriteria, True, Session, Me)
            roleassigned._showHeading = False
            roleassigned.AddControlItem("Contract Role", CreateRoleTypeFilter())
            roleassigned.AddTextItem("is")
            roleassigned.AddControlItem("", CreateRoleUserFilter())


            roleassigned.ShowEditor(o)

            Dim stfn As GroupedDetailBox = New GroupedDetailBox("Search by key word", _searchCriteria, True, Session, Me)
            stfn._showHeading = True
            stfn._showGroupRows = False

            Dim nameseptrs As New List(Of TableRow)(4)
            Dim i As Integer
            For i = 0 To 3

                stfn.StartNewGroup()
                stfn.AddTextItem((i + 1).ToString())

                stfn.AddControlItem("Search Type", GetSearchTypeFilter(i))

                stfn.AddControlItem("Search Mode", GetSearchModeFilter(i))


                stfn.AddControlItem("Search Value", GetSearchValueBox(i))

                ' The "and" label and the to-box are visible only while the line's mode is
                ' BETWEEN, as read from the criteria for this render. The span ids are numbered by
                ' line, totext_0 to totext_3.
                Dim renderStyle As Boolean = (_searchCriteria.GetRawValue("search_mode_" + i.ToString()).ToString() = "BETWEEN")
                Dim renderText As String
                If renderStyle Then
                    renderText = "<span id=""totext_" + i.ToString() + """ class=""editfieldtitle""> and </span>"
                Else
                    renderText = "<span id=""totext_" + i.ToString() + """ class=""editfieldvalueinvisible""> and </span>"
                End If

                stfn.AddTextItem(renderText)

                GetSearchValueToBox(i).IsVisible2 = renderStyle

                stfn.AddControlItem("Search Value To", GetSearchValueToBox(i))

            Next


            stfn.ShowEditor(o)
        Else
            Dim sWithID As GroupedDetailBox = New GroupedDetailBox("Standard Contract Search", _searchCriteria, True, Session, Me)
            sWithID.AddControlItem("Contract ID", GetContractIdBox())
            Dim tValue As TextFieldControl = GetSearchValueBox(0)
            tValue.SetWidth(New Unit(300, UnitType.Pixel))

            sWithID.AddControlItem("Keyword/Value", tValue)
            sWithID.ShowEditor(o)
        End If


        ' The message is inserted as HTML, so the <br /> separators from AddMessage break lines.
        If _resultMessage.Length > 0 Then

            Dim tbl As Table
            tbl = New Table
            tbl.Width = New Unit(100, UnitType.Percentage)
            o.Controls.Add(tbl)

            Dim tr As New TableRow
            tbl.Rows.Add(tr)

            Dim tc As New TableCell()
            tc.CssClass = "editscreenmessages"
            tc.Text = "<nobr>" + _resultMessage + "</nobr>"
            tr.Cells.Add(tc)

        End If

    End Sub

    Public Overrides Function HasTopActions() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Every assignment to _records in this class stores a ContractSearch, and the cast relies on
    ''' that.
    ''' </summary>
    Protected Overrides Function GetCurrentProcess() As ReportPage
        Return New ContractSearchDataSource(CType(Me._records, ContractSearch), Me, Me.Session)
    End Function

    ''' <summary>
    ''' Flags five lists for rebuild after a child screen returns, while their selected criteria
    ''' values are kept. The contract type, business unit, mode and value controls are not rebuilt.
    ''' </summary>
    Protected Overrides Sub OnChildReturn(ByVal child As ScreenBase)
        MyBase.OnChildReturn(child)
        _statusReset = True
        _searchTypesReset = True
        _otherPartyReset = True
        _roleTypeReset = True
        _roleUserReset = True
    End Sub

End Class
