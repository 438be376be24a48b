''' <summary>
''' Stops child contracts from being removed while their SubRequirement value is "M". CanDelete
''' scans the items deleted from the contract's ChildContracts list and collects the ids of those
''' that match. It builds the message that GetDeleteMessage returns from those ids, and passes the
''' items to AddEntry when the check fails.
''' </summary>
Friend NotInheritable Class ChildContractValidator
	Inherits SqlEntityBase

	Private _deleteMessage As String

	Public Sub New(ByVal pobjParentObject As DataNode)
		MyBase.New(pobjParentObject)
		Values = New ArrayList(1)
		Values.Add(EntityList.QualifyListName("ChildContracts"))
	End Sub

	Public Overrides Function GetDeleteMessage() As String
		Return _deleteMessage
	End Function

	Public Overrides Function CanDelete(ByVal pobjContract As DataNode, ByVal pobjItems As ItemCollection, ByVal cn As System.Data.OleDb.OleDbConnection, ByVal tn As System.Data.OleDb.OleDbTransaction) As Boolean
		Dim blnResult As Boolean = True

		Dim objChildContracts As EntityList = pobjContract.GetItemValue(EntityList.QualifyListName("ChildContracts"))

		Dim arrChildIDs As New System.Collections.Generic.List(Of Integer)
		For Each objChild As DataFieldBase In objChildContracts.GetDeletedItems
			Dim blnPreventDeletion As Boolean = objChild.GetRecord.GetItemValue(DataNode.QualifyVirtual("CM_contract", "SubRequirement")).ToString = "M"
			If blnPreventDeletion Then
				arrChildIDs.Add(objChild.GetRecord.FindIntValue.Value)
			End If
		Next

		If (arrChildIDs.Count > 0) Then
			blnResult = False
			' The ids are joined with ", ", so blocked children 12 and 40 give "...may not be
			' removed: 12, 40".
			_deleteMessage = "The following child contracts require a master and may not be removed: " & arrChildIDs(0).ToString

			For intSub As Integer = 1 To arrChildIDs.Count - 1
				_deleteMessage &= ", " & arrChildIDs(intSub).ToString
			Next

		End If

		If blnResult = False Then
			AddEntry(pobjItems)
		End If

		Return blnResult
	End Function

End Class
