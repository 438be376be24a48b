''' <summary>
''' Turns a value and its data node into display text, with optional memoising of results.
''' CachedLookup holds the cache logic, and a subclass supplies only ResolveValue and may widen the
''' key. When the public _useCache flag is set, Lookup builds a key and answers from a hashtable
''' that keeps every entry for the object's lifetime. On a miss it resolves the value and stores the
''' result. OrganisationNameLookup reads the co_organisation row by organisation_id and uses its
''' source tag. When that is empty, it uses a configured column of the node, which is why that
''' column's text joins its key.
''' </summary>
Friend MustInherit Class CachedLookup

    Public LookupName As String
    Public _useCache As Boolean = False
    Protected _cacheTable As Hashtable = New Hashtable()
    Public _keyVersion As Boolean = False

    Protected MustOverride Function ResolveValue(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String

    Public Sub New(ByVal pstrLookupName As String)
        LookupName = pstrLookupName
    End Sub

    Public Sub New(ByVal pstrLookupName As String, ByVal pblnKeyVersion As Boolean)
        LookupName = pstrLookupName
        _keyVersion = pblnKeyVersion
    End Sub

    ''' <summary>
    ''' A key is added only after ContainsKey reports it absent, so the Add never meets a duplicate.
    ''' With _useCache False, every call resolves afresh.
    ''' </summary>
    Public Function Lookup(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String
        Dim lstrResult As String
        Dim lstrKey As String

        If _useCache Then
            lstrKey = BuildCacheKey(pobjValue, pobjNode)
            If _cacheTable.ContainsKey(lstrKey) Then
                lstrResult = _cacheTable(lstrKey).ToString()
            Else
                lstrResult = ResolveValue(pobjValue, pobjNode)
                _cacheTable.Add(lstrKey, lstrResult)
            End If
        Else
            lstrResult = ResolveValue(pobjValue, pobjNode)
        End If

        Return lstrResult
    End Function

    Protected Overridable Function BuildCacheKey(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String
        ' Value 42 with _keyVersion False gives the key "42#False", so two lookups built with
        ' different key flags never share text for the same value.
        Return pobjValue.ToString() & "#" & _keyVersion.ToString()
    End Function

End Class

Friend NotInheritable Class OrganisationNameLookup
    Inherits CachedLookup

    Protected _keyName As String
    Protected _fallbackColumn As String

    Public Sub New(ByVal pstrTable As String, ByVal pstrKeyName As String, ByVal pstrFallbackColumn As String)
        MyBase.New(DataNode.QualifyWithHash(pstrTable, pstrKeyName))
        _keyName = pstrKeyName
        _fallbackColumn = pstrFallbackColumn
    End Sub

    Protected Overrides Function BuildCacheKey(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String
        ' The result can come from the node's fallback column, so its text is part of the key.
        If _fallbackColumn = "" Then
            Return MyBase.BuildCacheKey(pobjValue, pobjNode)
        End If
        Return MyBase.BuildCacheKey(pobjValue, pobjNode) & "#" & pobjNode.GetText(_fallbackColumn)
    End Function

    Protected Overrides Function ResolveValue(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String
        Dim lstrResult As String
        Dim lobjReader As IDataReader
        Dim lobjQuery As QueryBuilder

        lobjQuery = New QueryBuilder(pobjNode.Owner)
        ' The value must convert to an Integer with CInt, because it is used as the numeric
        ' organisation_id.
        lobjReader = lobjQuery.ReadByNumber("co_organisation", "organisation_id", CInt(pobjValue))
        lstrResult = ""
        If lobjReader.Read() Then
            Dim lobjOrganisation As New CounterpartyEntity(pobjNode.Owner, lobjReader)
            lstrResult = lobjOrganisation.GetSourceTag()
        End If
        lobjReader.Close()

        ' The node's column is read only when no row matched or the tag was empty, and a fallback
        ' column was configured; otherwise the result stays "".
        If lstrResult = "" And Not (_fallbackColumn = "") Then
            lstrResult = pobjNode.GetText(_fallbackColumn)
        End If

        Return lstrResult
    End Function

End Class
