''' <summary>
''' Turns a contract ID into a display text. A numeric value is read by number from cm_contract
''' through QueryBuilder, and the first row found is wrapped in Contract2, whose GetSourceTag
''' becomes the result. A value that is not numeric, or that matches no row, gives an empty string.
''' The base class is keyed on the table and field name joined by QualifyWithHash, and the reader is
''' closed after each lookup.
''' </summary>
Friend NotInheritable Class ContractNameLookup
    Inherits CachedLookup

    Protected _fieldName As String

    Public Sub New(ByVal strTableName As String, ByVal strFieldName As String)
        MyBase.New(DataNode.QualifyWithHash(strTableName, strFieldName))
        _fieldName = strFieldName
    End Sub

    Protected Overrides Function ResolveValue(ByVal objValue As Object, ByVal objNode As DataNode) As String
        Dim strDescr As String
        Dim objReader As IDataReader
        Dim objQuery As QueryBuilder

        If IsNumeric(objValue) Then
            objQuery = New QueryBuilder(objNode.Owner)
            objReader = objQuery.ReadByNumber("cm_contract", "contract_id", CInt(objValue))
            strDescr = ""
            If objReader.Read() Then
                Dim objContract As New Contract2(1, objNode.Owner, objReader)
                strDescr = objContract.GetSourceTag()
            End If
            objReader.Close()
        Else
            strDescr = ""
        End If

        Return strDescr
    End Function

End Class
