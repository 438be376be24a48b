''' <summary>
''' Entity list that holds description-and-key wrappers built from another list's entries, never
''' rows from the database. AddAll is the only way in. Both entity factories throw, and
''' CreateInstance gives an empty list on the same connection and namespace.
''' </summary>
Friend NotInheritable Class DescriptionKeyList
	Inherits EntityList

	Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pType As String)
		MyBase.New(pDB, pType, "")
	End Sub

  ''' <summary>
  ''' Each entry is wrapped with the two column names that the wrapper uses to build its
  ''' description.
  ''' </summary>
  Public Overloads Sub AddAll(ByVal pKeyListDef As EntityList, ByVal pdescriptionfirstcolumn As String, ByVal pdescriptionmiddlecolumn As String)
    For Each lItem As DataFieldBase In pKeyListDef
      AddEntity(New DescriptionKeyOnlyListItem(lItem, pdescriptionfirstcolumn, pdescriptionmiddlecolumn))
    Next

  End Sub

	''' <summary>
	''' Blank or reader-built entities would bypass the wrapping in AddAll, so both factories
	''' refuse.
	''' </summary>
	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Throw New Exception("DMDescriptionKeyOnlyList does not support the operator: createListItem()")
	End Function

	Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
		Throw New Exception("DMDescriptionKeyOnlyList does not support the operator: createListItem(ByVal dataReader As System.Data.IDataReader)")
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Dim lKeyListDef As New DescriptionKeyList(_database, _xmlNamespace)
		Return lKeyListDef
	End Function

  ''' <summary>
  ''' The key lives under an empty table name with the column "Key".
  ''' </summary>
  Public Overrides Function GetListKeyNamespace() As String
    Return DataNode.QualifyWithHash("", "Key")
  End Function

End Class
