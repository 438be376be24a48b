' Maintains user access licences and defines a contact list used in queries. UserLicenceScreen
' loads data lazily on first render. Active users become the choices, and the licensed users,
' minus inactive ones, become the selection. The licence limit comes from the UALS feature.
' AddScreenContent renders buttons, save messages, help text and a check-list picker according to
' Mode. ProcessEvent handles save, return and edit. SaveLicences persists ScreenFields and the
' licensed list. On success it switches to View and clears UserLicenceList, which forces the next
' render to reload. ContactTable lists co_contact rows as ContactRecord objects, and its Filter
' methods add conditions to the query before loading.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Partial Friend NotInheritable Class UserLicenceScreen
	Inherits ScreenBase

	''' <summary>
	''' Messages from the most recent save. Every event resets this to Nothing, so the message row
	''' only appears on the render right after a save.
	''' </summary>
	Protected SaveResults As ItemCollection
	Protected ScreenFields As ObjectDefinition
	Protected UsersTableName As String = EntityList.QualifyListName("Users")
	Protected UserLicenceList As SecUserList
	Protected LicencedUserList As AppUserAccess
	Protected HasLicenceLimit As Boolean = False
	Protected LicenceLimit As Integer = 1
	''' <summary>
	''' Edit shows a Save button and an editable picker. View shows an Edit button and a read-only
	''' picker.
	''' </summary>
	Protected Mode As LicenceScreenMode = LicenceScreenMode.Edit
	Protected UserAccessPicker As CheckListField
	''' <summary>
	''' Licensed entries whose access record is not active. They are dropped from LicencedUserList,
	''' so a save removes them, and in Edit mode they are listed on screen.
	''' </summary>
	Protected InactiveUsers As Collection

	Public Sub New(ByVal pParent As ScreenBase, ByVal pSession As SessionContext)
		MyBase.New(pParent, pSession)
	End Sub

	Private Sub LoadLicenceData()
		' Holds the user limit, both help texts and the licensed list. It carries the
		' LicenceLimitValidator and is the entry handed to the persister on save.
		ScreenFields = New ObjectDefinition(Session.GetCurrentConnection(), "dummy")
		ScreenFields.State = RecordState.Unchanged
		ScreenFields.AddListEntry(New LicenceLimitValidator(ScreenFields))

		UserLicenceList = New SecUserList(Session.GetCurrentConnection(), UsersTableName)
		' Only active users are offered as choices in the picker.
		UserLicenceList.FilterActiveUsers()
		UserLicenceList.Load()

		LicencedUserList = New AppUserAccess(Session.GetCurrentConnection(), EntityList.QualifyListName("LicencedUsers"), Session.Policy)
		LicencedUserList.Load()

		InactiveUsers = New Collection()
		Dim accessEntry As UserAccessTable
		Dim userAccess As UserAccess
		' Inactive entries are gathered first and removed in a second loop, so LicencedUserList is
		' not changed while it is being enumerated.
		For Each userAccess In LicencedUserList
			accessEntry = CType(userAccess.GetRecord(), UserAccessTable)
			If Not accessEntry.IsActive() Then
				InactiveUsers.Add(userAccess)
			End If
		Next
		For Each userAccess In InactiveUsers
			LicencedUserList.RemoveByKey(userAccess.GetKeyValue())
		Next

		' When HasFeature("UALS") is false, HasLicenceLimit stays False and LicenceLimit keeps its
		' default of 1.
		If Session.Policy.HasFeature("UALS") Then
			Dim licenceSetting As String = Session.Policy.GetFeatureValue("UALS")
			' "25" gives a limit of 25, and "enterprise" in any letter case gives
			' Integer.MaxValue. Any other text clears HasLicenceLimit and leaves LicenceLimit at
			' its current value.
			If IsNumeric(licenceSetting) Then
				LicenceLimit = CInt(licenceSetting)
				HasLicenceLimit = True
			ElseIf licenceSetting.ToUpper() = "ENTERPRISE" Then
				LicenceLimit = Integer.MaxValue
				HasLicenceLimit = True
			Else
				HasLicenceLimit = False
			End If
		End If
		ScreenFields.SetValue("userlimit", LicenceLimit)
	End Sub

	Public Overrides Function GetScreenTitle() As String
		Return "User Access Licence Maintenance Screen"
	End Function

	Protected Overrides Sub AddScreenContent(ByVal pContainer As WebControl)
		Dim cell As TableCell
		Dim row As TableRow
		Dim layout As New Table()
		pContainer.Controls.Add(layout)

		' UserLicenceList is Nothing on the first render and again after a successful save, so in
		' both cases the data is reloaded.
		If UserLicenceList Is Nothing Then
			LoadLicenceData()
		End If

		' When IsNotEnterpriseEdition() is false, only the Enterprise message is shown, with no buttons and no user
		' picker.
		If Session.Policy.IsNotEnterpriseEdition() Then
			row = New TableRow()
			layout.Rows.Add(row)
			cell = New TableCell()
			row.Cells.Add(cell)

			Dim buttonCell As TableCell
			Dim buttonRow As TableRow
			Dim buttonTable As New Table()
			cell.Controls.Add(buttonTable)
			buttonRow = New TableRow()
			buttonTable.Rows.Add(buttonRow)

			Dim helpField As EditFieldHelpControl
			Dim saveButton As ScreenFunctionButton
			Dim editButton As ScreenFunctionButton
			' Only one of Save or Edit is shown. Any other Mode shows neither.
			If Mode = LicenceScreenMode.Edit Then
				saveButton = New ScreenFunctionButton("Save", "Save changes", "save", "0")
				buttonCell = New TableCell()
				buttonRow.Cells.Add(buttonCell)
				buttonCell.CssClass = "screenfunctioncell"
				buttonCell.Controls.Add(saveButton)
			ElseIf Mode = LicenceScreenMode.View Then
				editButton = New ScreenFunctionButton("Edit", "Revert to editing", "edit", "0")
				buttonCell = New TableCell()
				buttonRow.Cells.Add(buttonCell)
				buttonCell.CssClass = "screenfunctioncell"
				buttonCell.Controls.Add(editButton)
			End If

			Dim exitButton As ScreenFunctionButton
			' Exit is offered only when this screen was opened from another one.
			If IsNested() Then
				exitButton = New ScreenFunctionButton("Exit", "Return to the previous screen", "return", "0")
				buttonCell = New TableCell()
				buttonRow.Cells.Add(buttonCell)
				buttonCell.CssClass = "screenfunctioncell"
				buttonCell.Controls.Add(exitButton)
			End If

			Dim message As QueryParameters
			Dim selectHelp As EditFieldHelpControl
			Dim inactiveUser As UserAccess
			Dim inactiveNames As StringBuilder
			If SaveResults IsNot Nothing Then
				row = New TableRow()
				layout.Rows.Add(row)
				cell = New TableCell()
				row.Cells.Add(cell)
				cell.CssClass = "editscreenmessages"
				For Each message In SaveResults
					' Success replaces the cell text. Validation and Error messages add a heading
					' only if the cell is still empty, then append their key on a new line. For
					' example, two validation keys a and b give "Details could not be
					' saved<BR>a<BR>b".
					If message.Context = MessageKind.Success Then
						cell.Text = "Details Saved"
					ElseIf message.Context = MessageKind.Validation Then
						If cell.Text = "" Then
							cell.Text = "Details could not be saved"
						End If
						cell.Text &= "<BR>" & message.Key
					ElseIf message.Context = MessageKind.Error Then
						If cell.Text = "" Then
							cell.Text = "An error occurred"
						End If
						cell.Text &= "<BR>" & message.Key
					End If
				Next
			End If

			helpField = New EditFieldHelpControl("", ScreenFields.GetQualifiedName("help1"), ScreenFields, Session, Me)
			helpField.SetActive(False)
			' The help text is chosen in order: View mode first, then a known limit, otherwise the
			' fallback message.
			If Mode = LicenceScreenMode.View Then
				ScreenFields.SetValue("help1", "The following users are licenced to use " & Session.Policy.GetSourceTag())
			ElseIf HasLicenceLimit Then
				ScreenFields.SetValue("help1", "You are licenced to grant " & CStr(LicenceLimit) & " user access licences.")
			Else
				ScreenFields.SetValue("help1", "This application requires User Access Licences to be set up. This does not appear to have been done. Until the appropriate licences are set up you will be allowed to grant only 1 user access licence.")
			End If
			row = New TableRow()
			layout.Rows.Add(row)
			cell = New TableCell()
			row.Cells.Add(cell)
			helpField.StyleControl(cell)

			If Mode = LicenceScreenMode.Edit Then
				ScreenFields.SetValue("help2", "Please select the users you wish to grant the licences to.")
				selectHelp = New EditFieldHelpControl("", ScreenFields.GetQualifiedName("help2"), ScreenFields, Session, Me)
				selectHelp.SetActive(False)
				row = New TableRow()
				layout.Rows.Add(row)
				cell = New TableCell()
				row.Cells.Add(cell)
				selectHelp.StyleControl(cell)
			End If

			' The licensed list is stored in ScreenFields under its own namespace, and the picker
			' is bound to that same name, with UserLicenceList supplying the choices.
			ScreenFields.SetItemValue(LicencedUserList._xmlNamespace, LicencedUserList)
			UserAccessPicker = New CheckListField("Users Access Licences for " & Session.Policy.GetSourceTag(), LicencedUserList._xmlNamespace, ScreenFields, True, UserLicenceList, Session, Me)
			row = New TableRow()
			layout.Rows.Add(row)
			cell = New TableCell()
			row.Cells.Add(cell)
			' View renders the picker read-only, while Edit renders an editor whose posted values
			' are read on save.
			If Mode = LicenceScreenMode.View Then
				UserAccessPicker.StyleControl(cell)
			Else
				UserAccessPicker.ShowEditor(cell)
			End If

			' The inactive-user notice appears only in Edit mode, which is when saving will remove
			' them.
			If InactiveUsers.Count > 0 And Mode = LicenceScreenMode.Edit Then
				row = New TableRow()
				layout.Rows.Add(row)
				cell = New TableCell()
				row.Cells.Add(cell)
				cell.CssClass = "editfieldtitle"
				cell.Text = "The following inactive users will be removed"

				row = New TableRow()
				layout.Rows.Add(row)
				cell = New TableCell()
				row.Cells.Add(cell)
				cell.CssClass = "editnotallowedfieldvalue"
				inactiveNames = New StringBuilder(1000)
				For Each inactiveUser In InactiveUsers
					' Each name is wrapped in nobr so it stays on one line.
					inactiveNames.Append("<nobr>- " & inactiveUser.GetRecord().GetSourceTag() & "</nobr><BR>")
				Next
				cell.Text = inactiveNames.ToString()
			End If
		Else
			Dim enterpriseHelp As EditFieldHelpControl
			enterpriseHelp = New EditFieldHelpControl("", ScreenFields.GetQualifiedName("help1"), ScreenFields, Session, Me)
			enterpriseHelp.SetActive(False)
			ScreenFields.SetValue("help1", "You do not need to set up user access licences with an Enterprise licence.")
			row = New TableRow()
			layout.Rows.Add(row)
			cell = New TableCell()
			row.Cells.Add(cell)
			enterpriseHelp.StyleControl(cell)
		End If
	End Sub

	Protected Overrides Sub ProcessEvent(ByVal pRequest As HttpRequest, ByVal pResponse As HttpResponse, ByVal pEvent As String, ByVal pEventTarget As String, ByVal pEventArgument As String)
		SaveResults = Nothing
		Select Case pEvent
			Case "save"
				' The posted check-box values must be loaded into the picker from the previous
				' render before saving, or the old selection would be persisted.
				UserAccessPicker.LoadPostedValue(pRequest)
				SaveLicences()
				' This is cleared whatever SaveResults holds.
				Session.HasChanges = False
			Case "return"
				NavigateBack()
			Case "edit"
				Mode = LicenceScreenMode.Edit
		End Select
	End Sub

	Private Sub SaveLicences()
		Dim message As QueryParameters
		Dim persister As DataPersister
		persister = New DataPersister(Session.GetCurrentConnection(), True)
		persister.AddEntry(ScreenFields)
		persister.SaveAll(LicencedUserList, False)
		SaveResults = persister.SaveChanges()
		' The first success message switches to View, refreshes the policy's user access and
		' clears UserLicenceList. That makes the next AddScreenContent call LoadLicenceData again.
		For Each message In SaveResults
			If message.Context = MessageKind.Success Then
				Mode = LicenceScreenMode.View
				Session.Policy.RemoveUserAccess(Session.Options)
				UserLicenceList = Nothing
				Exit For
			End If
		Next
	End Sub

	Protected Overrides Function HasUserLicenceLimit() As Boolean
		Return False
	End Function

End Class

Friend NotInheritable Class ContactTable
	Inherits EntityList

	Public Sub New(ByVal pDatabase As DbConnectionSettings, ByVal pXmlNamespace As String)
		MyBase.New(pDatabase, pXmlNamespace, "co_contact", "contact_name", LoadMode.Normal)
	End Sub

#Region "Access Methods from Menus etc"

	''' =======================================================================
	''' <summary>
	''' Set up a parameter to indicate that we want to see all the contacts
	''' belonging to a particular organisation
	''' </summary>
	''' =======================================================================
	Public Sub FilterByOrganisation(ByVal pOrganisationID As Integer)
		' Each Filter call adds one more condition to _queryBuilder, so filters must be set before
		' the list is loaded.
		_queryBuilder.AddCondition("organisation_id", CompareOperator.Equals, New XmlFieldValue("dummy", pOrganisationID))
	End Sub

	''' =======================================================================
	''' <summary>
	''' Set up a parameter to indicate that we want to see a particular contact
	''' </summary>
	''' =======================================================================
	Public Sub FilterByContact(ByVal pContactID As Integer)
		_queryBuilder.AddCondition("contact_id", CompareOperator.Equals, New XmlFieldValue("dummy", pContactID))
	End Sub

	''' =======================================================================
	''' <summary>
	''' Set up a parameter to indicate that we want to see all the contacts
	''' that are roles on a particular contract
	''' </summary>
	''' <param name="pContractID"></param>
	''' =======================================================================
	Public Sub FilterByContractRole(ByVal pContractID As Integer, ByVal pActiveContactsOnly As Boolean)
		' When only active contacts are wanted, the EXISTS test and the active test are grouped
		' together so they are applied as one unit.
		If pActiveContactsOnly Then
			_queryBuilder.BeginGroup()
		End If

		' Matches contacts that have a cm_contract_role row for the contract, where role_ref is
		' the contact id and role_ns is the contact key namespace. Because pContractID is an
		' Integer, it is inserted as digits only, for example contract_id=42.
		_queryBuilder.AddExists("select 1 from cm_contract_role where contract_id=" & _
		pContractID.ToString() & _
		" and cm_contract_role.role_ref=co_contact.contact_id and cm_contract_role.role_ns='" & _
		DataNode.QualifyWithHash("co_contact", "contact_id") & "'")

		If pActiveContactsOnly Then
			_queryBuilder.AddCondition("active", CompareOperator.Equals, New TextProperty("dummy", "Y"))
			_queryBuilder.EndGroup()
		End If
	End Sub

	''' =======================================================================
	''' <summary>
	''' Set up a parameter to indicate that we only want to see active or
	''' inactive contacts
	''' </summary>
	''' =======================================================================
	Public Sub FilterByActive(ByVal pActiveContactsOnly As Boolean)
		Dim ACTIVEC As String
		' True selects only active contacts ('Y'), while False selects only inactive ones ('N')
		' rather than all contacts.
		If pActiveContactsOnly Then
			ACTIVEC = "Y"
		Else
			ACTIVEC = "N"
		End If
		_queryBuilder.AddCondition("active", CompareOperator.Equals, New TextProperty("dummy", ACTIVEC))
	End Sub

#End Region

#Region "Object Construction"

	''' <summary>
	''' Used when a new contact is created, whereas CreateEntity builds one from each row of a query
	''' result.
	''' </summary>
	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New ContactRecord(_database)
	End Function

	Protected Overrides Function CreateEntity(ByVal pReader As System.Data.IDataReader) As DataFieldBase
		Return New ContactRecord(_database, pReader)
	End Function

	''' <summary>
	''' The copy is built from the same database settings and namespace.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return New ContactTable(Me._database, Me._xmlNamespace)
	End Function

	''' <summary>
	''' This is the same namespace that FilterByContractRole compares with role_ns.
	''' </summary>
	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("co_contact", "contact_id")
	End Function

#End Region

End Class
