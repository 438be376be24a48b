''' <summary>
''' Acts as one step of a multi-step setup: it prepares and shows the schedules of a contract based
''' on the contract's type. The constructor loads every schedule type once. LoadItems then calls
''' LoadSchedules on its first run, which makes sure the contract holds a ContractSchedules list and
''' adds a seeded entry for each qualifying schedule type configured for that contract type.
''' LoadItems returns schedule summary and date controls when any schedule qualifies, or a single
''' message otherwise. Initialize, also reached through Resize with mode 1, empties the list and
''' clears the flags so the next LoadItems rebuilds it. GetMessages checks only the
''' ContractSchedules field.
''' </summary>
Friend NotInheritable Class ContractScheduleSetup
    Inherits PersistentItem


#Region " Member variables "

    ''' <summary>
    ''' The contract being set up. Its contract_type_id decides which schedule types apply, and its
    ''' ContractSchedules item receives the schedule entries.
    ''' </summary>
    Protected _reportContext As ObjectDefinition
    Protected _contractTypes As ContractTypeCollection
    ''' <summary>
    ''' Keys of the selected schedule types whose selection option is neither N nor Y, in
    ''' sortingOrder order; each LoadSchedules run rebuilds it.
    ''' </summary>
    Protected _selectedScheduleIds As ArrayList
    ''' <summary>
    ''' Every schedule type with all its columns, loaded once in the constructor and used to seed
    ''' simple_date and the default reminder text.
    ''' </summary>
    Protected _allSchedTypes As ScheduleType2
    ''' <summary>
    ''' Stays -1 until LoadSchedules finds at least one qualifying schedule; it then holds the
    ''' bounds of _selectedScheduleIds, for example 0 and 2 for three keys. LoadItems tests the
    ''' first index to choose between the schedule controls and the no-schedules message.
    ''' </summary>
    Protected _firstScheduleIndex As Integer = -1
    Protected _lastScheduleIndex As Integer = -1
    Protected _workflowContext As SessionContext
    Protected _scriptLoader As ScreenBase

    ''' <summary>
    ''' Makes LoadItems build the entries only once; Initialize clears it to force a rebuild.
    ''' </summary>
    Protected _hasLoaded As Boolean = False

    ''' <summary>
    ''' The following step's list; its Enabled flag decides IsComplete.
    ''' </summary>
    Private _textFieldList As ContractTextFieldList

#End Region

#Region " Constructors "

    ' Constructor
    Public Sub New(ByVal contract As ObjectDefinition, ByVal contractTypes As ContractTypeCollection, ByVal cp As SessionContext, ByVal screen As ScreenBase, ByVal textFieldList As ContractTextFieldList)
        MyBase.New()

        _reportContext = contract
        _contractTypes = contractTypes
        _workflowContext = cp
        _scriptLoader = screen
        _textFieldList = textFieldList

        ' ALL schedule types - ALL columns.
        _allSchedTypes = New ScheduleType2(_workflowContext.GetCurrentConnection(), EntityList.QualifyListName("AllSchedTypes"))
        _allSchedTypes.Load()
        ' Registers this step's script file; OnDeactivate removes it again.
        screen.AddScriptFile("OtherPartyEntry.js")

    End Sub

#End Region

#Region " Ancillary Methods "

    ''' <summary>
    ''' Returns controls in the order they are added. When any schedule qualifies these are a
    ''' schedule summary, a contract roles summary and a DatesSection with _isEditMode False.
    ''' Otherwise it is one help control that shows a message.
    ''' </summary>
    Public Overrides Function LoadItems() As IEnumerable
        Dim contractTypeSub As ContractTypeRecord2
        Dim col As New Collection()

        If _hasLoaded = False Then
            LoadSchedules()
        End If
        ' The contract type record is fetched for its source tag, which the no-schedules message
        ' uses; GetByKey takes the id as a string key.
        contractTypeSub = CType(_contractTypes.GetByKey(_reportContext.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

        If _firstScheduleIndex >= 0 Then
            Dim treeSchedType As Contract3 = CType(_reportContext.GetItemValue(EntityList.QualifyListName("ContractSchedules")), Contract3)
            Dim contractSchedule As ContractTypeScheduleRecord
            ' Resolves the first selected key through the ContractSchedules list, which
            ' LoadSchedules fills with an entry for every selected key.
            Dim s As String = treeSchedType.GetByKey(_selectedScheduleIds(_firstScheduleIndex).ToString()).GetKeyValue()

            contractSchedule = CType(treeSchedType.GetByKey(s).GetRecord(), ContractTypeScheduleRecord)

            col.Add(New ScheduleSummaryControl(_reportContext, _workflowContext, _scriptLoader), Nothing)
            col.Add(New ContractRolesSummary(_reportContext, _workflowContext, _scriptLoader), Nothing)

            Dim schedTask As New DatesSection("", _reportContext, _workflowContext, _scriptLoader)
            schedTask._isEditMode = False
            col.Add(schedTask, Nothing)

        Else
            ' No schedules
            Dim ac As Contract2 = New Contract2(_workflowContext.Options, _workflowContext.GetCurrentConnection())
            ac.SetItemValue("justadummy", "No schedules are configured for this type of contract (" + contractTypeSub.GetSourceTag() + ")")

            col.Add(New EditFieldHelpControl("", "justadummy", ac, _workflowContext, _scriptLoader), Nothing)
        End If

        Return col
    End Function

    ''' <summary>
    ''' Entries already in the list are left as they are, so values entered earlier survive a
    ''' reload; only missing keys are created and seeded.
    ''' </summary>
    Protected Sub LoadSchedules()
        Dim treeSchedType As Contract3
        Dim contractTypeSub As ContractTypeRecord2

        ' Set first, so the flag is already true even if a later step throws.
        _hasLoaded = True
        contractTypeSub = CType(_contractTypes.GetByKey(_reportContext.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

        ' The first time, the list is created and attached as an XML-backed child; after that the
        ' existing list is reused.
        If _reportContext.HasValue(EntityList.QualifyListName("ContractSchedules")) = False Then
            treeSchedType = New Contract3(_workflowContext.GetCurrentConnection(), EntityList.QualifyListName("ContractSchedules"))
            _reportContext.AddChild(New XmlBackedProperty(EntityList.QualifyListName("ContractSchedules"), treeSchedType))
        Else
            treeSchedType = CType(_reportContext.GetItemValue(EntityList.QualifyListName("ContractSchedules")), Contract3)
        End If
        ' CInt converts the raw contract_type_id for SetContractType, while the lookups above use
        ' its string form.
        treeSchedType.SetContractType(CInt(_reportContext.GetRawValue("contract_type_id")))

        Dim contractSub As DataFieldBase
        Dim treeSchedTypeSelected As EntityList = contractTypeSub.GetObject(EntityList.QualifyListName("selectedSchedTypes"))

        _selectedScheduleIds = New ArrayList(treeSchedTypeSelected.Count)
        ' Walks the contract type's selected schedule types in sortingOrder order.
        For Each contractSub In treeSchedTypeSelected.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), True)
            Dim reminderText As String
            Dim schedTypeRecurring As String = "N"
            Dim schedTypeFixedInterval As String = "N"
            ' schedType stays N when no selectionOption is stored, which excludes that type
            ' further down.
            Dim schedType As String = "N"
            Dim schedTypeSimpleDate As String = "N"

            reminderText = ""

            If contractSub.GetRecord().HasValue(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption")) Then
                schedType = contractSub.GetRecord().GetItemValue(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption")).ToString()
                ' R marks a recurring schedule; RR marks a recurring schedule with a fixed
                ' interval.
                If schedType = "R" Then
                    schedTypeRecurring = "Y"
                ElseIf schedType = "RR" Then
                    schedTypeRecurring = "Y"
                    schedTypeFixedInterval = "Y"
                End If
                ' Defaults come from the all-types list under the same key; a type without a
                ' selectionOption keeps an empty reminder text.
                schedTypeSimpleDate = _allSchedTypes.GetByKey(contractSub.GetKeyValue()).GetRecord().GetText("simple_date")
                reminderText = _allSchedTypes.GetByKey(contractSub.GetKeyValue()).GetRecord().GetText("default_reminder_text")
            End If

            ' Only options other than N and Y qualify: options R, N and RR select the first and
            ' third types.
            If schedType <> "N" And schedType <> "Y" Then
                _selectedScheduleIds.Add(contractSub.GetKeyValue())

                ' A new entry is seeded with the type's simple_date and reminder text,
                ' reminder_type N, reminder_advance 0 and sched_status O, plus start date and end
                ' date children.
                If treeSchedType.ContainsKey(contractSub.GetKeyValue()) = False Then
                    treeSchedType.RestoreKey(contractSub.GetKeyValue())
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_schedule", "simple_date"), schedTypeSimpleDate)
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_schedule", "reminder_type"), "N")
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_schedule", "reminder_advance"), 0)
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_schedule", "sched_status"), "O")
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_schedule", "reminder_text"), reminderText)
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().AddChild(New ScheduleStartDateField())
                    treeSchedType.GetByKey(contractSub.GetKeyValue()).GetRecord().AddChild(New EndDateScheduleResolver())

                End If
            End If
        Next
        If _selectedScheduleIds.Count > 0 Then
            ' ArrayList.ToArray gives a zero-based array, so these come out as 0 and Count - 1.
            _firstScheduleIndex = CType(_selectedScheduleIds.ToArray.GetLowerBound(0), Integer)
            _lastScheduleIndex = CType(_selectedScheduleIds.ToArray.GetUpperBound(0), Integer)
        End If
    End Sub

#End Region

#Region "Member properties"
    Public Overrides Function GetTitle() As String
        Return "Contract Schedule Setup"
    End Function

    Public Overrides Function IsComplete() As Boolean
        ' Finish is offered here whenever the text field list, the step after this one, is not
        ' enabled.
        Return Not _textFieldList.Enabled
    End Function

    Public Overrides Sub OnDeactivate()
        _scriptLoader.RemoveScriptFile("WorkflowFunctions.js")
        _scriptLoader.RemoveScriptFile("OtherPartyEntry.js")
    End Sub

    ''' <summary>
    ''' Wraps the contract in a DataPersister and returns the messages produced by ApplyChanges.
    ''' </summary>
    Public Overrides Function GetMessages() As ItemCollection
        Dim persister As New DataPersister(_workflowContext.GetCurrentConnection(), False)
        persister.AddEntry(_reportContext)
        ' Dim populatedFields(0) declares a one-element array.
        Dim populatedFields(0) As String
        ' ContractSchedules is the only populated field, so only its checks run here; the persister
        ' validates and does not save.
        populatedFields(0) = EntityList.QualifyListName("ContractSchedules")
        persister.SetPopulatedFields(populatedFields)
        Return persister.ApplyChanges()
    End Function

    Public Overrides Sub Initialize()

        ' Replaces the schedule list with a new, empty Contract3 on the contract's Owner, which
        ' drops any entries built earlier.
        _reportContext.SetItemValue(EntityList.QualifyListName("ContractSchedules"), New Contract3(_reportContext.Owner, EntityList.QualifyListName("ContractSchedules")))

        _hasLoaded = False ' Reset the schedules setup flag
        ' Back to the no-schedule state until LoadSchedules runs again.
        _firstScheduleIndex = -1
        _lastScheduleIndex = -1

    End Sub

    ''' <summary>
    ''' Only mode 1 resets the schedules; any other mode leaves the step unchanged.
    ''' </summary>
    Public Overrides Sub Resize(ByVal mode As Integer)
        If mode = 1 Then
            Initialize()
        End If
    End Sub
#End Region


End Class
