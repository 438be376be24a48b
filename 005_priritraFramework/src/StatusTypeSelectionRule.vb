Imports System.Data.OleDb

''' <summary>
''' A rule that fails unless the selectedStatusTypes list has at least one row whose selectionOption
''' is "Y".
''' </summary>
Friend NotInheritable Class StatusTypeSelectionRule
	Inherits SqlEntityBase

#Region "Initialisation"

	Public Sub New(ByVal dataEntryItem As DataNode, ByVal collectionName As String)
		MyBase.New(dataEntryItem)
		Values = New ArrayList(1)
		Values.Add(collectionName)
	End Sub

#End Region

#Region "Abstract class implementation"

	Public Overrides Function GetDeleteMessage() As String
		Return "At least one status type must be selected"
	End Function

	Public Overrides Function CanDelete(ByVal dataEntryItem As DataNode, ByVal formBehaviour As ItemCollection _
		, ByVal cn As OleDbConnection, ByVal trans As OleDbTransaction) As Boolean

		Dim valid As Boolean = True

		Dim selectedStatusTypes As EntityList = _
			CType(dataEntryItem.GetItemValue(EntityList.QualifyListName("selectedStatusTypes")), EntityList)
		' An empty list fails at once, without any loop.
		valid = selectedStatusTypes.Count > 0

		Dim selected As Boolean
		Dim statusTypeMS As DataFieldBase
		If valid Then
			' Loop through each selected status type to see if at least one has been selected
			selected = False
			' Stops at the first selected row. Example: rows N, Y, N end the loop at the second
			' row with valid = True.
			For Each statusTypeMS In selectedStatusTypes
				' Check if the status type has been flagged as selected
				If statusTypeMS.GetRecord().GetRawValue("selectionOption").ToString() = "Y" Then
					selected = True
					Exit For
				End If
			Next
			valid = selected
		End If

		If Not valid Then
			' On failure, the rule adds itself to formBehaviour so the caller can show
			' GetDeleteMessage.
			AddEntry(formBehaviour)
		End If
		Return valid
	End Function

#End Region

End Class
