' Declares the CLIENTNAME configuration setting; it passes False to its base constructor, and each
' call to getNewConfigKey returns a new StaticConfigKey built with False.
Imports priritra.Framework.ConfigurationManager

Friend NotInheritable Class ClientNameSetting
    Inherits ConfigSetting

    Protected _clientName As String

    Sub New()
        MyBase.New(False)
    End Sub


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "CLIENTNAME"
        End Get
    End Property

    Public Overrides Function getNewConfigKey() As ConfigKey
        Return New StaticConfigKey(False)
    End Function
End Class
