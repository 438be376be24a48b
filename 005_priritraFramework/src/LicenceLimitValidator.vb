''' <summary>
''' Vetoes CanDelete when a parent's LicencedUsers list holds more entries than its userLimit value,
''' and the check runs only if the parent has both. CanDelete stores the limit and the count in the
''' two fields, which GetDeleteMessage reads, so the message is only meaningful after CanDelete has
''' set them. For example, a limit of 5 with 7 users returns False and adds an error asking to
''' remove 2 items; an excess of exactly 1 says item.
''' </summary>
Friend NotInheritable Class LicenceLimitValidator
    Inherits SqlEntityBase
    Protected UserLimit As Integer
    Protected CurrentUserCount As Integer

    Public Sub New(ByVal parent As DataNode)
        MyBase.New(parent)
    End Sub


    Public Overrides Function GetDeleteMessage() As String
        Return "Your selection exceeds the allowed number of users. Please remove " & Me.CurrentUserCount - Me.UserLimit & " " & ItemsText(Me.CurrentUserCount - Me.UserLimit) & " from your list."
    End Function

    Private Function ItemsText(ByVal itemCount As Integer) As String
        Return If(itemCount = 1, "item", "items")
    End Function

    Public Overrides Function CanDelete(ByVal parent As DataNode, ByVal messages As ItemCollection, ByVal connection As OleDb.OleDbConnection, ByVal transaction As OleDb.OleDbTransaction) As Boolean
        Dim res As Boolean = True
        If parent.HasNamedValue("userLimit") And parent.HasValue(EntityList.QualifyListName("LicencedUsers")) Then
            Me.UserLimit = CInt(parent.GetRawValue("userLimit"))

            Dim aa As EntityList = parent.GetObject(EntityList.QualifyListName("LicencedUsers"))
            Me.CurrentUserCount = aa.Count

            If Me.CurrentUserCount > Me.UserLimit Then
                'No more licences available
                res = False
                messages.Add(New QueryParameters(MessageKind.Error, ColumnType.Standard, "", Me.GetDeleteMessage(), parent))


            End If

        End If
        Return res

    End Function

End Class
