''' <summary>
''' Generator that does nothing. Getters return empty values and the Add methods discard their
''' input.
''' </summary>
Friend NotInheritable Class DefaultLookupEditor
  Implements IScriptGenerator

  ''' <summary>
  ''' No fields are set, so every instance answers each call the same way and any instance can stand
  ''' in for any other.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Function GetDescription() As String Implements IScriptGenerator.GetDescription
    Return ""
  End Function

  Public Function GetName() As String Implements IScriptGenerator.GetName
    Return ""
  End Function

  Public Function GetColumnNames() As String() Implements IScriptGenerator.GetColumnNames
    ' A zero-length array rather than Nothing, so Length is 0 and a For Each over the result runs
    ' no times.
    Return New String() {}
  End Function

  Public Function GetDefaultValue(ByVal pColumnName As String) As String Implements IScriptGenerator.GetDefaultValue
    Return ""
  End Function

  Public Function GetSqlScript() As String Implements IScriptGenerator.GetSqlScript
    Return ""
  End Function

  ''' <summary>
  ''' The result is "" whatever pName is, not pName passed through unquoted.
  ''' </summary>
  Public Function QuoteIdentifier(ByVal pName As String) As String Implements IScriptGenerator.QuoteIdentifier
    Return ""
  End Function

  Public Function GetAccessScript() As String Implements IScriptGenerator.GetAccessScript
    Return ""
  End Function

  ''' <summary>
  ''' pIndex is ignored, so a negative or out-of-range index still returns "" instead of throwing.
  ''' </summary>
  Public Function GetFieldNameAt(ByVal pIndex As Integer) As String Implements IScriptGenerator.GetFieldNameAt
    Return ""
  End Function

  Public Function GetIndexName(ByVal pName As String) As String Implements IScriptGenerator.GetIndexName
    Return ""
  End Function

  Public Function GetFieldName(ByVal pName As String) As String Implements IScriptGenerator.GetFieldName
    Return ""
  End Function

  ''' <summary>
  ''' Returns -1 here rather than 0.
  ''' </summary>
  Public Function GetCount() As Integer Implements IScriptGenerator.GetCount
    ' This does not match GetColumnNames, whose array has Length 0.
    Return -1
  End Function

  ''' <summary>
  ''' Bound to IScriptGenerator.AddErrorHandler, so calls through the interface under that name land
  ''' here.
  ''' </summary>
  Public Sub AddScheduleEvent(ByVal pEvent As WorkflowScheduleEvent) Implements IScriptGenerator.AddErrorHandler
  End Sub

  ''' <summary>
  ''' Bound to IScriptGenerator.AddLog, so calls through the interface under that name land here.
  ''' </summary>
  Public Sub AddScheduleEntity(ByVal pEntity As ScheduleEntity) Implements IScriptGenerator.AddLog
  End Sub

  ''' <summary>
  ''' pDropFirst and pItem are ignored, so True and False give the same "" result.
  ''' </summary>
  Public Function BuildCreateScript(ByVal pDropFirst As Boolean, ByVal pItem As FormItem) As String Implements IScriptGenerator.BuildCreateScript
    Return ""
  End Function

  ''' <summary>
  ''' Unlike the other getters this is not empty: every name maps to "T".
  ''' </summary>
  Public Function GetTableName(ByVal pName As String) As String Implements IScriptGenerator.GetTableName
    Return "T"
  End Function

  ''' <summary>
  ''' As with BuildCreateScript, both arguments are ignored and the result is "" for every input.
  ''' </summary>
  Public Function BuildDropScript(ByVal pDropFirst As Boolean, ByVal pItem As FormItem) As String Implements IScriptGenerator.BuildDropScript
    Return ""
  End Function

  ''' <summary>
  ''' Every name is reported as existing.
  ''' </summary>
  Public Function Exists(ByVal pName As String) As Boolean Implements IScriptGenerator.Exists
    Return True
  End Function

  ''' <summary>
  ''' Always False.
  ''' </summary>
  Public Function IsValid() As Boolean Implements IScriptGenerator.IsValid
    Return False
  End Function

  Public Sub AddProgressHandler(ByVal pRules As AccessRules) Implements IScriptGenerator.AddProgressHandler
  End Sub

  ''' <summary>
  ''' Always FormItem.Text, never Nothing.
  ''' </summary>
  Public Function FindItem(ByVal pName As String) As FormItem Implements IScriptGenerator.FindItem
    ' Paired with Exists returning True, a lookup of any name finds the same shared item.
    Return FormItem.Text
  End Function

End Class
