''' <summary>
''' A security group table whose rows report their kind as "Business Unit". Each constructor marks
''' the row as loaded or new, to match how it was created.
''' </summary>
Friend NotInheritable Class BusinessUnitEntity
	Inherits SecurityGroupTable

#Region "Initialisation"

	' loaded record constructor
	Public Sub New(ByVal paramsIn As DbConnectionSettings, ByVal dr As IDataReader)
		MyBase.New(paramsIn, dr)
		State = RecordState.Loaded
	End Sub

	' new object constructor
	Public Sub New(ByVal paramsIn As DbConnectionSettings)
		MyBase.New(paramsIn)
		State = RecordState.NewRecord
	End Sub

#End Region

	Public Overrides Function GetKind() As String
		Return "Business Unit"
	End Function

End Class
