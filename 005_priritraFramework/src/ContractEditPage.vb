' Provides the contract maintenance screen, which edits existing contracts and also drives a
' wizard that enters new ones. The constructors choose what the session shows: the screen itself,
' or a WizardControl built on this page whose steps come from BuildPanels when the user holds the
' add lock. InitializeScreen rebuilds every section from flags derived from the record's contract
' type, and AttachBusinessUnitList refreshes the business-unit choices before calling it again.
' ProcessDetailAction answers grid actions by placing child screens in the session template with
' this page as parent. At save time ExecuteLoad queues roles, text fields, schedules, related
' contracts, the counterparty, new contacts and documents onto a DataPersister.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.ServiceModel

Imports C1.C1Report

''' <summary>
''' Acts both as an EditScreen and as the IContractPage the wizard calls. Several interface members
''' are implemented by methods with other names: LoadData is AttachBusinessUnitList, GetSteps is
''' BuildPanels, GetDataNode is GetParentRecord and GetTargetObject is GetContractRecord.
''' </summary>
Friend NotInheritable Class ContractEditPage
  Inherits EditScreen
  Implements IContractPage

#Region " Class member declarations "

  Public Parent2 As ScreenBase

  ''' <summary>
  ''' Set to True only by the new-contract constructor. The constructor for existing records leaves
  ''' it False.
  ''' </summary>
  Protected HoldsLock As Boolean = False
  ''' <summary>
  ''' Rebuilt as a new collection on every BuildPanels call, so earlier panel instances are not
  ''' reused.
  ''' </summary>
  Protected Panels As Microsoft.VisualBasic.Collection
  ''' <summary>
  ''' Created only in the new-contract constructor, and only when the user passes the cm_contract
  ''' add lock. Otherwise it stays Nothing.
  ''' </summary>
  Protected ContractLock As WizardControl
  ''' <summary>
  ''' Filled lazily by GetPossibleContractTypes and then handed to every panel BuildPanels creates,
  ''' so those panels share one collection.
  ''' </summary>
  Protected PossibleTypes As ContractTypeCollection
  ''' <summary>
  ''' Assigned only in the enterprise edition, inside InitializeScreen. AttachBusinessUnitList
  ''' relies on an earlier InitializeScreen call having set it.
  ''' </summary>
  Protected BusinessUnitField As SelectionField
  ''' <summary>
  ''' Set by ExecuteLoad when the record has no other_party_id. Nothing shown resets it, so later
  ''' saves on the same instance queue a counterparty again.
  ''' </summary>
  Protected OtherPartyAdded As Boolean = False

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Opens an existing record in the given mode. The screen itself becomes the session template,
  ''' and no wizard is created on this path.
  ''' </summary>
  Public Sub New(ByVal Tab As DataNode, ByVal Page As SessionContext, ByVal Parent As ScreenBase, ByVal InitialMode As ScreenMode)
    MyBase.New(Tab, Page, Parent, InitialMode)
    Me.Record.AddChild(New OtherPartyNameMap())
    Me.Session.SetTemplate(Me)
    Me.CheckLocks()
  End Sub

  ''' <summary>
  ''' Starts a brand-new Contract2 record built from the session options and connection, in
  ''' CreateNew mode. The add lock on cm_contract decides whether the wizard or an access-denied
  ''' screen is shown.
  ''' </summary>
  Public Sub New(ByVal Page As SessionContext, ByVal Parent As ScreenBase)
    MyBase.New(New Contract2(Page.Options, Page.GetCurrentConnection()), Page, Parent, ScreenMode.CreateNew)
    Me.HoldsLock = True
    Me.Record.AddChild(New OtherPartyNameMap())
    Me.CheckLocks()
    ' To add a contract the current user must have add permission on the cm_contract table.
    If Me.Session.Options.controlVisible(DataNode.QualifyName("cm_contract") & "/locks/Add", "", 0) Then
      ' The user has access to this screen so add a lock for contract entry
      Me.ContractLock = New WizardControl(Me, Me, Me.Session)
      ' The wizard, not this screen, becomes the visible template, so entry begins with the panels
      ' from BuildPanels. This page is passed as both of the wizard's first two arguments.
      Me.Session.SetTemplate(Me.ContractLock)
    Else
      ' The user has no access to this screen
      Me.DenyAccess()
      ' The screen is still set as the template after DenyAccess, so the user lands on this page
      ' in its denied state.
      Me.Session.SetTemplate(Me)
    End If
  End Sub

#End Region

#Region " Detail actions "

  ''' <summary>
  ''' Action is split on underscores: part 0 names the list, part 1 the verb (NEW, DELETE, VIEWDOC,
  ''' VIEWCONTRACT, EDITCONTRACT) and part 2 the row key. For example, the ContractDocuments list
  ''' name followed by "_VIEWDOC_7" fetches the row keyed "7" and opens it in a DocumentHandler. Any
  ''' verb not listed falls through and does nothing.
  ''' </summary>
  Protected Overrides Sub ProcessDetailAction(ByVal Request As System.Web.HttpRequest, ByVal ActionType As String, ByVal Action As String, ByVal Argument As String)

    Select Case ActionType
      Case "detailfield"
        ' Because every underscore splits, the match below works only when the qualified list name
        ' equals components(0) on its own.
        Dim components() As String = Action.Split("_".ToCharArray)
        Select Case components(0)
          ' These Case values are computed at run time, and VB compares them in order. The first
          ' list name equal to components(0) wins.
          Case EntityList.QualifyListName("ContractTextFields")
            ' Handle a new contract text field.
            Select Case components(1)
              Case "NEW"
                ' Display the detail screen for editing the text fields.
                Dim dets As New TextFieldEditor(Me.Record, Me.Session, Me)
                Me.Session.SetTemplate(dets)
            End Select
          Case EntityList.QualifyListName("ContractRoles")
            ' Handle a new contract role.
            Select Case components(1)
              Case "NEW"
                ' Display the role selection screen.
                Dim cntr As New ContractRoleSelectorPage(Me.Record, Me.Session, Me)
                Me.Session.SetTemplate(cntr)
            End Select
          Case EntityList.QualifyListName("ContractSchedules")
            ' Handle a new contract schedule.
            Select Case components(1)
              Case "NEW"
                ' Display the schedule selection screen.
                Dim cntr As New ScheduleSelectionForm(Me.Record, Me.Session, Me)
                Me.Session.SetTemplate(cntr)
            End Select
          Case EntityList.QualifyListName("ContractDocuments")
            ' Handle a new document file link.
            Select Case components(1)
              Case "NEW"
                ' Display the document upload screen.
                Dim cntr As New ContractFileUpload(Me.Record, Me.Session, Me)
                Me.Session.SetTemplate(cntr)
              Case "DELETE"
                ' Delete the selected document
                Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractDocuments")), EntityList)
                ' Only the in-memory list changes here. ExecuteLoad later queues whatever
                ' GetDeletedItems returns for this same list.
                cp.RemoveByKey(components(2))
              Case "VIEWDOC"
                Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractDocuments")), EntityList)
                ' The list row is unwrapped to its DocumentEntity record, which DocumentHandler
                ' receives together with this page as the screen to return to.
                Dim docFile As DocumentEntity = CType(cp.GetByKey(components(2)).GetRecord(), DocumentEntity)
                Me.Session.SetTemplate(New DocumentHandler(docFile, Me, Me.Session))
            End Select
          Case EntityList.QualifyListName("MasterContracts")
            ' Handle a new master contract.
            Select Case components(1)
              Case "NEW"
                ' Display the master contract screen.
                Dim cntr As New MasterContractEditScreen(Me.Record, Me.Session, Me)
                Me.Session.SetTemplate(cntr)
              Case "VIEWCONTRACT"
                ' Display the selected contract read-only.
                Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("MasterContracts")), EntityList)
                Dim contract As DataNode = cp.GetByKey(components(2)).GetRecord()
                ' A nested ContractEditPage is opened with the first constructor, so it reuses the
                ' stored record, never starts a wizard, and comes back to this page.
                Me.Session.SetTemplate(New ContractEditPage(contract, Me.Session, Me, ScreenMode.DisplayOnly))
              Case "EDITCONTRACT"
                ' Display the selected contract for editing.
                Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("MasterContracts")), EntityList)
                Dim contract As DataNode = cp.GetByKey(components(2)).GetRecord()
                Me.Session.SetTemplate(New ContractEditPage(contract, Me.Session, Me, ScreenMode.Edit))
            End Select
          Case EntityList.QualifyListName("ChildContracts")
            ' Handle a new child contract.
            If components(1) = "NEW" Then
              ' Display a new child contract entry screen
              Dim cntr As New ChildContractEditor(Me.Record, Me.Session, Me)
              ' Unlike the other lists, ChildContracts uses an If chain. Verbs other than these
              ' three are ignored.
              Me.Session.SetTemplate(cntr)
            ElseIf components(1) = "VIEWCONTRACT" Then
              ' Display the selected contract read-only.
              Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ChildContracts")), EntityList)
              Dim contract As DataNode = cp.GetByKey(components(2)).GetRecord()
              Me.Session.SetTemplate(New ContractEditPage(contract, Me.Session, Me, ScreenMode.DisplayOnly))
            ElseIf components(1) = "EDITCONTRACT" Then
              ' Display the selected contract for editing.
              Dim cp As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ChildContracts")), EntityList)
              Dim contract As DataNode = cp.GetByKey(components(2)).GetRecord()
              Me.Session.SetTemplate(New ContractEditPage(contract, Me.Session, Me, ScreenMode.Edit))
            End If
        End Select
      ' Argument is converted with Convert.ToInt32, so a non-numeric value throws. The current
      ' template, not necessarily this page, is handed over as the screen to return to.
      Case "EnterRolesNewContact"
        ' Add a contact entered for the counterparty.
        Me.Session.SetTemplate(New AddContactRecord(Me.Record, Convert.ToInt32(Argument), New ContactPerson(Me.Session.GetCurrentConnection()), Me.Session, Me.Session.GetTemplate()))
    End Select

  End Sub

  ''' <summary>
  ''' Rebuilds the five sections every time it runs: summary, role assignment, schedule, documents
  ''' and related contracts. It is called again from AttachBusinessUnitList. Three flags taken from
  ''' the contract type decide which sections get content and which are disabled.
  ''' </summary>
  Public Overrides Sub InitializeScreen()

    ' Clearing first means a repeated call starts from empty sections rather than adding a second
    ' copy of each field.
    Me.ResetSections()

    ' Additional processing for contract entry where we need to add into our configurable data tabs. 
    Dim isCounterpartyRequired As Boolean = False
    Dim isContractRoleRequired As Boolean = False
    Dim isRelatedContractRequired As Boolean = False
    ' Determine if we have selected a contract type yet
    If Me.Record.HasNamedValue("contract_type_id") Then
      Dim contractTypeId As Integer = CInt(Me.Record.GetRawValue("contract_type_id"))
      ' The collection is loaded for the single type id. If Count is anything other than 1, all
      ' three flags stay False, so roles and related contracts are disabled and no extra
      ' text-field list is added.
      Dim ctl As New ContractTypeCollection(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("CurrentContractType"), contractTypeId)
      ctl.Load()
      If ctl.Count = 1 Then
        Dim ct As ContractTypeRecord2 = CType(CType(ctl(0), ContractTypeRecord).GetRecord(), ContractTypeRecord2)
        ' Determine if the selected contract's type has any support for a counterparty to be entered in parallel with the summary fields.
        For Each txtField As DataFieldBase In CType(ct.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList)
          ' One selected text field whose selectionOption is anything but "N" is enough; Exit For
          ' stops at the first one. An empty list leaves the flag False.
          If txtField.GetRecord().GetText("selectionOption") <> "N" Then
            isCounterpartyRequired = True
            Exit For
          End If
        Next
        ' Determine if roles are required
        For Each roleType As DataFieldBase In CType(ct.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)
          If roleType.GetRecord().GetText("selectionOption") <> "N" Then
            isContractRoleRequired = True
            Exit For
          End If
        Next
        ' VB's Or evaluates both sides. The related-contracts section is needed when either the
        ' master or the sub-contract setting is not "N".
        If ct.GetRawValue("master_contract").ToString <> "N" Or _
           ct.GetRawValue("sub_contract").ToString <> "N" Then
          isRelatedContractRequired = True
        End If
      End If
    End If

    Dim ov As FieldCollection = Me.AddSection("Contract Summary", "Summary information describing the contract")
    Dim roleAssignment As FieldCollection = Me.AddSection("Role Assignment", "Assignment of roles for this contract")
    Dim ov3 As FieldCollection = Me.AddSection("Schedule", "Define the schedule for this contract")
    ' The schedule section is capped at 900 px; the dates section added below is fixed at 600 px
    ' inside it.
    ov3.MaxWidth = 900
    Dim ov5 As FieldCollection = Me.AddSection("Documents", "Load documents relating to this contract")
    Dim ov6 As FieldCollection = Me.AddSection("Related Contracts", "Other contract that have a relationship to this contract.")
    ' Next Add the Text fields
    ov.AddItem(New ContractValueCell("ID#", DataNode.QualifyWithHash("cm_contract", "contract_id"), Me.Record, True, 50, Me.Session, Me))
    ov.AddItem(New ContractValueCell("Start Date", DataNode.QualifyVirtual("cm_contract", "start_date"), Me.Record, True, 50, Me.Session, Me))
    ov.AddItem(New TextFieldControl("Title", DataNode.QualifyWithHash("cm_contract", "title"), Me.Record, True, 75, Me.Session, Me))
    ov.AddItem(New ContractValueCell("Other party", "http://www.priritra.com/ns/data/dummy#CEOtherPartyName", Me.Record, False, 50, Me.Session, Me))
    ov.AddItem(New EditableField("Summary", DataNode.QualifyWithHash("cm_contract", "summary"), Me.Record, True, 0, Me.Session, Me))
    ov.AddItem(New ContractValueCell("Contract Type", DataNode.QualifyWithHash("cm_contract", "contract_type_id"), Me.Record, False, 50, Me.Session, Me))

    ' Outside the enterprise edition no business-unit field exists, and BusinessUnitField stays
    ' Nothing.
    If Me.Session.Policy.IsEnterpriseEdition() Then
      Dim lkCtrl As BusUnitList = Me.GetBusinessUnitList()
      Me.BusinessUnitField = New SelectionField("Business Unit", DataNode.QualifyWithHash("cm_contract", "bus_unit_id"), Me.Record, True, lkCtrl, Me.Session, Me)
      ov.AddItem(Me.BusinessUnitField)
    End If
    ' The status list comes from ContractTypeStatuses, which depends on the type. Without a type,
    ' status is shown as a read-only value cell.
    If Me.Record.HasNamedValue("contract_type_id") Then
      ' We display the status field as a dropdown
      Dim ctypestatuses As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractTypeStatuses")), EntityList)
      ov.AddItem(New SelectionField("Status", DataNode.QualifyWithHash("cm_contract", "status_type_id"), Me.Record, True, ctypestatuses, Me.Session, Me))
    Else
      ov.AddItem(New ContractValueCell("Status", DataNode.QualifyWithHash("cm_contract", "status_type_id"), Me.Record, False, 0, Me.Session, Me))
    End If
    If isContractRoleRequired Then
      roleAssignment.AddItem(New RoleGrid("Contract Roles", Me.Record, Me.Session, Me))
    Else
      ' The section is kept but disabled, so the set of sections stays the same whether or not
      ' roles apply.
      roleAssignment.IsEnabled = False
    End If
    ov3.AddItem(New ScheduleSummaryControl(Me.Record, Me.Session, Me))
    ov3.AddItem(New ContractRolesSummary(Me.Record, Me.Session, Me))
    Dim datesSetter As New DatesSection("Contract Dates", Me.Record, Me.Session, Me)
    datesSetter.SetWidth(Unit.Pixel(600))
    ov3.AddItem(datesSetter)

    ' When the policy reports the document feature available, a document list is shown. Otherwise
    ' the section holds only an explanatory help control.
    If CType(Me.Session.Policy, LanroRexApplication).IsAvailable() Then
      ' Add the document section
      ov5.AddItem(New DocumentListView("Contract Documents", Me.Record, Me.Session, Me))
    Else
      ' Add help text explaining what is available in the different editions of CM.
      Dim edition_ As String = "CEG3"
      ' Each edition code gets its own help text, put on a throwaway ObjectDefinition field
      ' "help1" that EditFieldHelpControl displays.
      Select Case edition_
        Case "CM2E"
          ' Enterprise edition
          Dim helpSet As New ObjectDefinition(Me.Session.GetCurrentConnection(), "helpinfo")
          helpSet.SetValue("help1", "This feature requires a Microsoft Sql Server database.")
          ov5.AddItem(New EditFieldHelpControl("", helpSet.GetQualifiedName("help1"), helpSet, Me.Session, Me))
        Case "CM2S"
          ' -- Standard edition
          Dim helpSet As New ObjectDefinition(Me.Session.GetCurrentConnection(), "helpinfo")
          ' The message names whichever of SQLSERVER and DOCUMENTS is missing. With both present
          ' but an OleDb provider, it asks for SQL Server instead. If none of these apply, help1
          ' is never set, but the control is still added.
          If Not CType(Me.Session.Policy, LanroRexApplication).HasFeature("SQLSERVER") And Not CType(Me.Session.Policy, LanroRexApplication).HasFeature("DOCUMENTS") Then
            helpSet.SetValue("help1", "This feature requires the activation of the SQLSERVER and DOCUMENTS features within your Contract Manager configuration. Please contact pririTra if you wish to add the ability to load and search your contract documents.")
          ElseIf Not CType(Me.Session.Policy, LanroRexApplication).HasFeature("SQLSERVER") Then
            helpSet.SetValue("help1", "This feature requires the activation of the SQLSERVER feature within your Contract Manager configuration. Please contact pririTra if you wish to add the ability to load and search your contract documents.")
          ElseIf Not CType(Me.Session.Policy, LanroRexApplication).HasFeature("DOCUMENTS") Then
            helpSet.SetValue("help1", "This feature requires the activation of the DOCUMENTS feature within your Contract Manager configuration. Please contact pririTra if you wish to add the ability to load and search your contract documents.")
          ElseIf Me.Session.GetCurrentConnection().Provider = DbConnectionSettings.ProviderKind.OleDb Then
            helpSet.SetValue("help1", "This feature has been activated however you need to be using a Microsoft Sql Server database in order to use it.")
          End If
          ov5.AddItem(New EditFieldHelpControl("", helpSet.GetQualifiedName("help1"), helpSet, Me.Session, Me))
        Case "CM2L"
          ' Light edition
          Dim helpSet As New ObjectDefinition(Me.Session.GetCurrentConnection(), "helpinfo")
          helpSet.SetValue("help1", "Document loading is available in the Standard and Enterprise editions of Contract Manager.")
          ov5.AddItem(New EditFieldHelpControl("", helpSet.GetQualifiedName("help1"), helpSet, Me.Session, Me))
        Case Else
          ' Undefined edition
          Dim helpSet As New ObjectDefinition(Me.Session.GetCurrentConnection(), "helpinfo")
          helpSet.SetValue("help1", "This feature is unavailable in this version of Contract Manager. " & _
              "Upgrading to the Standard or Enterprise edition enables document upload and key-word searching on those documents.")
          ov5.AddItem(New EditFieldHelpControl("", helpSet.GetQualifiedName("help1"), helpSet, Me.Session, Me))
      End Select
    End If
    ' Now add sections relating to the related contracts.
    If isRelatedContractRequired Then
      ' Test for missing master or child contract fields.
      If Me.Record.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract", "SubRequirement")) <> "N" Then
        ' GetStringOrEmpty yields "" when the value is absent, and "" is not "N". So a missing
        ' SubRequirement still shows the master grid, and the same holds for MasterRequirement
        ' below.
        ov6.AddItem(New ContractGrid("Master Contract", ContractGrid.ContractMode.Master, Me.Record, Me.Session, Me))
      End If
      If Me.Record.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract", "MasterRequirement")) <> "N" Then
        ov6.AddItem(New ContractGrid("Child Contracts", ContractGrid.ContractMode.Child, Me.Record, Me.Session, Me))
      End If
    Else
      ' We don't need to show the related contracts section.
      ov6.IsEnabled = False
    End If
    ' Now add additional contract data if required
    If isCounterpartyRequired Then
      ' Appended last, so the extra text-field list appears after status in the summary section.
      ov.AddItem(New ContractTextFieldList2("Other Contract Details", Me.Record, Me.Session, Me))
    End If

  End Sub

  ''' <summary>
  ''' Builds the business-unit choices for the selection field. Users holding the Edit lock get
  ''' units limited by the valid lists for the current mode's lock. Others get the restricted list.
  ''' When a contract type is set, the list is further narrowed to the units that type allows.
  ''' </summary>
  Private Function GetBusinessUnitList() As BusUnitList
    Dim lkCtrl As BusUnitList = Nothing
    Dim lkCtrl1 As SecurityGroup = Nothing

    Dim lockid As String = ""
    ' A DefaultMode other than these three leaves lockid empty, and "" is then passed to
    ' GetValidLists.
    Select Case Me.DefaultMode
      Case ScreenMode.CreateNew
        lockid = Me.Definition.GetNamespacedName() & "/locks/Add"
      Case ScreenMode.Edit
        lockid = Me.Definition.GetNamespacedName() & "/locks/Edit"
      Case ScreenMode.DisplayOnly
        lockid = Me.Definition.GetNamespacedName() & "/locks/View"
    End Select

    If Me.Session.Options.controlVisible(Me.Definition.GetNamespacedName() & "/locks/Edit", "", 0) Then
      ' The user is allowed to view all business units.
      lkCtrl = New BusUnitList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Me.Session.Options.GetValidLists(lockid, ""), SecurityGroup.GroupScope.Units)
      lkCtrl1 = New SecurityGroup(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("BusUnitGroupList"), Me.Session.Options.GetValidLists(lockid, ""), SecurityGroup.GroupScope.Groups)
    Else
      ' The user is restricted to business units that the current user can access.
      lkCtrl = New BusUnitList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"))
    End If
    ' Applied before Load, together with the type constraint below, so the loaded items already
    ' reflect both.
    lkCtrl.ExcludeDefaultGroup()
    If Me.Record.HasNamedValue("contract_type_id") Then
      ' Now get the contract types that are allowed for the current bus unit
      Dim busUnitConstraint As ContractTypeBusUnit
      ' Remains without a value when the record has no bus_unit_id, and is passed that way to
      ' SetSecurityGroup.
      Dim busId As New Nullable(Of Integer)
      If Me.Record.HasNamedValue("bus_unit_id") Then
        busId = CType(Me.Record.GetRawValue("bus_unit_id"), Integer)
      End If
      busUnitConstraint = New ContractTypeBusUnit(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("ContractTypeBus"), CType(Me.Record.GetRawValue("contract_type_id"), Integer))
      ' The option filter has to be set before Load for it to affect the loaded type-to-unit
      ' pairs.
      busUnitConstraint.ApplyOptionFilter()
      busUnitConstraint.Load()
      lkCtrl.SetSecurityGroup(busUnitConstraint, busId)
    End If

    ' Loading happens last, after every filter is attached. A fresh list is returned on each call.
    lkCtrl.Load()
    Return lkCtrl
  End Function

#End Region

#Region " Screen title "

  ''' <summary>
  ''' New records get a fixed title. Others show the definition's path and source tag, e.g.
  ''' "Contract Maintenance Screen: &lt;path&gt; - &lt;tag&gt;".
  ''' </summary>
  Public Overrides Function GetScreenTitle() As String
    If Me.Mode = ScreenMode.CreateNew Then
      Return "Contract Maintenance Screen: New"
    Else
      Return "Contract Maintenance Screen: " & Me.Definition.GetPath() & " - " & Me.Definition.GetSourceTag()
    End If
  End Function

#End Region

#Region " Page events "

  Public Sub OnPreRender() Implements IContractPage.SaveChanges

  End Sub

  ''' <summary>
  ''' Runs as the wizard's LoadData step. In the enterprise edition it swaps in a freshly built unit
  ''' list, so a newly chosen contract type narrows the units. It then rebuilds every section.
  ''' </summary>
  Public Sub AttachBusinessUnitList() Implements IContractPage.LoadData
    ' Refresh the business unit choices before rebuilding the sections.
    If Me.Session.Policy.IsEnterpriseEdition() Then
      Me.BusinessUnitField.SetItems(Me.GetBusinessUnitList())
    End If
    Me.InitializeScreen()
  End Sub

  Public Sub OnUnload() Implements IContractPage.CancelChanges

  End Sub

#End Region

#Region " Wizard implementation "

  ''' <summary>
  ''' Fixed caption shown by the wizard for the GetTitle member.
  ''' </summary>
  Public Function GetWizardTitle() As String Implements IContractPage.GetTitle
    Return "Contract Entry Wizard"
  End Function

  ''' <summary>
  ''' Queues every dependent record onto the persister. Roles and text fields are saved first, then
  ''' related contracts, the counterparty, its contacts and documents. isDelete (True when
  ''' EditScreen deletes the contract) decides whether schedules and events are deleted or reordered.
  ''' </summary>
  Protected Overrides Sub ExecuteLoad(ByVal persister As DataPersister, ByVal isDelete As Boolean)

    ' Save the contract roles.
    Dim rolstr As XmlBackedProperty = CType(Me.Record.FindItem(EntityList.QualifyListName("ContractRoles"), False), XmlBackedProperty)
    ' Roles and text fields are saved with the same isDelete flag as the contract, so on delete
    ' they go with it.
    persister.SaveAll(CType(rolstr.GetValue(), EntityList), isDelete)

    ' Get the contract text fields
    Dim txts As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), EntityList)
    persister.SaveAll(txts, isDelete)

    ' Handle any child or master related contract changes.
    Dim relcont As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ChildContracts")), EntityList)
    ' Runs before either branch below walks the child contracts.
    relcont.MarkAll("master_contract_id")

    ' On delete, events and schedules are saved with deletion forced to True. Child contracts only
    ' have their master link set to Nothing in memory.
    If isDelete Then
      ' The contract is being deleted: its events and schedules are deleted with it.
      persister.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractEvents")), EntityList), True)
      persister.SaveAll(CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList), True)
      ' We must pass over all children contracts and ensure that each does not have a master link.
      Dim c As DataFieldBase
      For Each c In relcont
        c.GetRecord().SetValue("master_contract_id", Nothing)
      Next
    Else
      ' Update the schedule ordering and removals.
      Dim ordScheds As EntityList = WorkflowSchedule.ReorderSchedules(CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList))
      ' The reordered list and the list of copied keys are kept on the record as
      ' UpdateOrderedSchedules and UpdateRemovedSchedules. Both are also saved below, removals
      ' first.
      Me.Record.AddChild(New XmlBackedProperty(EntityList.QualifyListName("UpdateOrderedSchedules"), ordScheds))

      Dim remScheds As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList).CopyKeys()
      Me.Record.AddChild(New XmlBackedProperty(EntityList.QualifyListName("UpdateRemovedSchedules"), remScheds))

      persister.SaveAll(remScheds, False)
      persister.SaveAll(ordScheds, False)
      Dim c As DataFieldBase
      ' Removed child contracts lose their link to this master.
      For Each c In relcont.GetDeletedItems()
        c.GetRecord().ClearListEntries()
        c.GetRecord().SetValue("master_contract_id", Nothing)
        c.GetRecord().State = RecordState.Modified
        persister.QueueEntry(c.GetRecord(), True)
      Next
      For Each c In relcont
        ' Only children newly added to the list are linked. Their state becomes Modified so each
        ' is queued as an update carrying the allocated master_contract_id.
        If c.GetRecord().State = RecordState.Added Then
          ' Link the added child contract to this master contract.
          c.GetRecord().ClearListEntries()
          ' Rather than setting a value directly, a UniqueKeyAllocator ties the child's
          ' master_contract_id to this record's contract_id.
          c.GetRecord().AddListEntry(New UniqueKeyAllocator(Me.Record, DataNode.QualifyWithHash("cm_contract", "contract_id"), c.GetRecord(), DataNode.QualifyWithHash("cm_contract", "master_contract_id")))
          c.GetRecord().State = RecordState.Modified
          persister.QueueEntry(c.GetRecord(), True)
        End If
      Next
    End If

    ' Now handle the other_party...
    If Not Me.Record.HasNamedValue("other_party_id") Then
      ' Set the other_party_id to the id placed inside the newly created organisation.
      Me.Record.AddListEntry(New UniqueKeyAllocator(Me.Record, DataNode.QualifyWithHash("co_organisation", "organisation_id"), Me.Record.GetQualifiedName("other_party_id")))
      ' When no counterparty id exists, an allocator ties other_party_id to the organisation_id of
      ' the organisation created below, and this flag makes that creation happen.
      Me.OtherPartyAdded = True
    End If

    Dim org As CounterpartyEntity = Nothing
    If Me.OtherPartyAdded Then
      ' Create a company record for this wizard
      org = New CounterpartyEntity(Me.Session.GetCurrentConnection())
      ' The organisation's name comes from the record's OtherPartyName value, and its business
      ' unit is copied from the contract.
      org.SetValue("name", Me.Record.GetItemValue("http://www.priritra.com/ns/data/dummy#OtherPartyName"))
      org.SetValue("bus_unit_id", Me.Record.GetRawValue("bus_unit_id"))
      persister.QueueEntry(org, True)
    End If

    ' Find any counterparty contacts that were entered.
    If Not isDelete And Me.Record.HasValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")) Then
      Dim newContacts As EntityList = CType(Me.Record.GetItemValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")), EntityList)
      Dim contactPersons As EntityList = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)

      Dim newCtctId As Integer
      For Each ctct As DataFieldBase In newContacts
        Dim nctct As DataNode = ctct.GetRecord()
        newCtctId = CInt(nctct.GetRawValue("contact_id"))
        Dim foundContact As Boolean = False
        For Each partyCtct As DataFieldBase In contactPersons
          Dim party As DataNode = partyCtct.GetRecord()
          ' A role matches when its role_ns is the qualified co_contact contact_id and its
          ' role_ref equals the new contact's id. The loop keeps going, so every matching role
          ' gets an allocator, not just the first.
          If party.GetRawValue("role_ns").ToString = DataNode.QualifyWithHash("co_contact", "contact_id") And CInt(party.GetRawValue("role_ref")) = newCtctId Then
            ' Found a matching contact
            party.AddListEntry(New UniqueKeyAllocator(nctct, DataNode.QualifyWithHash("co_contact", "contact_id"), party, DataNode.QualifyWithHash("cm_contract_role", "role_ref")))
            foundContact = True
          End If
        Next
        ' Now make sure that the other_party_id is a valid id in the new contact
        If foundContact Then
          If org IsNot Nothing Then
            nctct.AddListEntry(New UniqueKeyAllocator(Me.Record, DataNode.QualifyWithHash("co_organisation", "organisation_id"), nctct.GetQualifiedName("organisation_id")))
          Else
            nctct.SetValue("organisation_id", Me.Record.GetRawValue("other_party_id"))
          End If
          persister.QueueEntry(nctct, True)
        End If
      Next
    End If

    ' Now attend to the document additions and deletions.
    Dim docs As EntityList = Me.Record.GetObject(EntityList.QualifyListName("ContractDocuments"))
    ' Documents that are added, removed or modified are queued. Unchanged ones are skipped.
    For Each d As DataFieldBase In docs
      If d.GetRecord().State = RecordState.Added Or d.GetRecord().State = RecordState.Removed Or d.GetRecord().State = RecordState.Modified Then
        persister.QueueEntry(d.GetRecord(), True)
      End If
    Next
    ' Rows dropped from the list (for example by the DELETE action) have BeginEdit called before
    ' they are queued.
    For Each d As DataFieldBase In docs.GetDeletedItems()
      d.GetRecord().BeginEdit()
      persister.QueueEntry(d.GetRecord(), True)
    Next

  End Sub

  ''' <summary>
  ''' Returns the definition, whereas GetContractRecord returns the record being edited.
  ''' </summary>
  Public Function GetParentRecord() As DataNode Implements IContractPage.GetDataNode
    Return Me.Definition
  End Function

#End Region

#Region " IContractPage implementation "

  Public Function GetContractRecord() As DataNode Implements IContractPage.GetTargetObject
    Return Me.Record
  End Function

#End Region

#Region " Method to Access contract types for this bus unit "

  ''' <summary>
  ''' Built once and cached in PossibleTypes. The enterprise edition limits types to the valid lists
  ''' for the cm_contract add lock; other editions load every type.
  ''' </summary>
  Protected Function GetPossibleContractTypes() As ContractTypeCollection
    ' Returns the contract types that may be chosen for this contract.
    If Me.PossibleTypes Is Nothing Then
      If Me.Session.Policy.IsEnterpriseEdition() Then
        Dim lockid As String = DataNode.QualifyName("cm_contract") & "/locks/Add"
        If Me.Session.Options.controlVisible(lockid, "", 0) Then
          Me.PossibleTypes = New ContractTypeCollection(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("PossibleContractTypes"), Me.Session.Options.GetValidLists(lockid, ""), True)
        End If
        Me.PossibleTypes.Load()
      Else
        Me.PossibleTypes = New ContractTypeCollection(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("PossibleContractTypes"))
        Me.PossibleTypes.Load()
      End If
    End If
    Return Me.PossibleTypes
  End Function

#End Region

#Region " Method to allow us to declare the panel set. "

  ''' <summary>
  ''' Creates the wizard steps in order: type selector, document loader (only when available),
  ''' counterparty, form, master contract, details, schedule setup and text fields. The master
  ''' contract, details and text-field panels are created first so the type selector can hold them.
  ''' The same instances are then added as their own steps, and the text-field panel also goes to
  ''' the schedule setup.
  ''' </summary>
  Public Function BuildPanels(ByVal rowid As Object) As System.Collections.IEnumerable Implements IContractPage.GetSteps
    ' Create the list of panels to manage the collection of attributes for this contract
    Me.Panels = New Microsoft.VisualBasic.Collection

    Dim edcfld As New MasterContractField(Me.Record, Me.Session, rowid)
    Dim schedasn As New DetailsPanel(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid)
    Dim tsksvr As New ContractTextFieldList(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid)
    ' Add the contract type selector so that we know which type to deal with.
    Me.Panels.Add(New ContractTypeSelector(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid, schedasn, tsksvr, edcfld))
    If CType(Me.Session.Policy, LanroRexApplication).IsAvailable() Then
      Me.Panels.Add(New ContractDocumentLoader(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid))
    End If
    Me.Panels.Add(New CounterpartySelectionSection(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid))
    Me.Panels.Add(New ContractFormScreen(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid))
    Me.Panels.Add(edcfld)
    Me.Panels.Add(schedasn)
    Me.Panels.Add(New ContractScheduleSetup(Me.Record, Me.GetPossibleContractTypes(), Me.Session, rowid, tsksvr))
    Me.Panels.Add(tsksvr)

    Return Me.Panels
  End Function

#End Region

#Region " Method to Determine if the base object is read-only "

  Public Overrides Function HasReports() As Boolean
    ' True for any stored record or in display-only mode. For example, an Added record in
    ' CreateNew mode gives False Or False, which is False.
    Return (Me.Record.State <> RecordState.Added) Or Me.Mode = ScreenMode.DisplayOnly
  End Function

#End Region

  Public Overrides Function IsDeleteAllowed() As Boolean
    ' Deleting a contract is never offered from this screen.
    Return False
  End Function

#Region " Reports "

  Protected Overrides Function CreateReport() As ReportPage
    ' The report page is built over the current record, with this screen as its parent.
    Return New ContractReports(Me.Record, Me, Me.Session)
  End Function

#End Region

End Class
