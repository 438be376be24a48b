''' <summary>
''' Rows are only built from a data reader. CreateEmptyRecord always throws.
''' </summary>
Friend NotInheritable Class VersionListItem : Inherits DataFieldBase

	Public Sub New(ByVal criteria As DbConnectionSettings, ByVal reader As IDataReader)
		MyBase.New(criteria, "dm_version", reader)
	End Sub

	Protected Overrides Function CreateEmptyRecord() As DataNode
		Throw New Exception("DMVersionListItem: CreateEntity() is not a valid call")
	End Function

	''' <summary>
	''' Each record read becomes a VersionInfo that shares this item's Connection.
	''' </summary>
	Protected Overrides Function CreateRecord(ByVal reader As System.Data.IDataReader) As DataNode
		Return New VersionInfo(Connection, reader)
	End Function

	''' <summary>
	''' The key is the "currentVersion" column, qualified with the table name through
	''' DataNode.QualifyWithHash.
	''' </summary>
	Public Overrides Function GetKeyName() As String
		Return DataNode.QualifyWithHash("dm_version", "currentVersion")
	End Function
End Class
