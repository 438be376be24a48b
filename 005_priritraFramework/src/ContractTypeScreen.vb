''' <summary>
''' Builds the edit screen for a contract type. Named sections are created first, then filled with
''' text fields, selection fields and priority lists. Each priority list is prepared the same way:
''' the candidates from a lookup list are merged into the record's selected list, given a sort order
''' and a caption, and then bound to a PriorityListControl. The GetPossible* functions load each
''' lookup list once and cache it in a field, and InitializeScreen relies on that cache. ExecuteLoad
''' later passes the same five selected lists to the persister. Business-unit parts appear only when
''' IsEnterpriseEdition is set.
''' </summary>
Friend NotInheritable Class ContractTypeScreen
  Inherits EditScreen

  ''' <summary>
  ''' Each cache field stays Nothing until its GetPossible* function first runs. Later calls on the
  ''' same screen instance return the loaded list without querying again.
  ''' </summary>
  Protected _roleList As RoleTypeRepository
  Protected _dateScheduleList As ScheduleType2
  Protected _textFieldList As SelectableList
  Protected _statusTypeList As StatusType
  Protected _businessUnitList As BusUnitList

  Public Sub New(ByVal pContext As DataNode, ByVal pOwnerPages As SessionContext, ByVal pOwnerForm As ScreenBase, ByVal pFormMode As ScreenMode)
    MyBase.New(pContext, pOwnerPages, pOwnerForm, pFormMode)

  End Sub

  Protected Overrides Sub ProcessDetailAction(ByVal request As System.Web.HttpRequest, ByVal pWizardCommand As String, ByVal pCommandParameter As String, ByVal pUniqueSessionID As String)

  End Sub

  ''' <summary>
  ''' Sections appear in the order of the AddSection calls, so moving a call reorders the screen.
  ''' Every section is created before any field is added, and the master/child section follows the
  ''' optional business-unit section.
  ''' </summary>
  Public Overrides Sub InitializeScreen()

    Dim pnlSummary As FieldCollection = Me.AddSection("Summary", "Summary details of contract type")

    Dim pnlOtherParty As FieldCollection = Me.AddSection("Other Party", "Help information relating to the other party")

    Dim pnlRoles As FieldCollection = Me.AddSection("Roles", "Roles relating to this contract type")

    Dim pnlSchedule As FieldCollection = Me.AddSection("Schedule", "Schedule definition for this contract type")

    Dim pnlUserFields As FieldCollection = Me.AddSection("User-Defined Fields", "Selection of user-defined fields for this contract type")

    Dim pnlStatuses As FieldCollection = AddSection("Statuses", "Define Statuses Available for this contract type")

    Dim pnlBu As FieldCollection = Nothing
    ' pnlBu stays Nothing unless IsEnterpriseEdition is set. The business-unit block below uses the same test, so
    ' it never adds to a Nothing panel.
    If Session.Policy.IsEnterpriseEdition() Then
      pnlBu = AddSection("Business Units", "Define which business units may use this contract type")
    End If

    ' This section is created after the optional business-unit section, so it is always last.
    Dim pnlmastersub As FieldCollection = AddSection("Master/Child", "Define whether this type of contract may be a master or child contract")
    Dim oBuEditForm As BusUnitList
    With pnlSummary
      'Summary
      .AddItem(New TextFieldControl("Description", DataNode.QualifyWithHash("cm_contract_type", "contr_type_descr"), Record, True, 50, Session, Me))
      oBuEditForm = Nothing

      ' oBuEditForm is only loaded under IsEnterpriseEdition. The later loop over it uses the same guard.
      If Session.Policy.IsEnterpriseEdition() Then
        Dim oParentNode As SecurityGroup = Nothing
        Dim session_id As String = ""
        ' The lock path depends on the mode. CreateNew gives "<namespaced name>/locks/Add" and
        ' Edit gives ".../locks/Edit". Any other mode leaves an empty string for the BusUnitList.
        Select Case DefaultMode
          Case ScreenMode.CreateNew
            session_id = Definition.GetNamespacedName + "/locks/Add"
          Case ScreenMode.Edit
            session_id = Definition.GetNamespacedName + "/locks/Edit"
        End Select
        oBuEditForm = New BusUnitList(Session.GetCurrentConnection, EntityList.QualifyListName("AllBusUnitList"), Session.Options, session_id, "")
        ' The exclusion is set before Load, which is the same order the other lookups use when
        ' they apply their filters.
        oBuEditForm.ExcludeDefaultGroup()
        oParentNode = New SecurityGroup(Session.GetCurrentConnection, EntityList.QualifyListName("AllGroupList"))
        oBuEditForm.Load()
        ' The loaded oBuEditForm provides the options for this dropdown. The same list drives the
        ' business-unit priority list further down, so both show the same units.
        .AddItem(New SelectionField("Business Unit", DataNode.QualifyWithHash("cm_contract_type", "bus_unit_id"), CType(Record, DataNode), True, CType(oBuEditForm, EntityList), Session, Me))

      End If
      .AddItem(New TextFieldControl("Default Contract Title", DataNode.QualifyWithHash("cm_contract_type", "def_contr_title"), Record, True, 50, Session, Me))

      .AddItem(New EditableField("Default Contract Title Help", DataNode.QualifyWithHash("cm_contract_type", "def_title_help"), Record, True, 0, Session, Me))

      'Other Party
      pnlOtherParty.AddItem(New EditableField("Other Party Help", DataNode.QualifyWithHash("cm_contract_type", "def_other_party_help"), Record, True, 0, Session, Me))

      ' These fields still go to pnlSummary through the With block, even though they come after
      ' the Other Party field.
      .AddItem(New EditableField("Default Contract Summary", DataNode.QualifyWithHash("cm_contract_type", "def_contract_summary"), Record, True, 0, Session, Me))
      .AddItem(New EditableField("Default Contract Summary Help", DataNode.QualifyWithHash("cm_contract_type", "def_contract_summary_help"), Record, True, 0, Session, Me))

    End With

    'Roles
    Dim dr As EntityList
    ' This is the record's stored list of selected roles. The two loops below add entries to it
    ' and number them before the control is built.
    dr = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)

    ' sortOrder is the 1-based position of the candidate in GetPossibleRoles. It is used only when
    ' a role has no stored order and no escalation order.
    Dim sortOrder As Integer = 0
    ' Each candidate role gets an entry, restored by key if it is missing. An entry without a sort
    ' order takes the role type's escalation_order, or else its position. Example: the third
    ' candidate, with neither value, gets 3.
    For Each kvp As DataFieldBase In Me.GetPossibleRoles
      sortOrder += 1
      If Not dr.ContainsKey(kvp.GetKeyValue) Then
        dr.RestoreKey(kvp.GetKeyValue)
      End If
      Dim o As DataNode = dr.GetByKey(kvp.GetKeyValue).GetRecord
      If Not o.HasValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder")) Then
        If kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_role_type", "escalation_order")) Then
          o.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), kvp.GetRecord.GetItemValue(DataNode.QualifyWithHash("cm_role_type", "escalation_order")))
        Else
          o.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), sortOrder)
        End If
      End If
      ' The caption or title is refreshed from the candidate's source tag every time the screen
      ' opens, overwriting stored text. Which property is set depends on the entry's concrete
      ' type.
      If TypeOf o Is ObjectDefinition Then
        CType(o, ObjectDefinition).Caption = kvp.GetRecord.GetSourceTag
      ElseIf TypeOf o Is RoleType Then
        o.SetValue("role_type_title", kvp.GetRecord.GetSourceTag)
      End If
    Next

    ' Entries that are still unnumbered here are those not among the candidates. They are numbered
    ' after the last candidate. Example: with 4 candidates, sortOrder is 4, so the first leftover
    ' entry gets 5.
    For Each kvp As DataFieldBase In dr
      If Not kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder")) Then
        sortOrder += 1
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), sortOrder)
      End If
    Next

    ' The code and label arrays pair by position: N Unavailable, Y Optional Unselected, S Optional
    ' Selected, R Required. "N" is the default code. Entries are ordered by sortingOrder, and the
    ' chosen code is stored in selectionOption.
    Dim f As PriorityListControl = New PriorityListControl("Roles required in new contracts", EntityList.QualifyListName("selectedRoleTypes"), Me.Record, CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList), DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), "Required", DataNode.QualifyWithHash("cm_contract_type_role", "selectionOption"), "N", New String() {"N", "Y", "S", "R"}, New String() {"Unavailable", "Optional Unselected", "Optional Selected", "Required"}, True, Me.Session, Me)
    f.ControlId = "Roles"
    pnlRoles.AddItem(f)

    'Schedule dates
    '--------------
    Dim ds As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("selectedSchedTypes")), EntityList)
    ' The counter restarts for each list, so positions are counted separately in each section.
    sortOrder = 0
    ' This follows the same merge as the roles, except that the fallback order is always the
    ' candidate position.
    For Each kvp As DataFieldBase In Me.GetPossibleDates
      sortOrder += 1
      If Not ds.ContainsKey(kvp.GetKeyValue) Then
        ds.RestoreKey(kvp.GetKeyValue)
      End If
      Dim o As DataNode = ds.GetByKey(kvp.GetKeyValue).GetRecord
      If Not o.HasValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder")) Then
        o.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), sortOrder)
      End If
      If TypeOf o Is ObjectDefinition Then
        CType(o, ObjectDefinition).Caption = kvp.GetRecord.GetSourceTag
      ElseIf TypeOf o Is ScheduleType Then
        o.SetValue("sched_type_title", kvp.GetRecord.GetSourceTag)
      End If
    Next
    ' The schedule keys "1" and "2" are pinned on every load, whatever their stored order. Key "1"
    ' gets 1 and key "2" gets ds.Count. Example: with 6 entries, key "2" gets 6. Any other entry
    ' without an order is numbered after the last candidate.
    For Each kvp As DataFieldBase In ds
      If kvp.GetKeyValue = "1" Then
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), 1)
      ElseIf kvp.GetKeyValue = "2" Then
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), ds.Count)
      ElseIf Not kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder")) Then
        sortOrder += 1
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), sortOrder)
      End If
    Next
    ' Dates add a fifth code, RR for "Required with reminder", which the other lists do not offer.
    Dim dateList As PriorityListControl = New PriorityListControl("Dates required in new contracts", EntityList.QualifyListName("selectedSchedTypes"), Me.Record, CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedSchedTypes")), EntityList), DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), "Required", DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption"), "N", New String() {"N", "Y", "S", "R", "RR"}, New String() {"Unavailable", "Optional Unselected", "Optional Selected", "Required", "Required with reminder"}, True, Session, Me)
    With dateList
      ' The top and bottom item codes match the pinning above: key "1" is first and key "2" is
      ' last. Each pinned key is given its own narrower set of choices through ApplyChoiceValue.
      .SetTopItemCode("1")
      .ApplyChoiceValue("1", New String() {"N", "Y", "S", "RR"}, "R")
      .SetBottomItemCode("2")
      .ApplyChoiceValue("2", New String() {"N", "Y"}, "S")
      .ControlId = "Dates"
      pnlSchedule.AddItem(dateList)
    End With

    'user defined fields
    '-------------
    Dim uf As EntityList
    uf = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList)
    sortOrder = 0
    ' This uses the same merge as the dates. The first loop tests and sets the plain name
    ' sortingOrder, while the leftover loop below tests the qualified cm_contract_type_text
    ' column.
    For Each kvp As DataFieldBase In Me.GetPossibleTextFields
      sortOrder += 1
      If Not uf.ContainsKey(kvp.GetKeyValue) Then
        uf.RestoreKey(kvp.GetKeyValue)
      End If
      Dim o As DataNode = uf.GetByKey(kvp.GetKeyValue).GetRecord
      If Not o.HasNamedValue("sortingOrder") Then
        o.SetValue("sortingOrder", sortOrder)
      End If
      If TypeOf o Is ObjectDefinition Then
        CType(o, ObjectDefinition).Caption = kvp.GetRecord.GetSourceTag
      ElseIf TypeOf o Is UserDefinedTextField Then
        o.SetValue("text_type_title", kvp.GetRecord.GetSourceTag)
      End If
    Next
    For Each kvp As DataFieldBase In uf
      If Not kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder")) Then
        sortOrder += 1
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder"), sortOrder)
      End If
    Next

    ' The codes and labels are the same four-way set used for the roles.
    Dim textList As PriorityListControl = New PriorityListControl("User-Defined Fields required in new contracts", EntityList.QualifyListName("selectedTextFields"), Record, CType(Record.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList), DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder"), "Required", DataNode.QualifyWithHash("cm_contract_type_text", "selectionOption"), "N", New String() {"N", "Y", "S", "R"}, New String() {"Unavailable", "Optional Unselected", "Optional Selected", "Required"}, True, Session, Me)
    With textList
      .ControlId = "Text"
      pnlUserFields.AddItem(textList)
    End With

    'statuses
    '---------------
    Dim oc As EntityList
    oc = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedStatusTypes")), EntityList)
    sortOrder = 0
    ' On a blank record, the first call to GetPossibleStatusTypes also restores keys "1" to "3"
    ' into this list with selectionOption "Y". This loop then only adds sort orders and captions,
    ' so those three statuses start as Available.
    For Each kvp As DataFieldBase In Me.GetPossibleStatusTypes
      sortOrder += 1
      If Not oc.ContainsKey(kvp.GetKeyValue) Then
        oc.RestoreKey(kvp.GetKeyValue)
      End If
      Dim o As DataNode = oc.GetByKey(kvp.GetKeyValue).GetRecord
      If Not o.HasNamedValue("sortingOrder") Then
        o.SetValue("sortingOrder", sortOrder)
      End If
      If TypeOf o Is ObjectDefinition Then
        CType(o, ObjectDefinition).Caption = kvp.GetRecord.GetSourceTag
      ElseIf TypeOf o Is StatusTypeRecord Then
        o.SetValue("status_descr", kvp.GetRecord.GetSourceTag)
      End If
    Next
    For Each kvp As DataFieldBase In oc
      If Not kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_contract_type_status", "sortingOrder")) Then
        sortOrder += 1
        kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_status", "sortingOrder"), sortOrder)
      End If
    Next
    ' Statuses have only two codes: N Unavailable and Y Available.
    Dim c As PriorityListControl = New PriorityListControl("Status Types Available To Contracts", EntityList.QualifyListName("selectedStatusTypes"), Me.Record, CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedStatusTypes")), EntityList), DataNode.QualifyWithHash("cm_contract_type_status", "sortingOrder"), "Required", DataNode.QualifyWithHash("cm_contract_type_status", "selectionOption"), "N", New String() {"N", "Y"}, New String() {"Unavailable", "Available"}, True, Me.Session, Me)
    c.ControlId = "Status"
    pnlStatuses.AddItem(c)

    'Availability of contract type
    If Session.Policy.IsEnterpriseEdition() Then

      Dim ow As EntityList
      ow = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedBusinessUnits")), EntityList)
      sortOrder = 0
      ' This iterates the same oBuEditForm that was loaded for the Business Unit dropdown. The
      ' test here matches the one that loaded it, so the list is never Nothing at this point.
      For Each kvp As DataFieldBase In oBuEditForm
        sortOrder += 1
        If Not ow.ContainsKey(kvp.GetKeyValue) Then
          ow.RestoreKey(kvp.GetKeyValue)
        End If
        Dim o As DataNode = ow.GetByKey(kvp.GetKeyValue).GetRecord
        If Not o.HasNamedValue("sortingOrder") Then
          o.SetValue("sortingOrder", sortOrder)
        End If
        If TypeOf o Is ObjectDefinition Then
          CType(o, ObjectDefinition).Caption = kvp.GetRecord.GetSourceTag
        ElseIf TypeOf o Is BusinessUnitEntity Then
          o.SetValue("sec_group_descr", kvp.GetRecord.GetSourceTag)
        End If
      Next
      For Each kvp As DataFieldBase In ow
        If Not kvp.GetRecord.HasValue(DataNode.QualifyWithHash("cm_contract_type_bu", "sortingOrder")) Then
          sortOrder += 1
          kvp.GetRecord.SetItemValue(DataNode.QualifyWithHash("cm_contract_type_bu", "sortingOrder"), sortOrder)
        End If
      Next
      ' The codes are N "Not used" and U "Used", under the column heading "Usage".
      Dim buList As PriorityListControl = New PriorityListControl("Business Units Using This Contract Type", EntityList.QualifyListName("selectedBusinessUnits"), Me.Record, CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedBusinessUnits")), EntityList), DataNode.QualifyWithHash("cm_contract_type_bu", "sortingOrder"), "Usage", DataNode.QualifyWithHash("cm_contract_type_bu", "selectionOption"), "N", New String() {"N", "U"}, New String() {"Not used", "Used"}, True, Me.Session, Me)
      With buList
        .ControlId = "Bu"
        pnlBu.AddItem(buList)
      End With
    End If

    'Master/child ability
    Dim f1 As SelectionField = New SelectionField("Availability as a master contract", Record.GetQualifiedName("master_contract"), CType(Me.Record, DataNode), True, ContractTypeRecord2.GetChildContractValues, ContractTypeRecord2.GetChildContractLabels, Session, Me)
    ' Both master/child fields bind to plain record columns named through Record.GetQualifiedName.
    ' Their values and labels come from ContractTypeRecord2.
    pnlmastersub.AddItem(f1)

    Dim f2 As SelectionField = New SelectionField("Availability as a child contract", Record.GetQualifiedName("sub_contract"), CType(Me.Record, DataNode), True, ContractTypeRecord2.GetMasterContractValues, ContractTypeRecord2.GetMasterContractLabels, Session, Me)
    pnlmastersub.AddItem(f2)

  End Sub

  ''' <summary>
  ''' Loads the candidate role types on the first call only. Under enterprise edition, the list is
  ''' first limited to the business units that Options reports as valid for the cm_role_type
  ''' "/locks/View" path. The cached list is returned on every later call.
  ''' </summary>
  Protected Function GetPossibleRoles() As RoleTypeRepository
    If Me._roleList Is Nothing Then
      Me._roleList = New RoleTypeRepository(Me.Session.GetCurrentConnection, EntityList.QualifyListName("PossibleRoles"))
      Dim oColumns As String = DataNode.QualifyName("cm_role_type") + "/locks/View"
      If Me.Session.Policy.IsEnterpriseEdition() Then
        Me._roleList.AddBusinessUnitCondition(Me.Session.Options.GetValidLists(oColumns, ""))
      End If
      Me._roleList.Load()
    End If
    Return Me._roleList
  End Function

  ''' <summary>
  ''' Loads the schedule types once and caches them in _dateScheduleList.
  ''' </summary>
  Protected Function GetPossibleDates() As ScheduleType2
    If Me._dateScheduleList Is Nothing Then
      Me._dateScheduleList = New ScheduleType2(Me.Session.GetCurrentConnection, EntityList.QualifyListName("PossibleDates"))
      Dim oColumns As String = DataNode.QualifyName("wf_sched_type") + "/locks/View"
      ' Schedule dates are always filtered by business unit, regardless of IsEnterpriseEdition, unlike the other
      ' lookups.
      Me._dateScheduleList.AddBusUnitFilter(Me.Session.Options.GetValidLists((oColumns), ""))
      Me._dateScheduleList.Load()
    End If
    Return Me._dateScheduleList
  End Function

  ''' <summary>
  ''' Loads the text-field types once. Under enterprise edition, they are filtered by the business
  ''' units valid for the cm_text_type view path.
  ''' </summary>
  Protected Function GetPossibleTextFields() As SelectableList

    If Me._textFieldList Is Nothing Then
      Me._textFieldList = New SelectableList(Me.Session.GetCurrentConnection, EntityList.QualifyListName("PossibleTextFields"))
      Dim oColumns As String = DataNode.QualifyName("cm_text_type") + "/locks/View"
      If Me.Session.Policy.IsEnterpriseEdition() Then
        Me._textFieldList.FilterByBusinessUnit(Me.Session.Options.GetValidLists((oColumns), ""))
      End If
      Me._textFieldList.Load()
    End If
    Return Me._textFieldList
  End Function

  ''' <summary>
  ''' Loads the status types once. The CheckEnterpriseLicence result is passed to the constructor,
  ''' separate from the conditional business-unit filter.
  ''' </summary>
  Protected Function GetPossibleStatusTypes() As StatusType

    If Me._statusTypeList Is Nothing Then
      Me._statusTypeList = New StatusType(Me.Session.GetCurrentConnection, EntityList.QualifyListName("PossibleStatusTypes"), Session.Policy.CheckEnterpriseLicence())
      Dim oColumns As String = DataNode.QualifyName("cm_status_type") + "/locks/View"
      If Me.Session.Policy.IsEnterpriseEdition() Then
        Me._statusTypeList.FilterByBusinessUnit(Me.Session.Options.GetValidLists((oColumns), ""))
      End If
      Me._statusTypeList.Load()

      ' This sits inside the cache-miss branch, so the preset runs at most once per screen
      ' instance. It only happens for a record in the Blank state.
      If Me.Record.State = RecordState.Blank Then
        Dim os As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedStatusTypes")), EntityList)
        os.RestoreKey("1")
        os.GetByKey("1").GetRecord.SetValue("selectionOption", "Y")
        os.RestoreKey("2")
        os.GetByKey("2").GetRecord.SetValue("selectionOption", "Y")
        os.RestoreKey("3")
        os.GetByKey("3").GetRecord.SetValue("selectionOption", "Y")
      End If
    End If
    Return Me._statusTypeList
  End Function

  Public Overrides Function GetScreenTitle() As String

    Dim sTitle As String

    ' CreateNew mode gives "...: New". Any other mode shows the definition's path and source tag,
    ' as in "Contract Type Maintenance Screen: <path> - <tag>".
    If Mode = ScreenMode.CreateNew Then
      sTitle = "Contract Type Maintenance Screen: New"
    Else
      sTitle = "Contract Type Maintenance Screen: " & Definition.GetPath & " - " & Definition.GetSourceTag
    End If
    Return sTitle
  End Function

  ''' <summary>
  ''' Passes each selected list to SaveAll with the same flag. The order is dates, text fields,
  ''' roles, statuses, then business units.
  ''' </summary>
  Protected Overrides Sub ExecuteLoad(ByVal pLockAction As DataPersister, ByVal registerSchedTypes As Boolean)

    Dim ds As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedSchedTypes")), EntityList)
    pLockAction.SaveAll(ds, registerSchedTypes)

    pLockAction.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList), registerSchedTypes)

    pLockAction.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList), registerSchedTypes)

    pLockAction.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedStatusTypes")), EntityList), registerSchedTypes)

    ' The business-unit list is saved even when IsEnterpriseEdition is off and no business-unit section was built.
    pLockAction.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("selectedBusinessUnits")), EntityList), registerSchedTypes)
  End Sub

End Class
