' Base for rules that decide whether a record may be removed. Subclasses implement ValidateRemoval
' and GetRuleName and call AddViolation to append an entry naming the rule and the contract.
' FormatValue renders a field as text in the contract's context, and FormatSqlLiteral turns a
' value into a SQL literal.
Imports System.Data.OleDb

Friend MustInherit Class ValidationRuleBase

    ''' <summary>
    ''' Set once by the constructor; passed with every violation and used as context by FormatValue.
    ''' </summary>
    Protected Contract As DataNode

    Public MustOverride Function ValidateRemoval(ByVal record As DataNode, ByVal items As ItemCollection, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean

    Public MustOverride Function GetRuleName() As String

    Public Sub New(ByVal contractRecord As DataNode)
        Contract = contractRecord
    End Sub

    Protected Sub AddViolation(ByVal items As ItemCollection)
        ' All violation fields are fixed except the rule name and the contract.
        Dim kind As MessageKind = CType(1, MessageKind)
        Dim column As ColumnInfo = CType(0, ColumnInfo)
        Dim columnKind As ColumnType = CType(1, ColumnType)
        Dim text As String = ""
        Dim ruleName As String = GetRuleName()
        items.Add(New QueryParameters(kind, column, columnKind, text, ruleName, Contract))
    End Sub

    Public Function FormatValue(ByVal name As String, ByVal record As DataNode) As String
        Dim result As String
        Dim field As EntityField = record.FindItem(name, False)
        ' A cached field first resolves the concrete field for this record and then formats that
        ' field.
        If TypeOf field Is CachedFieldBase Then
            Dim cachedField As CachedFieldBase = CType(field, CachedFieldBase)
            result = cachedField.GetCachedField(record).BuildValueText(Contract)
        Else
            result = field.BuildValueText(Contract)
        End If
        Return result
    End Function

    Public Function FormatSqlLiteral(ByVal value As Object) As String
        Dim result As String
        ' Only boxed Integer values stay unquoted; other types are quoted, with inner quotes
        ' doubled. For example, 42 gives 42 and O'Brien gives 'O''Brien'.
        If TypeOf value Is Integer Then
            result = value.ToString()
        Else
            Dim quote As String = "'"
            result = quote & value.ToString().Replace("'", "''") & "'"
        End If
        Return result
    End Function
End Class
