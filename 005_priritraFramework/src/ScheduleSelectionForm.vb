''' <summary>
''' The standard (and only!) subform used by all tabs for selecting optional dates
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ScheduleSelectionForm
    Inherits NamedFormBase
    ''' <summary>
    ''' These lists are filled together by populateData on first use.
    ''' </summary>
    Protected AllowableDates As ScheduleType2
    Protected ContractSchedules As Contract3
    Protected SelectedSchedTypes As EntityList
    Protected AllDateTypes As ScheduleType2

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ScheduleSelectionForm" /> class.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a As DataNode, ByVal b As SessionContext, ByVal c As EditScreen)
        MyBase.New("Exclude or include optional schedules and dates", "SELDATE", a, b, c)
        Me.BindRecord(a)
        Me.ValidateOnUpdate = False
    End Sub


    Public Overrides Sub InitializeScreen()
        Dim caf As String = ""
        Dim csa As String = EntityList.QualifyListName("ContractSchedules")
        Dim hidden As Boolean = True

        ' lp and lt are paired by index ("N" shows "Excluded", "Y" shows "Included"), so keep them
        ' the same length and order. New rows default to "N".
        Dim ild As String = "N"
        ' This is the same field that populateData sets to "Y" for schedules already on the
        ' contract.
        Dim fn As String = DataNode.QualifyWithHash("dummy", "selected")
        Dim lp() As String = New String() {"N", "Y"}
        Dim lt() As String = New String() {"Excluded", "Included"}
        Dim sf As New MultiValueRadioList(caf, csa, Me.Record, hidden, Me.GetContractSchedules(), Me.GetAllowableDates(), ild, fn, lp, lt, Me.Session, Me)
        sf.SetActive(False)
        Me.AddField(sf)
    End Sub


    ''' <summary>
    ''' Returns a list of all optional date types available for this type of contract.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetAllowableDates() As EntityList
        ' populateData fills both AllowableDates and ContractSchedules, so calling either getter
        ' first loads both.
        If Me.AllowableDates Is Nothing Then
            Me.populateData()
        End If
        Return Me.AllowableDates
    End Function

    ''' <summary>
    ''' Returns the schedules of the contract.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetContractSchedules() As EntityList
        If Me.ContractSchedules Is Nothing Then
            Me.populateData()
        End If
        Return Me.ContractSchedules
    End Function

    ''' <summary>
    ''' Populates the object collection for the criteria rows
    ''' </summary>
    ''' <remarks>
    ''' Criteria rows for all available optional date types are built.
    ''' Then the db is queried to retrieve configured data for the contract type. 
    ''' For each type that exists for the contract an attempt is made to find a match on the collection of available types and if found it is marked as selected.
    ''' </remarks>
    Private Sub populateData()
        ' All date types are loaded in full so titles and defaults can be read for any key.
        ' AllowableDates starts empty and is filled only through RestoreKey below.
        Me.AllDateTypes = New ScheduleType2(Me.Record.Owner, EntityList.QualifyListName("AllDateTypes"))
        Me.AllDateTypes.Load()
        Me.AllowableDates = New ScheduleType2(Me.Record.Owner, EntityList.QualifyListName("AllowableDates"))
        Me.ContractSchedules = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), Contract3)
        Dim cst As ContractTypeRecord2
        ' The list is filtered to the record's contract type and then read back by that same id as
        ' a string key.
        Dim ctl As New ContractTypeCollection(Me.Record.Owner, EntityList.QualifyListName("ContractType"), CInt(Me.Record.GetRawValue("contract_type_id")))
        ctl.Load()
        cst = CType(ctl.GetByKey(Me.Record.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

        Me.SelectedSchedTypes = CType(cst.GetItemValue(EntityList.QualifyListName("selectedSchedTypes")), EntityList)

        ' Types are visited in sortingOrder.
        For Each sl As DataFieldBase In Me.SelectedSchedTypes.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_sched", "sortingOrder"), True)
            Dim y As String = "N"
            Dim optionValue As String = "N"
            ' A type with no selectionOption is treated as "N".
            If sl.GetRecord().HasValue(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption")) Then
                optionValue = sl.GetRecord().GetStringOrEmpty(DataNode.QualifyWithHash("cm_contract_type_sched", "selectionOption"))
                If optionValue = "R" Then
                    'config mark this as required, which in dialog is same as yes and with date options on page here
                    'this should show as selected and disabled
                    y = "Y"
                End If
            End If
            ' Only "Y" and "S" make a type selectable. "N", "R" and any other value leave it out
            ' of AllowableDates.
            If optionValue = "Y" Or optionValue = "S" Then
                Me.AllowableDates.RestoreKey(sl.GetKeyValue())
                ' Each selected type must also exist in AllDateTypes, which supplies its title.
                Me.AllowableDates.GetByKey(sl.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("wf_sched_type", "sched_type_title"), Me.AllDateTypes.GetByKey(sl.GetKeyValue()).GetRecord().GetSourceTag())
                ' A schedule already on the contract starts as "Included". All others keep the
                ' default "N".
                If Me.ContractSchedules.ContainsKey(sl.GetKeyValue()) Then
                    Me.ContractSchedules.GetByKey(sl.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("dummy", "selected"), "Y")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets some default values for all criteria rows. Can be used to force in a schedule on the contract.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnReturned()
        ' Defaults are applied only to schedules of an allowable type that have no sched_status
        ' yet. Rows that already have a status are left unchanged.
        For Each oc As DataFieldBase In Me.GetContractSchedules()
            If Me.GetAllowableDates().ContainsKey(oc.GetKeyValue()) Then
                If Not oc.GetRecord().HasNamedValue("sched_status") Then
                    'no default status configured for schedule so default to open
                    oc.GetRecord().SetValue("sched_status", "O")
                    oc.GetRecord().SetValue("start_on_type", "D")
                    oc.GetRecord().SetValue("repeat_type", "N")
                    oc.GetRecord().SetValue("end_on_type", "C")
                    'set all reminders to none
                    oc.GetRecord().SetValue("reminder_type", "N")
                    ' With no reminder, the advance is zero.
                    oc.GetRecord().SetValue("reminder_advance", 0)
                    Dim reminderText As String
                    ' The simple date and reminder text come from the schedule type's entry in
                    ' AllDateTypes, which must contain this key.
                    Dim simpleDate As String = Me.AllDateTypes.GetByKey(oc.GetKeyValue()).GetRecord().GetText("simple_date")
                    reminderText = Me.AllDateTypes.GetByKey(oc.GetKeyValue()).GetRecord().GetText("default_reminder_text")
                    oc.GetRecord().SetValue("reminder_text", reminderText)

                    oc.GetRecord().SetValue("simple_date", simpleDate)
                End If

            End If
        Next
    End Sub


End Class
