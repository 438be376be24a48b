' Keeps the setup assistant's product configuration in module-level state. LoadConfig builds a
' ConfigController for ProductCode on first use, registers one ConfigSetting per entry in
' configOptions, and reads the XML. It then unpacks the feature list into ualInfo and the database
' list into dbConnectionString. Every property calls LoadConfig first, so the first access of any
' of them triggers the read. SaveConfig packs ualInfo and dbConnectionString back into their
' settings, writes the XML and drops the controller, so the next access reloads from the file.
Imports priritra.Framework.ConfigurationManager
Imports priritra.Framework

Module ConfigTools
    Private configControl As ConfigController
    Private confClientCode As ConfigSetting
    Private confClientName As ConfigSetting
    Private confProductLicence As ConfigSetting
    Private confDatabase As ConfigSetting
    Private confFeatureList As ConfigSetting
    Private confDatabaseServerChoice As ConfigSetting
    Private confStartupAction As ConfigSetting
    Private ualInfo As ConfigurationUtilityFeatureInfo
    Private dbConnectionString As String

    Friend FeatureCode_UALS As String = "UALS"
    Friend UALFeatureValue_5 As String = "5"
    Friend UALFeatureValue_10 As String = "10"
    Friend UALFeatureValue_15 As String = "15"
    Friend UALFeatureValue_20 As String = "20"
    Friend UALFeatureValue_Enterprise As String = "ENTERPRISE"

    Friend ProductCode As String = "CEG3"
    ''' <summary>
    ''' The order matters: CLIENTCODE must come before PRODUCTLICENCE and FEATURELIST, because
    ''' getNewSettingFromOption passes confClientCode to the settings it creates for those two.
    ''' </summary>
    Private configOptions() As String = {"CLIENTCODE", "CLIENTNAME", "PRODUCTLICENCE", "DATABASE", "FEATURELIST", "DBCHOICE", "STARTUPACTION"}

#Region "Properties"
    Private _ualKey As String = Nothing

    Public Property ClientCode() As String
        Get
            LoadConfig()
            Return confClientCode.Value
        End Get
        Set(ByVal value As String)
            LoadConfig()
            confClientCode.Value = value
        End Set
    End Property

    Public Property ClientName() As String
        Get
            LoadConfig()
            Return confClientName.Value
        End Get
        Set(ByVal value As String)
            LoadConfig()
            confClientName.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The licence is held in the setting's Key, not its Value.
    ''' </summary>
    Public Property LicenceKey() As String
        Get
            LoadConfig()
            Return confProductLicence.Key
        End Get
        Set(ByVal value As String)
            LoadConfig()
            confProductLicence.Key = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the loaded feature list had no UALS entry; setting a key creates that
    ''' entry, which SaveConfig then writes.
    ''' </summary>
    Public Property UalKey() As String
        Get
            LoadConfig()
            If ualInfo Is Nothing Then Return Nothing
            Return ualInfo.Key
        End Get
        Set(ByVal value As String)
            LoadConfig()
            If ualInfo Is Nothing Then ualInfo = New ConfigurationUtilityFeatureInfo() With {.Code = FeatureCode_UALS}
            ualInfo.Key = value
        End Set
    End Property

    Friend Enum UalTypes
        None
        FiveUser
        TenUser
        FifteenUser
        TwentyUser
        Enterprise
    End Enum

    ''' <summary>
    ''' Maps the stored UALS value by exact string match, e.g. "10" gives TenUser, while any
    ''' unlisted value such as "05" or an empty string falls to None.
    ''' </summary>
    Public Property UalType() As UalTypes
        Get
            LoadConfig()
            If ualInfo Is Nothing Then Return UalTypes.None

            Select Case ualInfo.Value
                Case UALFeatureValue_5
                    Return UalTypes.FiveUser

                Case UALFeatureValue_10
                    Return UalTypes.TenUser

                Case UALFeatureValue_15
                    Return UalTypes.FifteenUser

                Case UALFeatureValue_20
                    Return UalTypes.TwentyUser

                Case UALFeatureValue_Enterprise
                    Return UalTypes.Enterprise

                Case Else
                    Return UalTypes.None
            End Select
        End Get
        Set(ByVal value As UalTypes)
            LoadConfig()

            If ualInfo Is Nothing Then ualInfo = New ConfigurationUtilityFeatureInfo() With {.Code = FeatureCode_UALS}

            Select Case value
                Case UalTypes.None
                    ' An empty value reads back as None through the getter's Case Else.
                    ualInfo.Value = ""

                Case UalTypes.FiveUser
                    ualInfo.Value = UALFeatureValue_5

                Case UalTypes.TenUser
                    ualInfo.Value = UALFeatureValue_10

                Case UalTypes.FifteenUser
                    ualInfo.Value = UALFeatureValue_15

                Case UalTypes.TwentyUser
                    ualInfo.Value = UALFeatureValue_20

                Case UalTypes.Enterprise
                    ualInfo.Value = UALFeatureValue_Enterprise
            End Select
        End Set
    End Property

    Public Enum DatabaseServerChoiceType
        Unknown
        SqlServer
        MsAccess
    End Enum

    Public Property DatabaseServerChoice() As DatabaseServerChoiceType
        Get
            LoadConfig()
            If confDatabaseServerChoice Is Nothing Then Return DatabaseServerChoiceType.Unknown

            ' Only "S" and "A" are recognised; the "U" written for Unknown, or any other text,
            ' reads back as Unknown.
            If confDatabaseServerChoice.Value = "S" Then Return DatabaseServerChoiceType.SqlServer

            If confDatabaseServerChoice.Value = "A" Then Return DatabaseServerChoiceType.MsAccess

            Return DatabaseServerChoiceType.Unknown
        End Get
        Set(ByVal value As DatabaseServerChoiceType)
            LoadConfig()
            Select Case value
                Case DatabaseServerChoiceType.MsAccess
                    confDatabaseServerChoice.Value = "A"

                Case DatabaseServerChoiceType.SqlServer
                    confDatabaseServerChoice.Value = "S"

                Case Else
                    confDatabaseServerChoice.Value = "U"
            End Select

            ' Unlike the ClientCode, ClientName, LicenceKey, UalKey and UalType setters, this one
            ' persists at once, and earlier changes held in ualInfo are written with it.
            SaveConfig()
        End Set
    End Property

    Public Property StartupIndex() As Integer?
        Get
            LoadConfig()
            If confStartupAction Is Nothing Then Return Nothing

            ' "NONE", written when the index is cleared, fails IsNumeric and so reads back as
            ' Nothing.
            If IsNumeric(confStartupAction.Value) Then Return CType(confStartupAction.Value, Integer?)

            Return Nothing
        End Get
        Set(ByVal val As Integer?)
            LoadConfig()
            If val Is Nothing Then
                confStartupAction.Value = "NONE"
            Else
                confStartupAction.Value = val.ToString()
            End If

            SaveConfig()
        End Set
    End Property

    Public Property DatabaseConnectionString() As String
        Get
            LoadConfig()
            ' Empty string rather than Nothing when no DEFAULT row was loaded.
            If dbConnectionString Is Nothing Then Return ""
            Return dbConnectionString
        End Get
        Set(ByVal val As String)
            LoadConfig()
            dbConnectionString = val
            SaveConfig()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Does its work only while configControl is Nothing, i.e. on first use and after each
    ''' SaveConfig; otherwise the in-memory values are kept as they are.
    ''' </summary>
    Private Sub LoadConfig()

        If configControl Is Nothing Then
            configControl = New ConfigController(ProductCode)
            For Each opt In configOptions
                configControl.addSetting(getNewSettingFromOption(opt))
            Next

            configControl.loadFromXml()
            ' Reset before scanning so a file with no UALS row leaves ualInfo Nothing; if several
            ' UALS rows exist, the last one wins.
            ualInfo = Nothing
            ' Each entry is read as code, key and value in positions 0 to 2.
            For Each arr In confFeatureList.GetSpecialInfo
                Dim thisFeature As New ConfigurationUtilityFeatureInfo
                thisFeature.Code = arr(0)
                thisFeature.Key = arr(1)
                thisFeature.Value = arr(2)
                Select Case thisFeature.Code
                    Case FeatureCode_UALS
                        ualInfo = thisFeature
                End Select
            Next

            dbConnectionString = ""
            For Each arr In confDatabase.GetSpecialInfo
                ' The tag match ignores case, so "default" also counts; the last matching row
                ' supplies the string.
                If arr(0).ToUpper = "DEFAULT" Then dbConnectionString = arr(2)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Does nothing if the configuration was never loaded. It writes at most one feature row, for
    ''' UALS, with the client and product code ahead of its code, key and value, and always one
    ''' DEFAULT database row, with an empty string when none is set.
    ''' </summary>
    Friend Sub SaveConfig()
        If Not (configControl Is Nothing) Then
            confFeatureList.Clear()
            If Not (ualInfo Is Nothing) Then
                ' ClientCode reads from the still-open controller here, since configControl is
                ' cleared only after the write.
                confFeatureList.AddItem(New String() {ClientCode, ProductCode, ualInfo.Code, ualInfo.Key, ualInfo.Value})
            End If

            confDatabase.Clear()
            If dbConnectionString Is Nothing Then dbConnectionString = ""
            confDatabase.AddItem(New String() {"DEFAULT", "Default Database Connection", dbConnectionString})

            configControl.saveToXmlFile()
            ' Clearing the controller makes the next property access reload from the saved file.
            configControl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Also stores each setting in its matching field as a side effect; an unknown option returns
    ''' Nothing and sets no field.
    ''' </summary>
    Private Function getNewSettingFromOption(ByVal oneActivationOpt As String) As ConfigSetting
        Select Case oneActivationOpt
            Case "CLIENTCODE"
                confClientCode = LicenceService.FindConfigSetting("ClientCode")
                Return confClientCode

            Case "CLIENTNAME"
                confClientName = LicenceService.FindConfigSetting("ClientName")
                Return confClientName

            Case "PRODUCTLICENCE"
                confProductLicence = LicenceService.CreateLicenceSetting(confClientCode, ProductCode)
                Return confProductLicence

            Case "DATABASE"
                confDatabase = LicenceService.FindConfigSetting("Database")
                Return confDatabase

            Case "FEATURELIST"
                confFeatureList = LicenceService.CreateProductKeySetting(confClientCode, ProductCode)
                Return confFeatureList

            Case "DBCHOICE"
                confDatabaseServerChoice = LicenceService.FindConfigSetting("DBCHOICE")
                Return confDatabaseServerChoice

            Case "STARTUPACTION"
                confStartupAction = LicenceService.FindConfigSetting("STARTUPACTION")
                Return confStartupAction

            Case Else
                Return Nothing
        End Select
    End Function

    Public Function GetSummaryInfo() As String
        Dim msg As String = ""
        ' Arguments evaluate left to right, so the ClientCode getter loads the configuration
        ' before UalValue, which reads ualInfo without loading, is evaluated; msg receives the
        ' text produced by CheckLicence.
        LicenceService.CheckLicence(ClientCode, ProductCode, LicenceKey, UalKey, UalValue, msg)
        Return msg
    End Function

    Public Function IsLicenceValid() As Boolean
        Dim msg As String = ""
        Return LicenceService.CheckLicence(ClientCode, ProductCode, LicenceKey, UalKey, UalValue, msg)
    End Function

    ''' <summary>
    ''' A numeric user count parses directly, e.g. "20" gives 20, while "ENTERPRISE" or an empty
    ''' value gives Nothing.
    ''' </summary>
    Friend ReadOnly Property NumUsersLicenced() As Integer?
        Get
            Dim n As Integer
            If Integer.TryParse(UalValue, n) Then
                Return CType(n, Integer?)
            Else
                Return CType(Nothing, Integer?)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the cached ualInfo without calling LoadConfig, returning an empty string when there is
    ''' no UALS feature.
    ''' </summary>
    Private Function UalValue() As String
        Dim v As String = ""
        If Not ualInfo Is Nothing Then v = ualInfo.Value
        Return v
    End Function

End Module

Class ConfigurationUtilityDbInfo
    Public Tag As String
    Public Description As String
    Public ConnectionString As String
End Class

Class ConfigurationUtilityFeatureInfo
    Public Code As String
    Public Key As String
    Public Value As String
End Class
