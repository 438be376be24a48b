''' <summary>
''' Represents one application record from the "app_application" table, together with its
''' configuration, licence and feature settings, database version check, menus, security groups and
''' per-user access checks. The main constructor builds the configuration controller first, because
''' the database connection comes from it. It then reads the row whose "app_ns" column matches the
''' given value. Every constructor ends in InitialiseFlags, which marks the group and menu list
''' names and loads the version strings. OnFlagProcessed reacts to those flagged names by loading
''' groups, or by rebuilding the menu lookup and its two keyed indexes together. The shared session
''' helpers keep an instance under "app" plus a key and hand it back only while its licence checks
''' pass.
''' </summary>
Friend Class AccessRules
    Inherits DataNode

    ''' <summary>
    ''' GetMainMenu returns this menu directly when it is set, which skips the search over the
    ''' namespace index.
    ''' </summary>
    Protected _cachedMenu As MenuContract = Nothing
    Protected _groupList As SecurityGroup
    ''' <summary>
    ''' Supplies the required database version. It is Nothing after the reader and created
    ''' constructors, so the required version becomes an empty string.
    ''' </summary>
    Public _appVersion As priritra.Framework.ApplicationManager.AppVersion

    Public _configController As priritra.Framework.ConfigurationManager.ConfigController
    Public _features As FeatureSettings
    Public _appCode As String
    Public _isLoaded As Boolean
    Private _requiredDatabaseVersion As String
    Private _databaseVersion As String

#Region " Custom Methods "

    ''' <summary>
    ''' a is the application code, b the database name looked up in the "DATABASE" setting, c the
    ''' value matched against "app_ns", and d the application version. LoadConfiguration must run
    ''' first, because _configController does not exist until it does.
    ''' </summary>
    Public Sub New(ByVal a As String, ByVal b As String, ByVal c As String, ByVal d As priritra.Framework.ApplicationManager.AppVersion)
        MyBase.New(Nothing)

        _appCode = a
        State = RecordState.Loaded
        _appVersion = d

        'Create shared application config values
        LoadConfiguration()

        'Create a database object:
        Dim l_dbSettings As DatabaseSettings = CType(_configController.getSetting("DATABASE"), DatabaseSettings)
        ' Owner has to be set before QueryBuilder is created, since the query runs against this
        ' connection.
        Owner = l_dbSettings.FindDatabase(b)

        'Get contents of datapoint
        Dim l_dbr As IDataReader
        Dim l_db As New QueryBuilder(Owner)
        ' Keeps the connection open so the reader stays usable while LoadFromReader copies the
        ' row. It is closed on both the found and the missing branch.
        l_db.EnableKeepConnection()
        l_dbr = l_db.ReadByText(GetItemName(), "app_ns", c)
        If l_dbr.Read Then
            'the application exists, so we can set values in this object
            LoadFromReader(l_dbr)
            l_db.CloseConnection()
        Else
            'the application was not found
            l_db.CloseConnection()
            ' The connection is already closed at this point, so a missing application leaves no
            ' open connection behind.
            Throw New MissingApplicationCodeError(_appCode, ToString)
        End If

        InitialiseFlags()
    End Sub

    ''' <summary>
    ''' Expects a reader already positioned on an application row. The code is read from "app_code"
    ''' before LoadConfiguration, so BuildConfigSettings can see it.
    ''' </summary>
    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.IDataReader)
        MyBase.New(a)
        State = RecordState.Loaded
        _appVersion = Nothing
        Owner = a
        LoadFromReader(b)
        _appCode = GetRawValue("app_code").ToString

        'Create shared application config values
        LoadConfiguration()

        State = RecordState.Loaded
        InitialiseFlags()
    End Sub

    ''' <summary>
    ''' Builds a new, unsaved record without configuration, so _features stays Nothing: HasFeature
    ''' returns False and feature values are empty strings.
    ''' </summary>
    Public Sub New(ByVal a As DbConnectionSettings)
        MyBase.New(a)
        State = RecordState.Created
        InitialiseFlags()
    End Sub

    ''' <summary>
    ''' Marks the four list names so that OnFlagProcessed can load them, then computes the version
    ''' strings that HasMatchingVersion compares.
    ''' </summary>
    Private Sub InitialiseFlags()
        _isLoaded = True

        FlagName(EntityList.QualifyListName("Groups"))
        FlagName(EntityList.QualifyListName("Menus"))
        FlagName(EntityList.QualifyListName("MenusByNS"))
        FlagName(EntityList.QualifyListName("MenusByID"))

        LoadVersions()

    End Sub

    ''' <summary>
    ''' A missing version record or a missing application version becomes an empty string instead of
    ''' Nothing, so the later comparisons never meet Nothing.
    ''' </summary>
    Private Sub LoadVersions()

        'get db version
        Dim l_version As VersionInfo = VersionInfo.LoadCurrentVersion(Me.Owner)
        If l_version Is Nothing Then
            _databaseVersion = ""
        Else
            _databaseVersion = l_version.GetCurrentVersion()
        End If
        If _appVersion Is Nothing Then
            Me._requiredDatabaseVersion = ""
        Else
            _requiredDatabaseVersion = _appVersion.RequiredDatabaseVersion()
        End If

    End Sub

    ''' <summary>
    ''' This is an exact string comparison. "1.2" against "1.2.0" gives False, and two empty strings
    ''' give True.
    ''' </summary>
    Public Function HasMatchingVersion() As Boolean
        Return CStr(Me._databaseVersion) = Me._requiredDatabaseVersion
    End Function

    Public Function GetRequiredDatabaseVersion() As String
        Return _requiredDatabaseVersion
    End Function

    Public Function GetDatabaseVersion() As String
        Return _databaseVersion
    End Function

    ''' <summary>
    ''' The comparison ignores case, so "enterprise" also matches. If the "UALS" feature is absent,
    ''' the value is an empty string and the result is False.
    ''' </summary>
    Public Function IsEnterpriseEdition() As Boolean
        Return GetFeatureValue("UALS").ToUpper = "ENTERPRISE"
    End Function

    Public Function IsNotEnterpriseEdition() As Boolean
        Return GetFeatureValue("UALS").ToUpper <> "ENTERPRISE"
    End Function

    Public Function CheckEnterpriseEdition() As Boolean
        Return IsEnterpriseEdition()
    End Function

    Public Function CheckEnterpriseLicence() As Boolean
        Return IsEnterpriseEdition()
    End Function

    Public Function IsEnabled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' True only when the owning connection's provider is BASE.
    ''' </summary>
    Public Function IsDatabaseReady() As Boolean
        Dim l_iType As DbConnectionSettings.ProviderKind = Owner.Provider
        Return l_iType = DbConnectionSettings.ProviderKind.BASE
    End Function

#End Region

    Public Overrides Function GetKind() As String
        Return "Application"
    End Function

#Region " Custom Child Methods "

#Region " Group Interface "

    ''' <summary>
    ''' Creates a new SecurityGroup on every call, replacing any list that was loaded earlier.
    ''' </summary>
    Public Sub LoadGroups()
        _groupList = New SecurityGroup(Owner, EntityList.QualifyListName("Groups"))
        _groupList.Load()
    End Sub

#End Region

#Region " Menu Interface "

    ''' <summary>
    ''' Loads the menus for this row's "app_id", then indexes each menu's record by "menu_ns" and by
    ''' "menu_id", both as string keys. A duplicate key makes Collection.Add throw. When there are
    ''' no menus, the empty indexes are still stored before the exception is raised.
    ''' </summary>
    Public Sub LoadMenus()

        Dim l_om As DbConnectionSettings = Owner
        Dim l_sName As String = EntityList.QualifyListName("Menus")
        Dim l_menus As AppMenuLookup = New AppMenuLookup(l_om, l_sName, CInt(GetRawValue("app_id")))
        Me.SetMenus(l_menus)
        GetMenus.Load()

        'Load groups collections
        Me.SetMenusByNamespace(New Collection)
        Me.SetMenusById(New Collection)
        Dim dt As AppMenuEntity
        Dim l_ie As MenuContract
        For Each dt In Me.GetMenus
            l_ie = dt.GetRecord
            ' The last two arguments are Collection.Add's before and after positions, so items are
            ' simply appended.
            GetMenusByNamespace.Add(l_ie, l_ie.GetRawValue("menu_ns").ToString, Nothing, Nothing)
            GetMenusById.Add(l_ie, l_ie.GetRawValue("menu_id").ToString, Nothing, Nothing)
        Next
        If GetMenus.Count = 0 Then
            Throw New Exception("No menus have been configured for application " & GetSourceTag())
        End If

    End Sub

    ''' <summary>
    ''' A missing string key makes the Collection indexer throw ArgumentException, which is turned
    ''' into MissingMenuException.
    ''' </summary>
    Public Function FindMenuByNamespace(ByVal a As String) As MenuContract
        Try
            Return Me.GetMenusByNamespace()(a)
        Catch ex As System.ArgumentException
            Throw New MissingMenuException(a, ToString)
        End Try
    End Function

    Public Function FindMenuById(ByVal a As Integer) As MenuContract
        Try
            ' The id must be converted to a string. An Integer index would pick a 1-based position
            ' rather than the key, so FindMenuById(3) would return the third menu added.
            Return Me.GetMenusById()(a.ToString)
        Catch ex As System.ArgumentException
            Throw New MissingMenuException(a.ToString, Me.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Scans the namespace index for the record whose "menu_id" equals this row's "main_menu_id".
    ''' Equals compares boxed values, so the two must have the same type. Returns Nothing when no
    ''' menu matches.
    ''' </summary>
    Public Function GetMainMenu() As MenuContract
        Dim l_ie As MenuContract
        Dim l_ieMain As MenuContract = Nothing

        If _cachedMenu Is Nothing Then
            For Each l_ie In Me.GetMenusByNamespace
                If l_ie.GetRawValue("menu_id").Equals(Me.GetRawValue("main_menu_id")) Then
                    l_ieMain = l_ie
                    Exit For
                End If
            Next
        Else
            l_ieMain = _cachedMenu
        End If

        Return l_ieMain
    End Function

#End Region

#End Region

#Region " Overriden Methods "

    Protected Overloads Overrides Function GetItemName() As String
        Return "app_application"
    End Function

    Public Function GetTitle() As String
        Return GetText("app_title")
    End Function

    Public Overloads Overrides Function GetSourceTag() As String
        Return GetText("app_descr")
    End Function

    ''' <summary>
    ''' Identifies the record by the single key column "app_id".
    ''' </summary>
    Public Overloads Overrides Function GetPathParts() As String()
        Dim l_as(0) As String
        l_as(0) = "app_id"
        Return l_as
    End Function

    Public Overloads Overrides Function GetPathSegments() As String()
        ' An upper bound of -1 creates an empty array, so there are no path segments.
        Dim l_as(-1) As String

        Return l_as

    End Function

    ''' <summary>
    ''' Any of the three menu names clears all three flags and then calls LoadMenus once. This keeps
    ''' the lookup and both indexes built from the same load.
    ''' </summary>
    Public Overloads Overrides Sub OnFlagProcessed(ByVal a As String)

        Select Case a
            Case EntityList.QualifyListName("Groups")
                LoadGroups()
            Case EntityList.QualifyListName("Menus"), EntityList.QualifyListName("MenusByNS"), EntityList.QualifyListName("MenusByID")
                UnflagName(EntityList.QualifyListName("Menus"))
                UnflagName(EntityList.QualifyListName("MenusByNS"))
                UnflagName(EntityList.QualifyListName("MenusByID"))
                LoadMenus()
        End Select

    End Sub

#Region " * How to define a child relationship"

    Public Function GetMenus() As AppMenuLookup
        Return GetItemValue(EntityList.QualifyListName("Menus"))
    End Function

    Public Sub SetMenus(ByVal a As AppMenuLookup)
        SetItemValue(EntityList.QualifyListName("Menus"), a)
    End Sub

    Public Function GetMenusByNamespace() As Collection
        Return GetItemValue(EntityList.QualifyListName("MenusByNS"))
    End Function

    Public Sub SetMenusByNamespace(ByVal a As Collection)
        SetItemValue(EntityList.QualifyListName("MenusByNS"), a)
    End Sub

    Public Function GetMenusById() As Collection
        Return GetItemValue(EntityList.QualifyListName("MenusByID"))
    End Function

    Public Sub SetMenusById(ByVal a As Collection)
        SetItemValue(EntityList.QualifyListName("MenusByID"), a)
    End Sub

#End Region

    ''' <summary>
    ''' Only the "activation" field gets a special type, "DMPropertyBinary". Every other field gets
    ''' an empty string.
    ''' </summary>
    Public Overloads Overrides Function MapFieldType(ByVal a As String) As String

        Select Case a
            Case Me.GetQualifiedName("activation")
                Return "DMPropertyBinary"
            Case Else
                Return ""
        End Select

    End Function

#End Region

#Region "Configuration settings"
    ''' <summary>
    ''' A single SettingSource is added first and shared by the licence and feature settings, both
    ''' keyed by this row's "app_code". Subclasses can override the method to register other
    ''' settings.
    ''' </summary>
    Protected Overridable Function BuildConfigSettings() As Collection
        Dim lx As New Collection
        Dim ly As New SettingSource
        lx.Add(ly)
        lx.Add(New ProductLicenceSetting(ly, GetText("app_code")))
        lx.Add(New DatabaseSettings)
        lx.Add(New FeatureSettings(ly, GetText("app_code")))
        Return lx
    End Function

    ''' <summary>
    ''' Settings have to be registered before loadFromXml, so that the XML values fill them.
    ''' _features is assigned only when a "FEATURELIST" setting exists.
    ''' </summary>
    Private Sub LoadConfiguration()

        _configController = New priritra.Framework.ConfigurationManager.ConfigController(_appCode)

        For Each xset As priritra.Framework.ConfigurationManager.ConfigSetting In BuildConfigSettings()
            _configController.addSetting(xset)
        Next
        _configController.loadFromXml()

        'create feature list object 
        If _configController.hasSetting("FEATURELIST") Then
            _features = CType(_configController.getSetting("FEATURELIST"), FeatureSettings)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when there are no features or the key is absent. Otherwise the result comes
    ''' from the feature's authorise call.
    ''' </summary>
    Public Overridable Function HasFeature(ByVal Key As String) As Boolean
        Dim res As Boolean = False
        If Me._features Is Nothing Then

        Else
            If _features.ContainsFeature(Key) Then

                Dim cl As XmlConfigSetting = _features.FindFeature(Key)
                res = cl.authorise()

            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Returns an empty string when there are no features or no entry matches the key.
    ''' </summary>
    Public Overridable Function GetFeatureValue(ByVal Key As String) As String
        Dim cl As XmlConfigSetting
        Dim res As String = ""
        If Me._features Is Nothing Then

        Else
            cl = _features.FindFeature(Key)
            If cl Is Nothing Then

            Else
                res = cl.Value
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Works like GetFeatureValue but returns the entry's Key instead of its Value.
    ''' </summary>
    Public Overridable Function GetFeatureKey(ByVal Key As String) As String
        Dim cl As XmlConfigSetting
        Dim res As String = ""
        If Me._features Is Nothing Then

        Else
            cl = _features.FindFeature(Key)
            If cl Is Nothing Then

            Else
                res = cl.Key
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' The "PRODUCTLICENCE" setting's authorisation controller is cast to LicenseKey for the
    ''' validity checks in GetFromSession.
    ''' </summary>
    Public Function GetLicenceController() As LicenseKey
        Return CType(Me._configController.getSetting("PRODUCTLICENCE").getAuthorisationController(), LicenseKey)
    End Function

    ''' <summary>
    ''' Reads the session entry "app" &amp; s. Returns Nothing when the entry is missing or not an
    ''' AccessRules, or when its licence is invalid, expiring soon or expired. Or evaluates all
    ''' three checks every time.
    ''' </summary>
    Public Shared Function GetFromSession(ByVal s As String, ByVal b As System.Web.HttpApplicationState, ByVal c As System.Web.SessionState.HttpSessionState) As AccessRules

        Dim ln_output As AccessRules = Nothing

        Dim lx As Object = c("app" & s)
        If TypeOf lx Is AccessRules Then
            ln_output = lx
            Dim lg As LicenseKey = ln_output.GetLicenceController
            If lg.IsValid = False Or lg.IsExpiringSoon = True Or lg.IsExpired = True Then
                ln_output = Nothing
            End If
        End If
        Return ln_output

    End Function

    ''' <summary>
    ''' Uses the same "app" &amp; s key that GetFromSession reads.
    ''' </summary>
    Public Shared Sub StoreInSession(ByVal s As String, ByVal lo As AccessRules, ByVal b As System.Web.HttpApplicationState, ByVal c As System.Web.SessionState.HttpSessionState)

        c("app" & s) = lo

    End Sub

    ''' <summary>
    ''' Keeps installed culture names whose first two letters are "en" in any case. For example,
    ''' "en-GB" is kept and "fr-FR" is not.
    ''' </summary>
    Public Overridable Function GetEnglishCultures() As String()

        Dim l_ci As System.Globalization.CultureInfo
        Dim l_sFunc As New List(Of String)
        For Each l_ci In System.Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.InstalledWin32Cultures)
            If Left(l_ci.Name, 2).ToLower = "en" Then
                l_sFunc.Add(l_ci.Name)
            End If
        Next
        Return l_sFunc.ToArray

    End Function

    ''' <summary>
    ''' Enterprise edition always returns True. Otherwise it counts the "AppUALS" records and
    ''' compares them with a limit that defaults to 1, or comes from a numeric "UALS" feature value.
    ''' With "UALS" = "5", 3 records give True and 6 give False.
    ''' </summary>
    Public Function IsUserLimitReached() As Boolean

        If IsNotEnterpriseEdition() Then

            Dim plx As New AppUserAccess(Owner, EntityList.QualifyListName("AppUALS"), Me)
            plx._isDeferred = True
            plx.Load()
            Dim al As Integer
            al = plx.Count

            Dim ln_UserCount As Integer = 1
            If Me.HasFeature("UALS") Then
                Dim ls As String = GetFeatureValue("UALS")
                If IsNumeric(ls) Then
                    ln_UserCount = CType(ls, Int32)
                End If
            End If


            Return al <= ln_UserCount
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Enterprise edition always returns True. Otherwise the answer is cached on the user record as
    ''' "Y" or "N" under a hashed key built from this row's "app_id". The first call queries
    ''' "AppUsers" for this user, and only exactly one row counts as linked, so zero or two rows
    ''' both give False.
    ''' </summary>
    Public Function CheckUserAccess(ByVal prc As UserRecord2) As Boolean
        If Me.IsNotEnterpriseEdition Then
            Dim s As String = QualifyWithHash("dummy", "AppAccess" & CStr(Me.GetRawValue("app_id")))
            If prc.HasValue(s) Then
                Return CStr(prc.GetItemValue(s).ToString) = "Y"

            Else
                Dim l_proc As New AppUserAccess(Owner, EntityList.QualifyListName("AppUsers"), Me)

                l_proc.FilterByUserRecord(prc)
                l_proc.Load()
                If l_proc.Count = 1 Then
                    prc.SetItemValue(s, "Y")
                    Return True 'user is linked to application
                Else
                    prc.SetItemValue(s, "N")
                    Return False 'user is not linked to application
                End If
            End If


        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Removes the cached access flag, so the next CheckUserAccess queries the database again.
    ''' </summary>
    Public Sub RemoveUserAccess(ByVal prc As UserRecord2)
        prc.RemoveChild(QualifyWithHash("dummy", "AppAccess" & CStr(Me.GetRawValue("app_id"))))
    End Sub


#End Region


End Class
