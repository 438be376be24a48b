''' <summary>
''' Turns a user id into a display string: ResolveValue reads the sec_user row by user_id, wraps it
''' in a UserRecord2 and returns its source tag, or an empty string when no row matches.
''' </summary>
Friend NotInheritable Class UserNameLookup
    Inherits CachedLookup


    Sub New(ByVal dataDef As String)
        MyBase.New(dataDef)
    End Sub

    Protected Overrides Function ResolveValue(ByVal col As [Object], ByVal e As DataNode) As [String]
        Dim result As String = ""

        Dim f As New QueryBuilder(e.Owner)
        Dim dr As IDataReader = f.ReadByNumber("sec_user", "user_id", CInt(col))
        Try
            If dr.Read Then
                Dim name As New UserRecord2(e.Owner, dr)

                result = name.GetSourceTag()
            End If
        Finally
            dr.Close()
        End Try
        Return result
    End Function

End Class
