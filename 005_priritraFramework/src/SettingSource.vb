''' <summary>
''' Configuration setting named CLIENTCODE, built with False passed to its base, whose new keys are
''' StaticConfigKey instances also created with False.
''' </summary>
Friend Class SettingSource
    Inherits priritra.Framework.ConfigurationManager.ConfigSetting

    Protected _clientCode As String

    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "CLIENTCODE"
        End Get
    End Property

    Public Overrides Function getNewConfigKey() As priritra.Framework.ConfigurationManager.ConfigKey
        Return New StaticConfigKey(False)
    End Function
End Class
