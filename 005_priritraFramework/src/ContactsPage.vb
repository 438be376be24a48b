' Lists the contacts of one chosen counterparty organisation as a picklist, with a dropdown of
' organisations and an active/inactive tick above it. Both controls are built lazily and bound to
' _filterRecord, which holds organisation_id and search_active between postbacks. PrepareTable
' renders them, and it also rebuilds the organisation list whenever the active tick changes. On
' postback, HandleAction first loads the posted values into _filterRecord. It then opens a
' ContactScreen for "select" or "view", or otherwise reloads the contacts through UpdateContacts.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class ContactsPage
    Inherits PicklistControl

#Region "Member Variables"
    ''' <summary>
    ''' Placeholder record that only carries filter values (organisation_id, search_active,
    ''' bus_unit_id); both editor controls read and write it.
    ''' </summary>
    Protected _filterRecord As DataNode = New ObjectDefinition(Session.GetCurrentConnection(), "dummy")
    Protected _counterpartyList As SelectionField
    Protected _searchPanel As SafetyCheckField
    ''' <summary>
    ''' Active flag the organisation list was last built for; it starts True to match the initial
    ''' search_active of "Y".
    ''' </summary>
    Private _showActive As Boolean = True
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Constructor for ContactsPage
    ''' </summary>
    ''' <param name="parentScreen">current screen</param>
    ''' <param name="webSession">current webSession</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentScreen As ScreenBase, _
          ByVal webSession As SessionContext)
        MyBase.New(ContainerKind.All, DataNode.QualifyName("co_contact"), parentScreen, webSession)

        ' A custom column with no field name, followed by plain field columns and two edit-link
        ' columns.
        Me.AddColumn(FieldKind2.Custom, "", "Role/Name")

        Me.AddColumn(FieldKind2.Text, "contact_email", "Email")
        Me.AddColumn(FieldKind2.Text, "active", "Active")
        Me.AddColumn(FieldKind2.Boolean, DataNode.QualifyVirtual("co_contact", "CourtesyNoteAllowed"), "Allow Courtesy Emails")
        Me.AddColumn(FieldKind2.UserEdit, "view", "View")
        Me.AddColumn(FieldKind2.UserEdit, "", "")

        ' The initial "AllContacts" table is not loaded here, and adding stays off until an
        ' organisation is chosen in UpdateContacts.
        Me._records = New ContactTable(Session.GetCurrentConnection(), EntityList.QualifyListName("AllContacts"))
        Me._allowAdd = False
    End Sub

#End Region

#Region "Overridden Methods"

    Public Overrides Function GetScreenTitle() As String
        Return "Contacts and Roles"
    End Function

    Protected Overrides Sub HandleAction(ByVal request As System.Web.HttpRequest, ByVal controlName As String, ByVal eventName As String, ByVal subControl As String)
        ' Loaded first, so search_active holds the posted tick before the organisation list is
        ' read.
        Me.CreateSearchPanel().LoadPostedValue(request)

        ' When the active tick itself posted back, the chosen organisation is dropped instead of
        ' loaded, because the list will be rebuilt for the other state. _counterpartyList is only
        ' assigned in ListOrganisations, so this relies on PrepareTable having built it on an
        ' earlier render.
        If controlName = "autopostback" And eventName = "edit_" & _filterRecord.GetQualifiedName("search_active") Then
            _filterRecord.SetValue("organisation_id", Nothing)
        Else
            Me._counterpartyList.LoadPostedValue(request)
        End If

        Select Case controlName
            Case "select"
                Dim ct As ContactScreen = Nothing

                ' "NEW" starts a blank contact pre-filled with the current organisation_id; any
                ' other event name is treated as a record key.
                If eventName = "NEW" Then
                    Dim sevDescr As New ContactPerson(Session.GetCurrentConnection())
                    sevDescr.SetValue("organisation_id", _filterRecord.GetRawValue("organisation_id"))
                    ct = New ContactScreen(sevDescr, Session, Me, ScreenMode.CreateNew)
                ElseIf _records.ContainsKey(eventName) Then
                    ct = New ContactScreen(CType(_records.GetByKey(eventName).GetRecord(), ContactPerson), Session, Me, ScreenMode.Edit)
                End If
                If ct IsNot Nothing Then
                    Session.SetTemplate(ct)
                End If

            Case "view"
                If _records.ContainsKey(eventName) Then
                    Dim ct As New ContactScreen(CType(_records.GetByKey(eventName).GetRecord(), ContactPerson), Session, Me, ScreenMode.DisplayOnly)
                    Session.SetTemplate(ct)
                End If

            Case Else
                ' Every other control, such as the autopostback from either editor, re-queries
                ' contacts for the current filter.
                UpdateContacts()
        End Select
    End Sub


    Private Sub UpdateContacts()
        ' A fresh "SelectedContacts" table is built on each call and replaces _records.
        Dim selectedContacts As New ContactTable(Session.GetCurrentConnection(), EntityList.QualifyListName("SelectedContacts"))
        ' First check if orgId is set .... if it is not, user has not selected an organisation yet so we cannot list
        ' contacts
        If Me._filterRecord.HasNamedValue("organisation_id") Then
            ' The raw organisation_id must convert with CInt; a non-numeric value would throw
            ' here.
            selectedContacts.FilterByOrganisation(CInt(Me._filterRecord.GetRawValue("organisation_id")))
            selectedContacts.Load()
            Me._allowAdd = True
        Else
            Me._allowAdd = False
        End If

        ' With no organisation, _records becomes an empty, unloaded table, so the grid shows
        ' nothing.
        Me._records = selectedContacts
    End Sub

    ''' <summary>
    ''' Create the counterparty list control.  This is a list of organisations
    ''' </summary>
    Private Function ListOrganisations() As SelectionField
        ' Any value other than "N", including empty, counts as active.
        Dim subActive As Boolean = Not (_filterRecord.GetText("search_active") = "N")

        ' Create the list with desired settings
        If Me._counterpartyList Is Nothing Or subActive <> _showActive Then

            ' Resets bus_unit_id to "*" on every rebuild of the list.
            _filterRecord.SetValue("bus_unit_id", "*")

            ' Decide which organisations to list
            Dim availableOrgs As OrganisationRecord
            ' Enterprise edition lists only organisations in business units passing the GetValidLists View
            ' check, excluding the default group.
            If Session.Policy.IsEnterpriseEdition() Then
                ' Permission path for viewing organisations; GetValidLists uses it to pick which
                ' business units qualify.
                Dim viewStruct As String = DataNode.QualifyName("co_organisation") & "/locks/View"
                Dim availableBusUnits As New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("BusinessUnits"), Session.Options.GetValidLists(viewStruct, ""), SecurityGroup.GroupScope.accessible)
                availableBusUnits.ExcludeDefaultGroup()
                availableBusUnits.Load()
                availableOrgs = New OrganisationRecord(Session.GetCurrentConnection(), EntityList.QualifyListName("AccessibleOrgs"), availableBusUnits)
            Else
                availableOrgs = New OrganisationRecord(Session.GetCurrentConnection(), EntityList.QualifyListName("AccessibleOrgs"))
            End If

            If _filterRecord.GetText("search_active") = "N" Then
                availableOrgs.FilterByActive(False)
            Else
                availableOrgs.FilterByActive(True)
            End If
            availableOrgs.Load()

            ' Bound to organisation_id in _filterRecord, so a choice posted back lands in the
            ' filter record.
            Me._counterpartyList = New SelectionField("", _filterRecord.GetQualifiedName("organisation_id"), _filterRecord, True, availableOrgs, Session, Me)

            ' For example, if the count is 1, that organisation is selected and its contacts are
            ' loaded at once, so no postback is needed. If the count is 0, only a prompt is shown.
            If availableOrgs.Count = 0 Then
                ' If there are no orgs, then say so.
                Me._counterpartyList.ShowPrompt = True
                If subActive Then
                    Me._counterpartyList.PromptText = "No active counterparties are available"
                Else
                    Me._counterpartyList.PromptText = "No inactive counterparties are available"
                End If

            ElseIf availableOrgs.Count = 1 Then
                ' If there is only one org, then automatically select it.
                For Each oneOrg As DataFieldBase In availableOrgs
                    _filterRecord.SetValue("organisation_id", oneOrg.GetRecord().GetRawValue("organisation_id"))
                    UpdateContacts()
                Next

            Else
                Me._counterpartyList.PromptText = "Please select a counterparty"

            End If
            Me._counterpartyList.SetWidth(New Unit(400, UnitType.Pixel))
            Me._counterpartyList.AutoPostBack = True
        End If
        ' Recorded after any rebuild, so the next call rebuilds only if the tick changes again.
        _showActive = subActive

        Return Me._counterpartyList
    End Function

    Protected Function CreateSearchPanel() As SafetyCheckField

        ' Create the active filter with desired settings
        If Me._searchPanel Is Nothing Then
            ' Set only when the panel is first created, so later posted values are not
            ' overwritten.
            _filterRecord.SetValue("search_active", "Y")

            Me._searchPanel = New SafetyCheckField("", _
                "", _
                _filterRecord.GetQualifiedName("search_active"), _
                _filterRecord, True, Session, Me)

            Me._searchPanel.SetWidth(New Unit(90, UnitType.Pixel))

            ' Enable click on ticks to work
            Me._searchPanel.AutoPostBack = True

        End If

        Return Me._searchPanel

    End Function

#End Region

#Region "Overridden Methods"


    ''' <summary>
    ''' Builds a two-row table: counterparty and active/inactive labels on top, with their editors
    ''' below. Calling ListOrganisations here is what triggers a rebuild after the tick changes.
    ''' </summary>
    Protected Overrides Sub PrepareTable(ByVal panel As System.Web.UI.WebControls.WebControl)

        ' Create the table
        Dim organisationHeader As New TableRow
        Dim organisationHeaderText As New TableCell
        Dim contactHeaderText As TableCell
        Dim displayContactcontacts As TableCell
        Dim hideContactcontacts As TableCell

        Dim temp As Integer

        temp = organisationHeader.Cells.Add(organisationHeaderText)

        organisationHeaderText.CssClass = "editfieldtitle"
        organisationHeaderText.Text = "<P>Counterparty</P>"

        contactHeaderText = New TableCell
        organisationHeader.Cells.Add(contactHeaderText)
        contactHeaderText.CssClass = "editfieldtitle"
        contactHeaderText.Text = "<P>Active/Inactive Counterparties</P>"

        displayContactcontacts = New TableCell

        ListOrganisations().ShowEditor(displayContactcontacts)

        hideContactcontacts = New TableCell
        CreateSearchPanel().ShowEditor(hideContactcontacts)

        'draw the table
        Dim drawTable As New TableRow

        drawTable.Cells.Add(displayContactcontacts)
        drawTable.Cells.Add(hideContactcontacts)

        Dim temptable As New Table

        temptable.Rows.Add(organisationHeader)
        temptable.Rows.Add(drawTable)
        panel.Controls.Add(temptable)
    End Sub

#End Region

End Class
