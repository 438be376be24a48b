' Turns an organisation id into the organisation's name by reading co_organisation by
' organisation_id. When no name is found, it falls back to another column of the same row.
#Region " OrganisationNameResolver "

Friend NotInheritable Class OrganisationNameResolver
	Inherits CachedLookup

	Protected _keyColumn As String
	Protected _fallbackColumn As String

	Public Sub New( _
	  ByVal pstrOrgNameColName As String, _
	  ByVal pstrOrgIdColName As String, _
	  ByVal pstrPopulateOrgName As String)
		MyBase.New(DataNode.QualifyWithHash(pstrOrgNameColName, pstrOrgIdColName))

		_fallbackColumn = pstrPopulateOrgName
		_keyColumn = pstrOrgIdColName

	End Sub

	Protected Overrides Function ResolveValue(ByVal val As Object, ByVal row As DataNode) As String

		Dim orgSels As New QueryBuilder(row.Owner)
		Dim reader As IDataReader = orgSels.ReadByNumber("co_organisation", "organisation_id", CInt(val))

		Dim str As String = ""

		If reader.Read Then
			str = reader("name").ToString()
		End If
		reader.Close()

		' An empty result, whether no row matched or the name was blank, uses the fallback column
		' only when one was configured; otherwise the empty string is returned.
		If str = "" And _fallbackColumn <> "" Then
			str = row.GetText(_fallbackColumn)
		End If

		Return str

	End Function


End Class

#End Region
