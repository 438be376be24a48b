''' <summary>
''' Shared entry points for checking licences, driving activation of the default profile, and saving
''' SMTP and acknowledgement settings. Arguments arrive as Object and are converted with CStr or
''' CType before use. The licence checks build a SettingSource from the activation material and pass
''' it to ProductLicenceSetting or XmlConfigSetting, then turn the controller's answers into a
''' readable message returned ByRef. Each profile-related method creates its own LanroRexApplication
''' for "default", so no state is shared between calls.
''' </summary>
Public Class LicenceService

    ''' <summary>
    ''' The match is exact and case-sensitive. Any other name, including "database" in lower case,
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function FindConfigSetting(ByVal settingName As String) As ConfigurationManager.ConfigSetting
        Select Case settingName
            Case "Database"
                Return New DatabaseSettings
            Case "DBCHOICE"
                Return New DbChoiceSetting
            Case "STARTUPACTION"
                Return New StartupActionSetting
            Case "ClientCode"
                Return New SettingSource
            Case "ClientName"
                Return New ClientNameSetting
        End Select

        Return Nothing
    End Function


    Public Shared Function CreateLicenceSetting( _
                    ByVal clientCode As Object, ByVal versionNumber As Object) As ConfigurationManager.ConfigSetting
        ' CType throws InvalidCastException unless clientCode really is a SettingSource, while
        ' versionNumber only needs to be convertible to String.
        Return New ProductLicenceSetting(CType(clientCode, SettingSource), CStr(versionNumber))
    End Function

    Public Shared Function CreateProductKeySetting( _
            ByVal clientCode As Object, ByVal connectionName As Object) As ConfigurationManager.ConfigSetting
        Return New FeatureSettings(CType(clientCode, SettingSource), CStr(connectionName))
    End Function

    Public Shared Function CheckLicence( _
                    ByVal aiValue As Object, _
                    ByVal clientCode As Object, _
                    ByVal productCode As Object, _
                    ByVal activationKey As Object, _
                    ByVal licenceType As Object, _
                    ByRef resultMessage As String) As Boolean
        Dim activationMaterial As String = CStr(aiValue)
        ' Trial detection ignores case but needs the trailing space, so "trial 123" is a trial
        ' while "TRIAL123" is not.
        Dim trialLicence As Boolean = activationMaterial.ToUpper.StartsWith("TRIAL ")
        Dim clientcodevalue As String = CStr(clientCode)
        Dim product As String = CStr(productCode)
        Dim userProductKey As String = CStr(activationKey)
        Dim licenceCode As String = CStr(licenceType)
        Dim enterprise As Boolean = licenceCode.ToUpper = "ENTERPRISE"
        Dim clientCodeSetting As New SettingSource()
        clientCodeSetting.Value = activationMaterial
        ' The activation material becomes the setting's value and the client code is passed as the
        ' second argument. The product code is then set as the key before the controller is
        ' requested.
        Dim configSetting As New ProductLicenceSetting(clientCodeSetting, clientcodevalue)
        configSetting.Key = product
        ' Example: a valid, unexpired, non-perpetual trial with licence code "5" and an accepted
        ' user key yields "Trial Licence Expires on <expiry text>. 5 users allowed."
        Dim result As String = "Licence"
        If trialLicence Then
            result = "Trial Licence"
        End If
        Dim passed As Boolean = False
        Dim controller As LicenseKey = configSetting.getAuthorisationController
        If controller.IsValid Then
            passed = True
            ' Expiry is tested before perpetuity, so a key reporting both gives the expired
            ' message.
            If controller.IsExpired Then
                result &= " Expired on " & controller.GetExpiryDate.ToString("dd-MMM-yyyy")
            ElseIf controller.IsPerpetual Then
                ' The perpetual word goes in front, giving "Perpetual Licence" or "Perpetual Trial
                ' Licence".
                result = "Perpetual " & result
            Else
                result &= " Expires on " & controller.GetExpiryText
            End If
            result &= "."
            'restrict use to number of authorised users
            Dim ClientCodeSetting2 As New SettingSource()
            ClientCodeSetting2.Value = activationMaterial
            ' The second check uses the fixed product "UALS" with the licence code and user key.
            ' Its answer decides the return value even after the product key has passed.
            Dim licenceKeyController As New XmlConfigSetting(ClientCodeSetting2, clientcodevalue, "UALS", licenceCode, userProductKey)
            If licenceKeyController.authorise = True Then
                If enterprise Then
                    result &= " Enterprise features enabled."
                Else
                    result &= " " & licenceCode & " users allowed."
                End If
            Else
                result &= " Your user licence key is invalid. The system will still allow access to one user."
                ' The message keeps the licence text built so far, but the caller receives False.
                passed = False
            End If
        Else
            ' This replaces the whole message, so no trial prefix or expiry text appears when the
            ' first check fails.
            result = "The client code or product licence key is invalid"
        End If
        resultMessage = result
        Return passed
    End Function

    ''' <summary>
    ''' Uses the same product-key check as CheckLicence, but the key comes from licenceKey rather
    ''' than a product code. It has no user-count stage, so the return value depends only on
    ''' IsValid.
    ''' </summary>
    Public Shared Function CheckLicenceStatus( _
                    ByVal aiValue As Object, _
                    ByVal clientCode As Object, _
                    ByVal licenceKey As Object, _
                    ByRef resultMessage As String) As Boolean

        Dim activationMaterial As String = CStr(aiValue)
        Dim clientcodevalue As String = CStr(clientCode)
        Dim userProductKey As String = CStr(licenceKey)
        Dim clientCodeSetting As New SettingSource()
        clientCodeSetting.Value = activationMaterial
        Dim configSetting As New ProductLicenceSetting(clientCodeSetting, clientcodevalue)
        configSetting.Key = userProductKey
        Dim result As String = ""
        Dim passed As Boolean = False
        Dim controller As LicenseKey = configSetting.getAuthorisationController
        If controller.IsValid Then
            passed = True
            If controller.IsExpired Then
                ' The messages here carry no "Licence" prefix, for example "Expired on
                ' 05-Mar-2020". Only the perpetual case names the licence.
                result = "Expired on " & controller.GetExpiryDate.ToString("dd-MMM-yyyy")
            ElseIf controller.IsPerpetual Then
                result = "Perpetual Licence"
            Else
                result = "Expires on " & controller.GetExpiryText
            End If
        Else
            result = "The client code or licence key is invalid"
        End If
        resultMessage = result
        Return passed
    End Function

    Public Shared Function ValidateDefaultProfile() As Boolean
        ' A fresh default-profile application is built per call, so activation state is whatever
        ' ActivationChecker reads for it at this moment.
        Dim controller As New LanroRexApplication("default")
        Return ActivationChecker.IsActivated(controller)
    End Function

    Public Shared Function TryGetDefaultProfileMessage(ByRef msg As String) As Boolean
        Dim controller As New LanroRexApplication("default")

        ' The ActivationChecker result is returned as is, with any text it produces written to
        ' msg.
        Return ActivationChecker.ActivateOnline(controller, msg)
    End Function

    Public Shared Function GetDefaultProfileValue(ByRef Message As String) As String
        Dim controller As New LanroRexApplication("default")

        Return ActivationChecker.GetRequestKey(controller, Message)
    End Function

    Public Shared Function SetDefaultProfileValue(ByRef Message As String, ByVal requireProduct As String) As Boolean
        Dim controller As New LanroRexApplication("default")

        ' requireProduct is passed through unchanged to ActivationChecker.ApplyActivationKey.
        Return ActivationChecker.ApplyActivationKey(controller, Message, requireProduct)
    End Function

    ''' <summary>
    ''' Returns the default profile's SMTP preferences through the ByRef parameters, with login
    ''' required encoded as "Y" or "N".
    ''' </summary>
    Public Shared Sub ReadConfigSettings(ByRef smtpServer As String, ByRef emailFromAddress As String, ByRef loginRequired As String, ByRef loginUserId As String, ByRef loginPassword As String, ByRef loginDomain As String)
        Dim controller As New LanroRexApplication("default")
        Dim preferences As New WorkflowPreferences(controller.Owner)
        smtpServer = preferences.GetSmtpServer
        emailFromAddress = preferences.GetEmailFromAddress
        If preferences.IsSmtpLoginRequired Then
            loginRequired = "Y"
            loginUserId = preferences.GetSmtpLoginUserId
            loginPassword = preferences.GetSmtpLoginPassword
            loginDomain = preferences.GetSmtpLoginDomain
        Else
            ' The three login outputs are cleared when no login is required, so callers never keep
            ' values from an earlier call.
            loginRequired = "N"
            loginUserId = ""
            loginPassword = ""
            loginDomain = ""
        End If
    End Sub


    ''' <summary>
    ''' Writes the six SMTP values into the default profile's preferences and saves them. result
    ''' receives the key of the first returned entry not marked NotFound. The ByRef inputs are read,
    ''' not changed.
    ''' </summary>
    Public Shared Sub ReadSmtpSettings(ByRef smtp_server As String, ByRef email_from_addr As String, ByRef smtp_login_required As String, ByRef smtp_login_userid As String, ByRef smtp_login_password As String, ByRef smtp_login_domain As String, ByRef result As String)
        Dim controller As New LanroRexApplication("default")
        Dim support As New WorkflowPreferences(controller.Owner)
        support.SetValue("smtp_server", smtp_server)
        support.SetValue("email_from_addr", email_from_addr)
        support.SetValue("smtp_login_required", smtp_login_required)
        support.SetValue("smtp_login_userid", smtp_login_userid)
        support.SetValue("smtp_login_password", smtp_login_password)
        support.SetValue("smtp_login_domain", smtp_login_domain)
        ' Every changed record is added to one batch, so the preferences and the user email are
        ' saved together.
        Dim batchConfig As New DataPersister(controller.Owner, False, teSystemDataObjectBase.locationRestrictions.GlobalOnlyOrSpecificLocation)
        batchConfig.AddEntry(support)
        'Also save the expected no reply email against the first user, if present
        Dim users As New SecUserList(controller.Owner, EntityList.QualifyListName("DefaultUserList"))
        users.FilterGuestUser()
        users.Load()
        If users.Count = 1 Then
            Dim firstUser As UserRecord = users(0)
            Dim firstUserData As UserRecord2 = firstUser.GetRecord()
            firstUserData.SetValue("user_email", email_from_addr)
            batchConfig.AddEntry(firstUserData)
        End If
        Dim returnFields As New List(Of String)
        returnFields.Add(support.GetQualifiedName("smtp_server"))
        returnFields.Add(support.GetQualifiedName("email_from_addr"))
        returnFields.Add(support.GetQualifiedName("smtp_login_required"))
        returnFields.Add(support.GetQualifiedName("smtp_login_userid"))
        returnFields.Add(support.GetQualifiedName("smtp_login_password"))
        returnFields.Add(support.GetQualifiedName("smtp_login_domain"))
        ' Limits the returned fields to the six qualified preference names, and these are what the
        ' loops below inspect.
        batchConfig.SetPopulatedFields(returnFields.ToArray)
        batchConfig.SaveChanges()

        ' SaveChanges also runs just above, and only the collection returned by this second call
        ' is examined.
        Dim item2 As ItemCollection = batchConfig.SaveChanges()
        ' Inactive entries are searched before active ones, and the first entry whose Context is
        ' not NotFound wins. If there is none, result keeps the value passed in.
        For Each returnValue As QueryParameters In item2.FilterInactive
            If returnValue.Context <> MessageKind.NotFound Then
                'value was found
                result = returnValue.Key
                Return
            End If
        Next
        For Each returnValue As QueryParameters In item2.FilterActive
            If returnValue.Context <> MessageKind.NotFound Then
                'value was found
                result = returnValue.Key
                Return
            End If
        Next
    End Sub


    ''' <summary>
    ''' Same save pattern as ReadSmtpSettings, for the single ack_url preference, with one
    ''' SaveChanges call.
    ''' </summary>
    Public Shared Sub ReadAckUrl(ByVal ack_url As String, ByRef result As String)
        Dim controller As New LanroRexApplication("default")
        Dim support As New WorkflowPreferences(controller.Owner)
        support.SetValue("ack_url", ack_url)
        Dim batchConfig As New DataPersister(controller.Owner, False, teSystemDataObjectBase.locationRestrictions.GlobalOnlyOrSpecificLocation)
        batchConfig.AddEntry(support)
        Dim returnFields As New List(Of String)
        returnFields.Add(support.GetQualifiedName("ack_url"))
        batchConfig.SetPopulatedFields(returnFields.ToArray)
        Dim item2 As ItemCollection = batchConfig.SaveChanges()
        For Each returnValue As QueryParameters In item2.FilterInactive
            If returnValue.Context <> MessageKind.NotFound Then
                'value was found
                result = returnValue.Key
                Return
            End If
        Next
        For Each returnValue As QueryParameters In item2.FilterActive
            If returnValue.Context <> MessageKind.NotFound Then
                'value was found
                result = returnValue.Key
                Return
            End If
        Next
    End Sub

    Public Shared Function GetDefaultDatabaseName() As String
        Dim controller As New LanroRexApplication("default")
        Dim batchConfig As New WorkflowPreferences(controller.Owner)

        ' The value returned is the acknowledgement URL read from the default profile's
        ' preferences.
        Return batchConfig.GetAckUrl()

    End Function

    ''' <summary>
    ''' Takes licenceType before activationKey, the reverse of CheckLicence, and checks the given
    ''' product rather than the fixed "UALS".
    ''' </summary>
    Public Shared Function ValidateLicenceKey( _
                    ByVal aiValue As Object, _
                    ByVal clientCode As Object, _
                    ByVal productCode As Object, _
                    ByVal licenceType As Object, _
                    ByVal activationKey As Object) As Boolean
        Dim ai As String = CStr(aiValue)
        Dim clientcodevalue As String = CStr(clientCode)
        Dim product As String = CStr(productCode)
        Dim licenceCode As String = CStr(licenceType)
        Dim userProductKey As String = CStr(activationKey)
        Dim setting As New SettingSource
        setting.Value = ai
        Dim config As New XmlConfigSetting(setting, clientcodevalue, product, licenceCode, userProductKey)
        Return config.authorise()
    End Function

    Public Shared Function CanLoadConfigFile(ByVal clientcode As Object) As Boolean
        Dim ccode As String = CStr(clientcode)
        Dim ccontroller As New ConfigurationManager.ConfigController(ccode)
        ' Returns whatever CheckFileLoad reports for a ConfigController built from the client
        ' code.
        Return ccontroller.CheckFileLoad
    End Function


    Public Shared Function ValidateDefaultDatabase( _
                                ByVal name As Object, _
                                ByVal value As Object) As Integer
        Dim dbserv As New ContractExporter()
        Dim setting As String = CStr(name)
        ' value supplies the connection text for a connection with id "DEFAULT". A value of
        ' Nothing fails at ToString before any export happens.
        Dim location As New DbConnectionSettings("DEFAULT", "Default Database", value.ToString)

        ' The Integer returned is passed straight through from ExportAllContracts.
        Return dbserv.ExportAllContracts(setting, location)


    End Function

    Public Shared Function GetAppLogConfig(ByVal name As Object, ByVal value As Object) As System.Xml.XmlDocument
        Dim dbserv As New ContractExporter()
        Dim setting As String = CStr(name)
        Dim location As New DbConnectionSettings("DEFAULT", "Default Database", value.ToString)
        Dim fields As New List(Of EntityList)
        Dim appLog As New AppLogTable(location, EntityList.QualifyListName("app_log"))
        ' The app_log list is loaded first, so the export works with its current rows and covers
        ' only that one list.
        appLog.Load()
        fields.Add(appLog)

        Return dbserv.ExportContracts(setting, location, fields.ToArray)


    End Function

    Public Shared Function GetVersion() As String
        Dim s As New AppVersionInfo
        ' Returns the version string of a new AppVersionInfo.
        Return s.version()
    End Function

End Class

''' <summary>
''' The audit user of the saves LicenceService makes at setup time, when no user is logged on.
''' </summary>
Friend Class teSystemDataObjectBase
    Friend Enum locationRestrictions
        ''' <summary>
        ''' As the only member, with value 0, this is also the default of any variable of this enum
        ''' type.
        ''' </summary>
        GlobalOnlyOrSpecificLocation = 0
    End Enum
End Class
