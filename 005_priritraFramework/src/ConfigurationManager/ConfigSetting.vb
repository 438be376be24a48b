' Defines the base types for configuration entries. ConfigSetting stores a name, a string value
' and a key, and each subclass supplies its own ConfigKey through getNewConfigKey. Assigning Key
' or calling authorise replaces the stored ConfigKey with a new one from getNewConfigKey.
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace ConfigurationManager
Public MustInherit Class ConfigKey
    Public MustOverride Property StringValue() As String

    ''' <summary>
    ''' The base answer is true unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function Authorised() As Boolean
        Return True
    End Function
End Class

Public MustInherit Class ConfigSetting
    Protected SettingName As String
    Protected SettingValue As String
    Protected SettingKey As String
    Protected AuthorisationController As ConfigKey
    Public ValueIsXml As Boolean = False


    ''' <summary>
    ''' Without requireAuthorisation, the authorisation object stays Nothing until Key is assigned
    ''' or authorise is called.
    ''' </summary>
    Sub New(ByVal requireAuthorisation As Boolean)

        If (requireAuthorisation) Then
            AuthorisationController = New StaticConfigKey(True)
        End If

        SettingName = ""
        SettingValue = ""
        SettingKey = ""

    End Sub

    Public Overridable Property Key() As String
        Get
            Return Me.SettingKey
        End Get
        Set(ByVal value As String)
            Me.SettingKey = value
            ' A new ConfigKey is created on each assignment and given the same string, so
            ' SettingKey and the ConfigKey hold the same key.
            Me.AuthorisationController = getNewConfigKey()
            AuthorisationController.StringValue = value
        End Set
    End Property

    Public MustOverride Function getNewConfigKey() As ConfigKey

    Public Overridable Property Value() As String
        Get
            Return SettingValue
        End Get
        Set(ByVal value As String)
            SettingValue = value
        End Set
    End Property

    Public Overridable Function authorise() As Boolean
        ' Replaces the stored ConfigKey with a new one and returns that key's verdict.
        Me.AuthorisationController = getNewConfigKey()
        Return Me.AuthorisationController.Authorised()
    End Function

    Public MustOverride ReadOnly Property Name() As String

    Public Overridable Function getAuthorisationController() As ConfigKey
        Return Me.AuthorisationController
    End Function

    Public Overridable Function GetSpecialInfo() As Object
        Return Nothing
    End Function

    Public Overridable Sub Clear()
        'Do nothing
    End Sub

    Public Overridable Sub AddItem(Item As Object)
        'Do nothing
    End Sub

End Class
End Namespace
