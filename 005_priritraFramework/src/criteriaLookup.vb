''' <summary>
''' Field whose value is looked up in a table by a key and additional criteria.
''' </summary>
Friend Class CriteriaLookup
  Inherits CachedFieldBase

  ''' <summary>
  ''' ReferenceName names the node item whose value is the lookup key; it is used in both the cache
  ''' key and the key condition.
  ''' </summary>
  Protected ReferenceName As String
  Protected LookupTable As String
  Protected KeyColumn As String
  Protected ValueColumn As String
  ''' <summary>
  ''' Each Criterion added through AddCriterion becomes one more condition in CreateField; with
  ''' none, the lookup matches on the key alone.
  ''' </summary>
  Protected Criteria As Collection = New Collection

  Public Sub New(ByVal sName As String, _
                 ByVal sReferenceName As String, _
                 ByVal sLookupTable As String, _
                 ByVal sKeyColumn As String, _
                 ByVal sValueColumn As String)
    MyBase.New(sName, True)
    ReferenceName = sReferenceName
    LookupTable = sLookupTable
    KeyColumn = sKeyColumn
    ValueColumn = sValueColumn
  End Sub

  ''' <summary>Builds the key under which the looked-up value is cached.</summary>
  Protected Overrides Function GetCacheKey(ByVal oNode As DataNode) As String
    ' For example, ReferenceName "role_ref" with the item value 42 gives the key "role_ref#42".
    Return Me.ReferenceName & "#" & oNode.GetItemValue(Me.ReferenceName).ToString()
  End Function

  ''' <summary>Reads the value from the database and wraps it in a field of the matching type.</summary>
  Protected Overrides Function CreateField(ByVal oNode As DataNode) As EntityField
    Dim oResult As EntityField = Nothing
    Dim oQuery As QueryBuilder
    Dim oReader As IDataReader

    oQuery = New QueryBuilder(oNode.Owner)
    oQuery.AddSelectColumn(Me.ValueColumn)
    oQuery.SetFrom(LookupTable)
    oQuery.AddCondition(KeyColumn, CompareOperator.Equals, oNode.FindItem(ReferenceName, False))
    ' Criterion values are wrapped in TextProperty objects so each one is passed to AddCondition
    ' as a field.
    For Each oCriterion As Criterion In Criteria
      oQuery.AddCondition(oCriterion.ColumnName, oCriterion.Comparison, New TextProperty("dummy", oCriterion.Value))
    Next
    oReader = oQuery.ExecuteReader()
    ' Only the first row is used; if the query returns no row, oResult stays Nothing and Nothing
    ' is returned.
    If oReader.Read() Then
      Dim oValue As Object = oReader.GetValue(0)
      ' Strings and chars become TextProperty, Integer becomes XmlFieldValue and Date becomes
      ' DateTimeValue; any other value, including DBNull, becomes SqlFieldDefinition.
      If TypeOf oValue Is String Or TypeOf oValue Is Char Then
        oResult = New TextProperty(FieldName, oValue.ToString())
      ElseIf TypeOf oValue Is Integer Then
        oResult = New XmlFieldValue(FieldName, CInt(oValue))
      ElseIf TypeOf oValue Is Date Then
        oResult = New DateTimeValue(FieldName, CDate(oValue))
      Else
        oResult = New SqlFieldDefinition(FieldName, oValue)
      End If
    End If
    ' The reader is closed whether or not a row was found.
    oReader.Close()
    Return oResult
  End Function

  ''' <summary>Adds a criterion that the looked-up row must satisfy.</summary>
  Public Sub AddCriterion(ByVal sColumnName As String, ByVal eComparison As CompareOperator, ByVal sValue As String)
    Me.Criteria.Add(New Criterion(sColumnName, eComparison, sValue))
  End Sub

  Private NotInheritable Class Criterion
    Public ColumnName As String
    Public Comparison As CompareOperator
    Public Value As String

    Public Sub New(ByVal sColumnName As String, ByVal eComparison As CompareOperator, ByVal sValue As String)
      ColumnName = sColumnName
      Comparison = eComparison
      Value = sValue
    End Sub
  End Class
End Class
