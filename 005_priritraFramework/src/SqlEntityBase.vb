'*******************************************
' SqlEntityBase
'*******************************************
Friend MustInherit Class SqlEntityBase

  Public Context As DataNode
  Public Values As ArrayList
  Public Entries As ArrayList
  Public Caption As String
  Public IsDirty As Boolean
  Public Lookup As Hashtable
  Public Aliases As Hashtable
  Public IsSuppressed As Boolean

  Public MustOverride Function CanDelete(ByVal tab As DataNode, ByVal w As ItemCollection, ByVal oConn As OleDb.OleDbConnection, ByVal oTran As OleDb.OleDbTransaction) As Boolean
  Public MustOverride Function GetDeleteMessage() As String

  ''' <summary>
  ''' Both flags start False, and the given node becomes the Context that AddEntry and
  ''' ResolveValueText build their output from.
  ''' </summary>
  Public Sub New(ByVal tab As DataNode)
    IsDirty = False
    IsSuppressed = False
    Context = tab
  End Sub

  ''' <summary>
  ''' Adds one entry to w, keyed by the text of the first element of Values, so Values must hold at
  ''' least one element. The numbers 1 and 0 are cast into MessageKind and ColumnType, and the
  ''' message comes from GetDeleteMessage.
  ''' </summary>
  Protected Sub AddEntry(ByVal w As ItemCollection)
    Dim journalFlag As Integer = 1
    Dim operationType As Integer = 0
    Dim keyText As String = Values(0).ToString
    w.Add(New QueryParameters(CType(journalFlag, MessageKind), CType(operationType, ColumnType), keyText, GetDeleteMessage, Context))
  End Sub

  ''' <summary>
  ''' A cached field first resolves its real field against tab. Either way the text is built for
  ''' Context, not for tab.
  ''' </summary>
  Public Function ResolveValueText(ByVal name As String, ByVal tab As DataNode) As String
    Dim field As EntityField = tab.FindItem(name, False)
    Dim result As String
    If TypeOf field Is CachedFieldBase Then
      Dim cachedField As CachedFieldBase = CType(field, CachedFieldBase)
      result = cachedField.GetCachedField(tab).BuildValueText(Context)
    Else
      result = field.BuildValueText(Context)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Only Integer is left unquoted, so Long or Decimal values come out as quoted text. For example,
  ''' it's becomes 'it''s'.
  ''' </summary>
  Public Function ToSqlLiteral(ByVal o As Object) As String
    If TypeOf o Is Integer Then 'Number should have no delimeters
      Return o.ToString()
    Else
      Return "'" + o.ToString().Replace("'", "''") + "'"  'Anything else is escaped with single quotes & doubled inner single quotes
    End If
  End Function

End Class
