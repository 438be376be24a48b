''' <summary>
''' Looks up a recipient stored as "KIND,id" text and returns the source tag of the first matching
''' record, with caching switched on. Values that are not non-empty strings, unknown kinds and
''' lookups that find nothing all give "".
''' </summary>
Friend NotInheritable Class RecipientField
    Inherits CachedLookup

    Protected FieldName As String

    Public Sub New(ByVal strPrefix As String, ByVal strColumnName As String)
        MyBase.New(DataNode.QualifyWithHash(strPrefix, strColumnName))
        Me.FieldName = strColumnName
        Me._useCache = True
    End Sub

    Protected Overrides Function ResolveValue(ByVal itmValue As Object, ByVal rec As DataNode) As String
        Dim result As String = ""

        If TypeOf itmValue Is String AndAlso itmValue.ToString().Length > 0 Then
            ' Example: "CONTACT,42" splits into "CONTACT" and "42" and loads contacts filtered by
            ' id 42; "USER,5" loads users for id 5.
            Dim parts As String() = itmValue.ToString().Split(",".ToCharArray())
            Select Case parts(0)
                Case "USER"
                    Dim users As New SecUserList(rec.Owner, EntityList.QualifyListName("RecipientUser"), CInt(parts(1)))
                    users.Load()
                    ' Only the first loaded row is used, because Exit For stops after it and any
                    ' further matches are ignored.
                    For Each user As UserRecord In users
                        result = user.GetRecord().GetSourceTag()
                        Exit For
                    Next
                Case "CONTACT"
                    Dim contacts As New ContactTable(rec.Owner, EntityList.QualifyListName("RecepientContact"))
                    contacts.FilterByContact(CInt(parts(1)))
                    contacts.Load()
                    For Each contact As ContactRecord In contacts
                        result = contact.GetRecord().GetSourceTag()
                        Exit For
                    Next
            End Select
        End If

        Return result
    End Function
End Class
