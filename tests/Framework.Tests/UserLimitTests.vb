''' <summary>
''' The user access licence limit. The installed AppConfig.xml's UALS feature has no key, so the
''' limit is 1 user; the schema's seed rows licence admin (user 1) for CEG3 (app 1), and GUEST is
''' user 2.
''' </summary>
Public Class UserLimitTests


    Private Shared Function ErrorTexts(ByVal messages As ItemCollection) As List(Of String)
        Dim texts As New List(Of String)
        For Each message As QueryParameters In messages
            If message.Context = MessageKind.Error AndAlso message.Key <> "" Then texts.Add(message.Key)
        Next
        Return texts
    End Function

    <Fact>
    Public Sub LicenceScreenSavePastTheLimitIsRefused()
        Dim connection As String = TestDatabase.Create("LicenceLimit")
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            Dim cmd As New OleDbCommand("INSERT INTO app_user_access (app_id, user_id) VALUES (?, ?)", cxn)
            cmd.Parameters.AddWithValue("app_id", 1)
            cmd.Parameters.AddWithValue("user_id", 2)
            cmd.ExecuteNonQuery()
        End Using
        Dim db As New DbConnectionSettings("default", "LicenceLimit", connection)

        ' As the User Access Licence screen (UserLicenceScreen) builds and saves it.
        Dim fields As New ObjectDefinition(db, "dummy")
        fields.State = RecordState.Unchanged
        fields.AddListEntry(New LicenceLimitValidator(fields))
        Dim licensed As New AppUserAccess(db, EntityList.QualifyListName("LicencedUsers"), 1)
        licensed.Load()
        Assert.Equal(2, licensed.Count)
        fields.SetItemValue(licensed._xmlNamespace, licensed)
        fields.SetValue("userlimit", 1)

        Dim persister As New DataPersister(db, True)
        persister.AddEntry(fields)
        persister.SaveAll(licensed, False)
        Assert.Equal(New String() {"Your selection exceeds the allowed number of users. Please remove 1 item from your list."}, ErrorTexts(persister.SaveChanges()).ToArray())

        ' At the limit the rule lets the save through.
        fields.SetValue("userlimit", 2)
        Assert.True(New LicenceLimitValidator(fields).CanDelete(fields, New ItemCollection(), Nothing, Nothing))

        ' The screens' gate (ScreenBase): False shows "The user access licence limit has been exceeded".
        Dim apps As New ApplicationItem(db, EntityList.QualifyListName("SelectedApp"), 1)
        apps.Load()
        Dim application As AccessRules = CType(CObj(apps.GetByKey("1").GetRecord()), AccessRules)
        Assert.True(application.IsNotEnterpriseEdition())
        Assert.False(application.IsUserLimitReached())
    End Sub

    <Fact>
    Public Sub GrantingAUserAccessLicencePastTheLimitIsRefused()
        Dim connection As String = TestDatabase.Create("AppUserLimit")
        Dim db As New DbConnectionSettings("default", "AppUserLimit", connection)

        ' As UserMaintenanceScreen grants GUEST a licence: admin already holds the only one.
        Dim grant As New UserAccessTable(db)
        grant.SetValue("app_id", 1)
        grant.SetValue("user_id", 2)
        grant.AddListEntry(New AppUserLicenceValidator(grant))
        Dim persister As New DataPersister(db, True)
        persister.AddEntry(grant)
        Assert.Equal(New String() {"You may not grant a User Access Licence to this user because the allowed licence limit of 1 user has already been reached."}, ErrorTexts(persister.SaveChanges()).ToArray())
        Assert.Equal(1L, Scalar(connection, "SELECT COUNT(*) FROM app_user_access WHERE app_id = 1"))

    End Sub

End Class
