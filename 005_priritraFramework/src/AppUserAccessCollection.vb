' Lists one user's rows from app_user_access as UserAccessRecord entries, keyed by app_id. The
' constructor restricts the query to the given user's user_id. CreateInstance passes the same user
' on, so a new instance keeps that restriction. OnEntityLoaded fills user_id into loaded records
' that lack it.
Imports System

Friend NotInheritable Class AppUserAccessCollection
    Inherits EntityList

    Protected _currentUser As UserRecord2

    Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal currentUser As UserRecord2)
        MyBase.New(database, xmlNamespace, "app_user_access")
        Me._currentUser = currentUser

        ' The condition value is the current user's user_id item, looked up by its qualified name.
        Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, Me._currentUser.FindItem(Me._currentUser.GetQualifiedName("user_id"), False))
    End Sub

    Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
        Return New UserAccessRecord(_database, dataReader)
    End Function

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New UserAccessRecord(_database)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New AppUserAccessCollection(_database, _xmlNamespace, Me._currentUser)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("app_user_access", "app_id")
    End Function

    ''' <summary>
    ''' A record without a user_id takes the current user's raw value, so an entry missing the id
    ''' ends up with that user's.
    ''' </summary>
    Protected Overrides Sub OnEntityLoaded(ByVal entity As DataFieldBase)
        If Not entity.GetRecord().HasNamedValue("user_id") Then
            Dim record As DataNode = entity.GetRecord()
            record.SetValue("user_id", Me._currentUser.GetRawValue("user_id"))
        End If
    End Sub

End Class
