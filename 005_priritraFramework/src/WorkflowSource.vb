''' <summary>
''' A DataNode that wraps a schedule entity and passes nearly every call on to an IScriptGenerator
''' chosen from the schedule's source_ns. A ContractReminder is used when source_ns names the
''' contract_id key. Anything else gets a DefaultLookupEditor. Because the members below all
''' dereference _source, the constructor sets it before calling Initialize and before logging the
''' schedule to it.
''' </summary>
Friend NotInheritable Class WorkflowSource
  Inherits DataNode

  Protected _source As IScriptGenerator
  Protected _sourceNames() As String
  Protected _settings As ScheduleEntity

  Public Sub New(ByVal aspect As ScheduleEntity)
    MyBase.New(aspect.Owner, False)

    Me._settings = aspect

    ' For a contract source, source_ref holds the contract id and is converted with CInt.
    If Me._settings.GetText("source_ns").ToString = DataNode.QualifyWithHash("cm_contract", "contract_id") Then
      Me._source = New ContractReminder(Me.Owner, CInt(Me._settings.GetRawValue("source_ref")))
    Else
      Me._source = New DefaultLookupEditor
    End If

    Me.Initialize()

    ' Runs last, after Initialize, so the source receives the schedule once this node is fully set
    ' up.
    Me._source.AddLog(aspect)
  End Sub

  Public Overrides Function GetBusUnitId() As Integer
    ' Takes the bus unit from the source when the source is itself a DataNode. Otherwise it falls
    ' back to the base implementation.
    If TypeOf Me._source Is DataNode Then Return CType(Me._source, DataNode).GetBusUnitId
    Return MyBase.GetBusUnitId
  End Function

  Protected Overrides Function GetItemName() As String
    Return Me._source.GetName
  End Function

  Public Overrides Function GetKind() As String
    Return "Workflow Source"
  End Function

  Public Overrides Function GetSourceTag() As String
    Return Me._source.GetDescription
  End Function

  Public Overrides Function GetPathParts() As String()
    Return Me._source.GetColumnNames
  End Function

  ''' <summary>
  ''' Each method from here down only forwards to the source. Its return value is whatever the
  ''' source method gives back, even where the method names differ.
  ''' </summary>
  Public Function LookupValue(ByVal nsPrefix As String) As String
    Return Me._source.QuoteIdentifier(nsPrefix)
  End Function

  Public Function LookupAlternate(ByVal nsPrefix As String) As String
    Return Me._source.GetTableName(nsPrefix)
  End Function

  Public Function ResolveDefaultValue() As String
    Dim result As String = Me._source.GetAccessScript
    ' In Visual Basic, Nothing also equals "". Either way, the result falls back to the email-from
    ' address in the workflow preferences.
    If result = "" Then
      Dim preferences As New WorkflowPreferences(Me.Owner)
      result = preferences.GetEmailFromAddress
    End If
    Return result
  End Function

  Public Function GetFormattedValue(ByVal isRawCode As Boolean, ByVal item As FormItem) As String
    Return Me._source.BuildCreateScript(isRawCode, item)
  End Function

  Public Function GetFormattedValueAlt(ByVal isRawCode As Boolean, ByVal item As FormItem) As String
    Return Me._source.BuildDropScript(isRawCode, item)
  End Function

  Public Function LookupLabel(ByVal nsPrefix As String) As String
    Return Me._source.GetFieldName(nsPrefix)
  End Function

  Public Function HasKey(ByVal name As String) As Boolean
    Return Me._source.Exists(name)
  End Function

  Public Function GetNameForId(ByVal i As Integer) As String
    Return Me._source.GetFieldNameAt(i)
  End Function

  Public Function GetCount() As Integer
    Return Me._source.GetCount
  End Function

  Public Sub Register(ByVal scheduleEvent As WorkflowScheduleEvent)
    Me._source.AddErrorHandler(scheduleEvent)
  End Sub

  Public Function GetDescription() As String
    Return Me._source.GetSqlScript
  End Function

  Public Function IsReady() As Boolean
    Return Me._source.IsValid
  End Function

  Public Sub Attach(ByVal rules As AccessRules)
    Me._source.AddProgressHandler(rules)
  End Sub

  Public Function FindItem(ByVal name As String) As FormItem
    Return Me._source.FindItem(name)
  End Function

End Class
