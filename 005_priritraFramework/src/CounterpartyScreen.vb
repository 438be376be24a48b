''' <summary>
''' Maintains a counterparty record. InitializeScreen adds fields bound to the record's columns in
''' display order. In the enterprise edition it also adds a Business Unit selector, whose options
''' come from a list filtered by session options and security scope. The lock path used to pick the
''' valid lists depends on the screen's mode. Detail actions do nothing. Outside the enterprise
''' edition, loading sets bus_unit_id to 7, so the record still gets a value even though no business
''' unit field is shown.
''' </summary>
Friend NotInheritable Class CounterpartyScreen

	Inherits EditScreen

	Public Sub New _
		( _
			ByVal counterparty As CounterpartyEntity, _
			ByVal sessionContext As SessionContext, _
			ByVal parent As ScreenBase, _
			ByVal mode As ScreenMode _
		)

		MyBase.New(counterparty, sessionContext, parent, mode)

	End Sub

	Public Overrides Function GetScreenTitle() As String
		Return "Counterparty Maintenance Screen"
	End Function

	Public Overrides Sub InitializeScreen()
		AddField(New ContractValueCell("ID#", Record.GetQualifiedName("organisation_id"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("Name", Record.GetQualifiedName("name"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("Also Known As", Record.GetQualifiedName("aka"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("Phone", Record.GetQualifiedName("phone"), Record, True, 20, Session, Me))
		AddField(New TextFieldControl("Fax", Record.GetQualifiedName("fax"), Record, True, 20, Session, Me))
		AddField(New TextFieldControl("Website", Record.GetQualifiedName("www"), Record, True, 100, Session, Me))
		AddField(New TextFieldControl("Address", Record.GetQualifiedName("address1"), Record, True, 50, Session, Me))
		' The empty labels make address2 to address4 read as continuation lines under Address.
		AddField(New TextFieldControl("", Record.GetQualifiedName("address2"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("", Record.GetQualifiedName("address3"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("", Record.GetQualifiedName("address4"), Record, True, 50, Session, Me))
		AddField(New TextFieldControl("Post Code", Record.GetQualifiedName("postcode"), Record, True, 20, Session, Me))
		AddField(New TextFieldControl("Country", Record.GetQualifiedName("country"), Record, True, 50, Session, Me))

		' Active and CourtesyNoteFlag are bound as checkbox-style fields with an empty second
		' caption.
		AddField(New SafetyCheckField( _
			"Active", _
			"", _
			Record.GetQualifiedName("active"), _
			Record, _
			True, _
			Session, _
			Me))

		AddField(New SafetyCheckField( _
			"Allow Courtesy Emails", _
			"", _
			Record.GetQualifiedName("CourtesyNoteFlag"), _
			Record, _
			True, _
			Session, _
			Me))

		AddField(New EditableField("Note", Record.GetQualifiedName("organisation_note"), Record, True, 0, Session, Me))
		' The business unit selector is added only for the enterprise edition. ExecuteLoad handles
		' bus_unit_id for other editions.
		If Session.Policy.IsEnterpriseEdition() Then

			Dim l_bus_unit_list As BusUnitList
			Dim l_xsheet_location As String

			' Picks the locks sub-path of this screen's definition that matches the mode. For
			' example, Edit mode gives the definition's namespaced name followed by /locks/Edit.
			' Any other mode passes an empty location to GetValidLists.
			Select Case Me.DefaultMode
				Case ScreenMode.CreateNew
					l_xsheet_location = Definition.GetNamespacedName() & "/locks/Add"
				Case ScreenMode.DisplayOnly
					l_xsheet_location = Definition.GetNamespacedName() & "/locks/View"
				Case ScreenMode.Edit
					l_xsheet_location = Definition.GetNamespacedName() & "/locks/Edit"
				Case Else
					l_xsheet_location = ""
			End Select

			'add RestrictedBusUnitList list
			l_bus_unit_list = New BusUnitList(Session.GetCurrentConnection(), _
								EntityList.QualifyListName("RestrictedBusUnitList"), _
								Session.Options.GetValidLists(l_xsheet_location, ""), _
								SecurityGroup.GroupScope.All)

			' The limiting expression and the default-group exclusion are added before Load, so
			' the query runs with both restrictions applied.
			l_bus_unit_list.AddLimitingExpression(Session.Options, True)
			l_bus_unit_list.ExcludeDefaultGroup()
			l_bus_unit_list.Load()

			AddField(New SelectionField("Business Unit", Record.GetQualifiedName("bus_unit_id"), _
				Record, True, l_bus_unit_list, Session, Me))

		End If


	End Sub

	''' <summary>
	''' Has an empty body, so detail requests cause no action on this screen.
	''' </summary>
	Protected Overrides Sub ProcessDetailAction(ByVal Request As System.Web.HttpRequest, ByVal PrimarySearch As String, ByVal PrimaryClass As String, ByVal PrimaryDescriptor As String)
	End Sub

	Protected Overrides Sub ExecuteLoad(ByVal persister As DataPersister, ByVal justClosed As Boolean)

		' Without the enterprise edition there is no Business Unit field, so each load sets
		' bus_unit_id to the fixed value. In the enterprise edition the value comes from the
		' record or the selector.
		If Not Session.Policy.IsEnterpriseEdition() Then
			Record.SetValue("bus_unit_id", 7)
		End If

	End Sub

End Class
