' Represents one row of dm_version, giving its current version text and its install date.
' LoadCurrentVersion loads the version list and returns a record only when exactly one row comes
' back. Zero or several rows give Nothing, so callers must check for it.
#Region " VersionInfo "

Friend NotInheritable Class VersionInfo
	Inherits DataNode

	Public Sub New(ByVal oData As DbConnectionSettings, ByVal r As IDataReader)
		MyBase.New(oData)
		State = RecordState.Loaded
		LoadFromReader(r)
	End Sub

	Public Overrides Function GetKind() As String
		Return "Database Version"
	End Function

	Protected Overrides Function GetItemName() As String
		Return "dm_version"
	End Function

	Public Overrides Function GetSourceTag() As String
		Return GetText("currentVersion")
	End Function

	Public Overrides Function GetPathParts() As String()
		Return New String() {}
	End Function

	Public Overrides Function GetPathSegments() As String()
		Return New String() {}
	End Function

	Public Function GetCurrentVersion() As String
		Return GetText("currentVersion")
	End Function

	Public Function GetDateInstalled() As DateTime
		' CDate throws if dateInstalled is empty or not a date.
		Return CDate(GetRawValue("dateInstalled"))
	End Function

	Public Shared Function LoadCurrentVersion(ByVal oData As DbConnectionSettings) As VersionInfo
		Dim lst As New DmVersionList(oData, EntityList.QualifyListName("CurrentVersion"))
		lst.Load()
		If lst.Count = 1 Then
			Return CType(CType(lst(0), DataFieldBase).GetRecord(), VersionInfo)
		End If
		Return Nothing
	End Function

End Class

#End Region
