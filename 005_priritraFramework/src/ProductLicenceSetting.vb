' Configuration setting named PRODUCTLICENCE. Setting Key creates a LicenseKey for the stored
' setting name and installs it as the AuthorisationController.
Imports priritra.Framework.ConfigurationManager

Friend NotInheritable Class ProductLicenceSetting
	Inherits ConfigSetting

	Protected _settingName As String
	Protected _licenceValue As SettingSource

	Public Sub New(ByVal pobjParameterGroup As SettingSource, ByVal pstrSetting As String)

		MyBase.New(True)

		_licenceValue = pobjParameterGroup
		_settingName = pstrSetting


	End Sub

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "PRODUCTLICENCE"
		End Get
	End Property

	Public Overrides Function getNewConfigKey() As ConfigKey
		Return New LicenseKey(_settingName)
	End Function

	Public Overrides Property Key() As String
		Get
			Return MyBase.Key
		End Get
		Set(ByVal Value As String)
			Me.SettingKey = Value

			Dim objKey As LicenseKey = Me.getNewConfigKey

			MyBase.AuthorisationController = objKey
			' The licence data from the SettingSource is loaded before the key's string value is
			' set.
			objKey.SetLicenseData(Me._licenceValue.Value)

			objKey.StringValue = Value

		End Set
	End Property
End Class
