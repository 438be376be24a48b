''' <summary>
''' Computes the virtual OrgCourtesyNoteAllowed flag for a contact. The flag is "Y" when the contact
''' has no organisation_id. Otherwise CreateField loads that organisation and uses its
''' CourtesyNoteFlag, or "Y" if the organisation has no such value.
''' </summary>
Friend NotInheritable Class CourtesyNoteField
    Inherits CachedFieldBase

    Public Sub New()
        MyBase.New(DataNode.QualifyVirtual("co_contact", "OrgCourtesyNoteAllowed"), False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal record As DataNode) As String
        Return ""
    End Function

    Protected Overrides Function CreateField(ByVal record As DataNode) As EntityField
        Dim allowed As String = "N"
        If record.HasNamedValue("organisation_id") Then
            Dim organisationId As Integer = CInt(record.GetRawValue("organisation_id"))
            Dim organisations As New OrganisationRecord(record.Owner, EntityList.QualifyListName("ContactOrg"))
            organisations.FilterByOrganisationId(organisationId)
            organisations.Load()
            ' Zero or several matches keep the default "N", so an organisation that cannot be
            ' found singly yields "N".
            If organisations.Count = 1 Then
                Dim organisation As DataNode = organisations.GetByKey(organisationId.ToString()).GetRecord()
                If organisation.HasNamedValue("CourtesyNoteFlag") Then
                    allowed = organisation.GetRawValue("CourtesyNoteFlag").ToString()
                Else
                    allowed = "Y"
                End If
            End If
        Else
            allowed = "Y"
        End If
        Return New TextProperty(DataNode.QualifyVirtual("co_contact", "OrgCourtesyNoteAllowed"), allowed)
    End Function
End Class
