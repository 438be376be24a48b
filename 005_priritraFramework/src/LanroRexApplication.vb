' Sets up access rules for application code CEG3 and supplies its settings, database list and
' search switch. BuildConfigSettings returns the settings in a fixed order, with one SettingSource
' instance shared by the licence and feature settings. LoadDatabases is shared and needs no
' instance: it loads a controller holding only DatabaseSettings from XML and returns the
' connection settings of each tag marked for processing.
Imports priritra.Framework.ConfigurationManager

Imports System.Configuration

Friend NotInheritable Class LanroRexApplication
	Inherits AccessRules

	Public Sub New(ByVal a As String)

		MyBase.New("CEG3", a, "http://www.vendor.example/ns/vendorapp", New AppVersionInfo)

	End Sub

	Protected Overrides Function BuildConfigSettings() As Microsoft.VisualBasic.Collection
		Dim uiLifeCycleSet1 As ClientNameSetting
		Dim wsFacade1 As SettingSource
		Dim PhaseControllerCollection As Microsoft.VisualBasic.Collection

		PhaseControllerCollection = New Microsoft.VisualBasic.Collection

		wsFacade1 = New SettingSource()

		PhaseControllerCollection.Add(wsFacade1)

		uiLifeCycleSet1 = New ClientNameSetting
		PhaseControllerCollection.Add(uiLifeCycleSet1)

		PhaseControllerCollection.Add(New ProductLicenceSetting(wsFacade1, "CEG3"))
		PhaseControllerCollection.Add(New DatabaseSettings)
		PhaseControllerCollection.Add(New FeatureSettings(wsFacade1, "CEG3"))
		PhaseControllerCollection.Add(New DbChoiceSetting)
		PhaseControllerCollection.Add(New StartupActionSetting)
		Return PhaseControllerCollection
	End Function

	Public Shared Function LoadDatabases() As DbConnectionSettings()
		Dim trc As ConfigController = New ConfigController("CEG3")

		trc.addSetting(New DatabaseSettings)

		trc.loadFromXml()

		Dim ret As New List(Of DbConnectionSettings)
		For Each tagKey As String In trc.GetDatabasesTagsForProcessing()
			ret.Add(trc.GetDatabaseTag(tagKey))
		Next
		Return ret.ToArray

	End Function

	Public Function IsAvailable() As Boolean

		Return True

	End Function

	Public Function IsFullTextSearchEnabled() As Boolean
		' Both conditions are always evaluated because And does not short-circuit; a missing
		' FullTextSearch key compares as an empty string and gives False.
		Return Me.Owner.Provider = DbConnectionSettings.ProviderKind.SqlServer And System.Configuration.ConfigurationManager.AppSettings("FullTextSearch") = "Y"
	End Function

End Class
