''' <summary>
''' Computes a contact's virtual CourtesyNoteAllowed field: Y only when the raw CourtesyNoteFlag and
''' the virtual OrgCourtesyNoteAllowed are both Y, otherwise N. The cache key is always the empty
''' string.
''' </summary>
Friend NotInheritable Class CourtesyNoteRule
	Inherits CachedFieldBase

	Public Sub New()
		MyBase.New(DataNode.QualifyVirtual("co_contact", "CourtesyNoteAllowed"), False)
	End Sub

	Protected Overrides Function GetCacheKey(ByVal a As DataNode) As String
		Return ""
	End Function

	Protected Overrides Function CreateField(ByVal a As DataNode) As EntityField

		Dim b As String = "N"

		If a.GetRawValue("CourtesyNoteFlag").ToString() = "Y" Then
			If a.GetItemValue(DataNode.QualifyVirtual("co_contact", "OrgCourtesyNoteAllowed")).ToString() = "Y" Then
				b = "Y"
			End If
		End If

		Return New TextProperty(DataNode.QualifyVirtual("co_contact", "CourtesyNoteAllowed"), b)

	End Function

End Class
