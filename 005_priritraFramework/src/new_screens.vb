' Provides a counterparty search screen and a few supporting field and record types.
' OrganisationListPage keeps its criteria in the SearchParams record: lazily created input
' controls bind to it and set defaults, HandleAction copies posted values into it before acting on
' the pressed button, and PrepareTable renders the criteria form and StatusMessage. A search
' replaces _records with a freshly filtered and loaded OrganisationRecord, and select or view
' opens a CounterpartyScreen for a row in _records. FileUploadControl stores an uploaded file's
' bytes and name on its entity, StatusTypeLookup turns a number into a status type's source tag,
' and the two DataFieldBase subclasses give record factories and key names for their tables.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Friend NotInheritable Class OrganisationListPage
    Inherits PicklistControl

    ''' <summary>
    ''' Scratch record holding the search criteria under the names search_id, search_name,
    ''' search_active, bus_unit_id and search_option; the input controls read and write it by
    ''' qualified name.
    ''' </summary>
    Protected SearchParams As DataNode = New ObjectDefinition(Session.GetCurrentConnection(), "dummy")
    Protected _searchIdBox As TextFieldControl
    Protected _busUnitDropdown As SelectionField
    Protected _activeDropdown As SafetyCheckField
    Protected _nameBox As TextFieldControl
    ''' <summary>
    ''' Set by the search branch of HandleAction and shown below the form by PrepareTable when it is
    ''' not empty.
    ''' </summary>
    Protected StatusMessage As String = ""

    Sub New(ByVal pParent As ScreenBase, ByVal pSession As SessionContext)
        MyBase.New(ContainerKind.Search, DataNode.QualifyName("co_organisation"), pParent, pSession)
        AddColumn(FieldKind2.Plain, "organisation_id", "ID#")
        AddColumn(FieldKind2.SelectLink, "", "Name")
        AddColumn(FieldKind2.Lookup, DataNode.QualifyVirtual("co_organisation", "displaylocation"), "Location")
        AddColumn(FieldKind2.Plain, "active", "Active")
        ' The Business Unit column appears only in enterprise edition; the same test guards the
        ' dropdown in HandleAction and PrepareTable, keeping the layout consistent.
        If Session.Policy.IsEnterpriseEdition() Then
            AddColumn(FieldKind2.Plain, "bus_unit_id", "Business Unit")
        End If
        AddColumn(FieldKind2.Plain, "CourtesyNoteFlag", "Allow Courtesy Emails")
        AddColumn(FieldKind2.Button, "view", "View")
        AddColumn(FieldKind2.Button, "", "")
        ' The initial list uses the AllOrganisations list name; the first search replaces it.
        _records = New OrganisationRecord(Session.GetCurrentConnection(), EntityList.QualifyListName("AllOrganisations"))
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Search for Counterparties"
    End Function

    Protected Overrides Sub HandleAction(ByVal Request As System.Web.HttpRequest, ByVal button As String, ByVal rowid As String, ByVal row As String)
        ' Posted values must be copied into SearchParams before the Select below, because the
        ' search branch reads its criteria only from SearchParams. Each getter creates its control
        ' on first use and sets that field's default.
        GetActiveDropdown().LoadPostedValue(Request)
        GetNameBox().LoadPostedValue(Request)
        GetSearchIdBox().LoadPostedValue(Request)
        If Session.Policy.IsEnterpriseEdition() Then
            GetBusUnitDropdown().LoadPostedValue(Request)
        End If
        Select Case button
            Case "select"
                Dim counterpartyEditor As CounterpartyScreen = Nothing
                ' "NEW" opens an empty entity in create mode. Any other row id that is not in the
                ' current _records is ignored.
                If rowid = "NEW" Then
                    Dim thisbef As New CounterpartyEntity(Session.GetCurrentConnection())
                    counterpartyEditor = New CounterpartyScreen(thisbef, Session, Me, ScreenMode.CreateNew)
                ElseIf _records.ContainsKey(rowid) Then
                    counterpartyEditor = New CounterpartyScreen(DirectCast(_records.GetByKey(rowid).GetRecord(), CounterpartyEntity), Session, Me, ScreenMode.Edit)
                End If
                If counterpartyEditor IsNot Nothing Then
                    Session.SetTemplate(counterpartyEditor)
                End If
            Case "view"
                If _records.ContainsKey(rowid) Then
                    Dim thisbef As New CounterpartyScreen(DirectCast(_records.GetByKey(rowid).GetRecord(), CounterpartyEntity), Session, Me, ScreenMode.DisplayOnly)
                    Session.SetTemplate(thisbef)
                End If
            Case "search"

                Dim goodtogo As Boolean = True
                Dim searchusingid As Boolean = False
                ' A search id that is present but not numeric sets a message and skips the search,
                ' leaving the previous _records on screen.
                If SearchParams.HasNamedValue("search_id") Then
                    If IsNumeric(SearchParams.GetRawValue("search_id")) Then
                        searchusingid = True
                    Else
                        StatusMessage = "A numeric value is required to search by id"
                        goodtogo = False
                    End If
                End If

                If goodtogo Then
                    Dim organisationSearch As OrganisationRecord
                    If Session.Policy.IsEnterpriseEdition() Then
                        ' Get the business units that a user can view, and only find organisations with those units.
                        Dim HideLocksFilter As EntityList
                        ' A narrower business-unit filter is used only when a unit value is
                        ' present and search_option is not "I"; otherwise the filter is the set of
                        ' lists valid for the contract View lock.
                        If SearchParams.HasNamedValue("bus_unit_id") And SearchParams.GetText("search_option") <> "I" Then
                            HideLocksFilter = New BusinessUnitCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("BusunitFilter"))
                            HideLocksFilter.RestoreKey(SearchParams.GetRawValue("bus_unit_id").ToString)
                        Else
                            HideLocksFilter = Session.Options.GetValidLists(DataNode.QualifyName("cm_contract") & "/locks/View", "")
                        End If
                        organisationSearch = New OrganisationRecord(Session.GetCurrentConnection(), EntityList.QualifyListName("ListedOrgs"), HideLocksFilter)
                    Else
                        organisationSearch = New OrganisationRecord(Session.GetCurrentConnection(), EntityList.QualifyListName("ListedOrgs"))
                    End If

                    ' _records is replaced before the filters are added, so the filters and the
                    ' Load below act on the object the page will display.
                    _records = organisationSearch
                    If searchusingid Then
                        ' Reached only when IsNumeric accepted the value.
                        organisationSearch.FilterByOrganisationId(CInt(SearchParams.GetRawValue("search_id")))
                    End If
                    If SearchParams.HasNamedValue("search_name") Then
                        organisationSearch.FilterByName(SearchParams.GetRawValue("search_name").ToString)
                    End If
                    If SearchParams.HasNamedValue("search_active") Then
                        ' Only the exact value "Y" means active; any other stored value requests
                        ' inactive organisations.
                        organisationSearch.FilterByActive(SearchParams.GetRawValue("search_active").ToString = "Y")
                    End If
                    _records.Load()
                    ' Shows the row count of the newly loaded list, for example "Items found :
                    ' 12".
                    StatusMessage = "Items found : " & _records.Count
                End If
        End Select
    End Sub

    Protected Function GetSearchIdBox() As TextFieldControl
        If _searchIdBox Is Nothing Then
            ' search_option is set to an empty string when this control is first created; nothing
            ' else on this page assigns it.
            SearchParams.SetValue("search_option", "")
            _searchIdBox = New TextFieldControl("", SearchParams.GetQualifiedName("search_id"), SearchParams, True, 10, Session, Me)
            _searchIdBox.SetWidth(New Unit(90, UnitType.Pixel))
        End If
        Return _searchIdBox
    End Function

    Protected Function GetBusUnitDropdown() As SelectionField
        If _busUnitDropdown Is Nothing Then
            ' "*" is the starting value of the unit criterion; the prompt text labels it as all
            ' business units.
            SearchParams.SetValue("bus_unit_id", "*")
            Dim lockName As String = DataNode.QualifyName("co_organisation") & "/locks/View"
            ' The dropdown offers only units in the lists valid for the organisation View lock,
            ' minus the default group. It is loaded once, because the control is kept in a field.
            Dim oBusinessUnits As New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("BusinessUnits"), Session.Options.GetValidLists(lockName, ""), SecurityGroup.GroupScope.All)
            oBusinessUnits.ExcludeDefaultGroup()
            oBusinessUnits.Load()
            _busUnitDropdown = New SelectionField("", SearchParams.GetQualifiedName("bus_unit_id"), SearchParams, True, oBusinessUnits, Session, Me)
            _busUnitDropdown.PromptText = "All Business Units"
            _busUnitDropdown.SetWidth(New Unit(125, UnitType.Pixel))
        End If
        Return _busUnitDropdown
    End Function

    Protected Function GetActiveDropdown() As SafetyCheckField
        If _activeDropdown Is Nothing Then
            ' The active filter defaults to "Y", so the first search returns only active
            ' organisations unless the user changes it.
            SearchParams.SetValue("search_active", "Y")
            _activeDropdown = New SafetyCheckField("", "", SearchParams.GetQualifiedName("search_active"), SearchParams, True, Session, Me)
            _activeDropdown.SetWidth(New Unit(90, UnitType.Pixel))
        End If
        Return _activeDropdown
    End Function

    Protected Function GetNameBox() As TextFieldControl
        If _nameBox Is Nothing Then
            _nameBox = New TextFieldControl("", SearchParams.GetQualifiedName("search_name"), SearchParams, True, 50, Session, Me)
            _nameBox.SetWidth(New Unit(150, UnitType.Pixel))
        End If
        Return _nameBox
    End Function

    ''' <summary>
    ''' Builds a two-row form: labels, then editors, in the order Name, Active, Business Unit
    ''' (enterprise only), ID # and the search action. The header and data rows use the same edition
    ''' test, so each label stays above its editor.
    ''' </summary>
    Protected Overrides Sub PrepareTable(ByVal container As WebControl)
        ' Search through all orgs for organisations with names or ids matching those specified, and that are marked 'active',
        ' optionally only those orgs present in a particular business unit.
        Dim objTopHeaderRow As New TableRow
        Dim lblControl1 As TableCell
        Dim lblControl2 As TableCell
        Dim lblControl3 As TableCell
        Dim lblControl4 As TableCell
        Dim lblControl5 As TableCell
        lblControl1 = New TableCell
        objTopHeaderRow.Cells.Add(lblControl1)
        lblControl1.CssClass = "editfieldtitle"
        lblControl1.Text = "<P>Name</P>"
        lblControl2 = New TableCell
        objTopHeaderRow.Cells.Add(lblControl2)
        lblControl2.CssClass = "editfieldtitle"
        lblControl2.Text = "<P>Active</P>"
        If Session.Policy.IsEnterpriseEdition() Then
            lblControl3 = New TableCell
            objTopHeaderRow.Cells.Add(lblControl3)
            lblControl3.CssClass = "editfieldtitle"
            lblControl3.Text = "<P>Business Unit</P>"
        End If

        lblControl4 = New TableCell
        objTopHeaderRow.Cells.Add(lblControl4)
        lblControl4.CssClass = "editfieldtitle"
        lblControl4.Text = "<P>ID #</P>"
        lblControl5 = New TableCell
        objTopHeaderRow.Cells.Add(lblControl5)
        lblControl5.CssClass = "editfieldtitle"
        lblControl5.Text = "<P></P>"

        Dim datacell1 As New TableCell
        GetNameBox().ShowEditor(datacell1)

        Dim datacell2 As New TableCell
        GetActiveDropdown().ShowEditor(datacell2)

        ' The cell is always created but only added to the row in enterprise edition.
        Dim datacell3 As New TableCell
        If Session.Policy.IsEnterpriseEdition() Then
            GetBusUnitDropdown().ShowEditor(datacell3)
        End If

        Dim datacell4 As New TableCell
        GetSearchIdBox().ShowEditor(datacell4)

        ' The action name "search" is the button value handled by the search branch of
        ' HandleAction.
        Dim lastcell As New ActionLink("search", "Search", "Search for counterparties matching the given criteria", "0")
        Dim datacell5 As New TableCell
        datacell5.Controls.Add(lastcell)

        Dim dataRow As New TableRow()
        dataRow.Cells.Add(datacell1)
        dataRow.Cells.Add(datacell2)
        If Session.Policy.IsEnterpriseEdition() Then
            dataRow.Cells.Add(datacell3)
        End If
        dataRow.Cells.Add(datacell4)
        dataRow.Cells.Add(datacell5)

        Dim searchForm As New Table
        searchForm.Rows.Add(objTopHeaderRow)
        searchForm.Rows.Add(dataRow)
        container.Controls.Add(searchForm)

        If StatusMessage.Length > 0 Then
            Dim objErrorCell As New TableCell
            objErrorCell.CssClass = "editscreenmessages"
            objErrorCell.Text = "<nobr>" & StatusMessage & "</nobr>"

            ' Spanning all data cells makes the message as wide as the form: five columns in
            ' enterprise edition, four otherwise.
            objErrorCell.ColumnSpan = dataRow.Cells.Count
            Dim objErrorTR As New TableRow()
            objErrorTR.Cells.Add(objErrorCell)
            searchForm.Rows.Add(objErrorTR)
        End If

    End Sub

End Class

#Region "Standard Property"
''' <summary>
''' Edits a binary column through a file input and stores the uploaded file's name in a second field
''' of the same entity.
''' </summary>
Friend NotInheritable Class FileUploadControl
    Inherits EditField
    Protected FileNameFieldName As String
    Public Sub New(ByVal title As String, ByVal column As String, ByVal fileNameField As String, ByVal record As DataNode, ByVal pSession As SessionContext, ByVal pScreen As ScreenBase)
        MyBase.New(title, column, record, True, pSession, pScreen)
        Me.SetWidth(New Unit(250))
        FileNameFieldName = fileNameField
    End Sub
    ''' <summary>
    ''' The empty override leaves the container unstyled; the width is written into the input tag
    ''' instead.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal container As WebControl)
    End Sub
    Protected Overrides Sub RenderEditor(ByVal container As WebControl)
        Dim objLit As Literal = New Literal
        ' The input's name is BuildControlId, the same key LoadPostedValue uses to find the file
        ' in Request.Files.
        objLit.Text = "<INPUT type=file name=""" & Me.BuildControlId() & """ class=""" & EditField.ValueKey & """ width=""" & Me.GetWidth().ToString & """>"
        container.Controls.Add(objLit)
    End Sub
    Public Overrides Sub LoadPostedValue(ByVal Request As System.Web.HttpRequest)
        Dim uploadedFile As Object = Request.Files(Me.BuildControlId())
        ' With no matching file entry, both the data and the file-name fields are cleared.
        If TypeOf uploadedFile Is HttpPostedFile Then

            Dim postedFile As HttpPostedFile = CType(uploadedFile, HttpPostedFile)
            ' A zero-length upload gives an upper bound of -1, an empty array, so the length check
            ' below can run without an exception.
            Dim uploadData(CInt(postedFile.InputStream.Length) - 1) As Byte
            ' An empty posted file leaves both fields unchanged, unlike a missing entry, which
            ' clears them.
            If postedFile.InputStream.Length > 0 Then
                postedFile.InputStream.Read(uploadData, 0, CInt(postedFile.InputStream.Length))
                postedFile.InputStream.Close()

                Entity.SetItemValue(ColumnName, uploadData)
                Entity.SetItemValue(FileNameFieldName, postedFile.FileName)
            End If
        Else
            Entity.SetItemValue(ColumnName, Nothing)
            Entity.SetItemValue(FileNameFieldName, Nothing)
        End If
    End Sub

End Class
#End Region


#Region "Complex Property"
Friend NotInheritable Class StatusTypeLookup
    Inherits CachedLookup
    Protected StatusTypeName As String

    Public Sub New(ByVal tableName As String, ByVal columnName As String)
        ' The lookup's key joins table and column with a hash; the plain column name is kept for
        ' the database read.
        MyBase.New(DataNode.QualifyWithHash(tableName, columnName))
        StatusTypeName = columnName
    End Sub
    Protected Overrides Function ResolveValue(ByVal Value As Object, ByVal record As DataNode) As String
        ' Value is converted with Convert.ToInt32 and matched against the given column of
        ' cm_status_type.
        Dim DataReader As IDataReader = New QueryBuilder(record.Owner).ReadByNumber("cm_status_type", Me.StatusTypeName, Convert.ToInt32(Value))
        Dim strReturn As String = ""
        ' No matching row gives an empty string; the reader is closed in both cases before
        ' returning.
        If DataReader.Read Then
            Dim StatusTypeInformation As StatusTypeRecord = New StatusTypeRecord(record.Owner, DataReader)
            strReturn = StatusTypeInformation.GetSourceTag()
        End If
        DataReader.Close()
        Return strReturn
    End Function
End Class
#End Region

#Region "Class - 'Status'"
''' <summary>
''' Record factory for cm_status_type: both creation paths build StatusTypeRecord instances, keyed
''' by status_type_id.
''' </summary>
Friend NotInheritable Class StatusTypeRecord2
    Inherits DataFieldBase

    Public Sub New(ByVal pSettings As DbConnectionSettings, ByVal pReader As IDataReader)
        MyBase.New(pSettings, "cm_status_type", pReader)
    End Sub
    Public Sub New(ByVal pSettings As DbConnectionSettings)
        MyBase.New(pSettings, "cm_status_type")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New StatusTypeRecord(Connection)
    End Function
    Protected Overrides Function CreateRecord(ByVal Reader As System.Data.IDataReader) As DataNode
        Return New StatusTypeRecord(Connection, Reader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("cm_status_type", "status_type_id")
    End Function

End Class

Friend NotInheritable Class ContractRoleRecord
    Inherits DataFieldBase

    ''' <summary>
    ''' A public field, so callers can change which column GetKeyName reports; it starts as the
    ''' hash-qualified role_type_id of cm_contract_role.
    ''' </summary>
    Public RoleTypeColumn As String = DataNode.QualifyWithHash("cm_contract_role", "role_type_id")

    Public Sub New(ByVal pSettings As DbConnectionSettings, ByVal Reader As System.Data.IDataReader)
        MyBase.New(pSettings, "cm_contract_role", Reader)
    End Sub
    Public Sub New(ByVal pSettings As DbConnectionSettings)
        MyBase.New(pSettings, "cm_contract_role")
    End Sub

    ''' <summary>
    ''' Both factories return ContractRoleEntity instances, so records built through this type have
    ''' that entity type.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ContractRoleEntity(Connection)
    End Function
    Protected Overrides Function CreateRecord(ByVal Reader As System.Data.IDataReader) As DataNode
        Return New ContractRoleEntity(Connection, Reader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return RoleTypeColumn
    End Function
End Class
#End Region
