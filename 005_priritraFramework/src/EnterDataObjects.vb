' Renders and reads back the assignee of a contract role, defines the status-type record with its
' validation rules, and runs a panel that steps a contract through its configurable role types one
' at a time. AssignedRenderer picks a select box from the role's role_ns value. It also embeds a
' client script that swaps between user, contact and workflow lists, and reads the chosen id from
' a form field keyed by role type id. DetailsPanel builds its list of role keys on first load and
' keeps a current and last index into it. It saves only the current role's reference and mandatory
' fields. The "EnterRolesNewContact" command key joins the renderer's add-contact link to the
' panel's request handler.
Option Strict Off

Imports System.Collections.Specialized
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Edit field for one contract role's assignee: the entity's role_ns value decides which list is
''' offered, and role_ref holds the chosen id.
''' </summary>
Friend NotInheritable Class AssignedRenderer
    Inherits EditField

    ''' <summary>
    ''' Contract whose counterparty contact lists feed BuildContactSelect. The constructor must
    ''' store it before calling RegisterScripts, because RegisterScripts calls BuildContactSelect.
    ''' </summary>
    Private parentContract As DataNode

    Public Sub New(ByVal initData As String, ByVal m As DataNode, ByVal isEditable As Boolean, ByVal alt As Boolean, ByVal s As SessionContext, ByVal d As ScreenBase, ByVal contract As DataNode)
        MyBase.New(initData, DataNode.QualifyWithHash("cm_contract_role", "role_ns"), m, alt, s, d)
        Me.parentContract = contract

        ' Scripts are registered only when an entity is supplied, since every select builder reads
        ' Entity.
        If Not m Is Nothing Then
            ' Need to set javascripts function
            RegisterScripts()
        End If
    End Sub

    ' Need to set the role after this is loaded
    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
        Dim roleForms As NameValueCollection = request.Form

        ' find posted value for the current role type
        Dim r As String = roleForms("edit_" + DataNode.QualifyWithHash("cm_contract_role", "role_ref") + "_" + (GetRoleTypeId().ToString))

        ' A missing key leaves role_ref unchanged. A non-numeric value, such as the empty code of
        ' a list's blank first option, sets it to Nothing.
        If Not r Is Nothing Then
            If IsNumeric(r) Then
                Entity.SetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ref"), CInt(r))
            Else
                Entity.SetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ref"), Nothing)
            End If
        End If

    End Sub

    ' Create role selector

    Public Overrides Sub ApplyStyle(ByVal c As WebControls.WebControl)

        ' Read-only display: a control that is not a cell gets a one-row, one-cell table nested in
        ' it, so the text always lands in a TableCell.
        Dim tc As WebControls.TableCell
        If Not TypeOf c Is WebControls.TableCell Then
            Dim table As New Table()
            c.Controls.Add(table)

            Dim tr As New WebControls.TableRow()
            table.Rows.Add(tr)

            tc = New WebControls.TableCell()
            tr.Cells.Add(tc)
        Else
            tc = CType(c, WebControls.TableCell)
        End If

        tc.CssClass = NotAllowedValueKey
        ' The decoded role_ref is HTML-encoded and wrapped in NOBR so the assignee's name stays on
        ' one line.
        tc.Text = "<NOBR>" + HttpUtility.HtmlEncode(Entity.GetDecodedString("role_ref")) + "</NOBR>"

    End Sub
    Protected Overrides Sub RenderEditor(ByVal c As WebControls.WebControl)

        Dim cpb As New WebControls.Literal

        Dim parent As ControlCollection = c.Controls
        parent.Add(cpb)
        Dim rc As String
        ' A missing role_ns is handled as "BLANK". A role_ns matching none of the three namespaces
        ' leaves content empty, so only an empty span is rendered.
        If Entity.HasNamedValue("role_ns") Then
            rc = Entity.GetRawValue("role_ns").ToString
        Else
            rc = "BLANK"
        End If

        Dim content As String = ""

        Select Case rc

            Case "BLANK"
                content = "<NOBR>Unassigned</NOBR>"

            Case DataNode.QualifyWithHash("sec_user", "user_id") ' add select box for users
                content = BuildUserSelect()

            Case DataNode.QualifyWithHash("co_contact", "contact_id") ' add select box for contacts
                content = BuildContactSelect()

            Case DataNode.QualifyWithHash("wf_role", "role_id") ' add select box for roles
                content = BuildWorkflowSelect()
        End Select
        ' The span id carries the role type id, giving each role a distinct element whose
        ' innerHTML can be swapped, as doContractRoleSelectionChange does with the element it is
        ' handed.
        cpb.Text = "<span id=""roleselector" + GetRoleTypeId().ToString + """>" + content + "</span>"


    End Sub

    ' Add helper functions
    Protected Sub RegisterScripts()
        ' All three select boxes are built on the server once and embedded as JavaScript string
        ' literals. Backslashes are escaped before quotes, so the backslashes added in front of
        ' quotes are not doubled again.
        Dim strScriptBlock As New System.Text.StringBuilder(500)
        strScriptBlock.Append("var userRolesSelectHTML = """ + BuildUserSelect().Replace("\", "\\").Replace("""", "\""") + """;" + vbCrLf)
        strScriptBlock.Append("var contactSelectHTML = """ + BuildContactSelect().Replace("\", "\\").Replace("""", "\""") + """;" + vbCrLf)
        strScriptBlock.Append("var wfRolesSelectHTML = """ + BuildWorkflowSelect().Replace("\", "\\").Replace("""", "\""") + """;" + vbCrLf)
        strScriptBlock.Append("var emptySelectHTML = ""<NOBR>Unassigned</NOBR>"";" + vbCrLf)
        strScriptBlock.Append("function doContractRoleSelectionChange(selectControl, roleSelector) {" + vbCrLf)
        strScriptBlock.Append("var selectedCode = selectControl.options[selectControl.selectedIndex].value;" + vbCrLf)
        ' The codes USER, CONTACT and WORKFLOW each map to one prebuilt list; any other selected
        ' value shows the Unassigned text.
        strScriptBlock.Append("if (selectedCode == 'USER') {" + vbCrLf)
        strScriptBlock.Append("  roleSelector.innerHTML = userRolesSelectHTML;" + vbCrLf)
        strScriptBlock.Append("} else if (selectedCode == 'CONTACT') {" + vbCrLf)
        strScriptBlock.Append("  roleSelector.innerHTML = contactSelectHTML;" + vbCrLf)
        strScriptBlock.Append("} else if (selectedCode == 'WORKFLOW') {" + vbCrLf)
        strScriptBlock.Append("  roleSelector.innerHTML = wfRolesSelectHTML;" + vbCrLf)
        strScriptBlock.Append("} else {" + vbCrLf)
        strScriptBlock.Append("  roleSelector.innerHTML = emptySelectHTML;" + vbCrLf)
        strScriptBlock.Append("}}" + vbCrLf)
        Scripts.AddInlineScript("EditContractRole", strScriptBlock.ToString)
    End Sub

    ''' <summary>
    ''' Codes and descriptions are parallel arrays. Each option's text is found through
    ''' Array.IndexOf, so a repeated code shows the description of its first occurrence. The name
    ''' and id are both edit_&lt;field&gt;_&lt;role type id&gt;, and onchange is written only when a
    ''' function is given.
    ''' </summary>
    Protected Function BuildSelect(ByVal fieldName As String, ByVal selectedCode As String, ByVal codes() As String, ByVal descriptions() As String, ByVal onChangeFunction As String) As String
        Dim sb As New StringBuilder(500)
        sb.Append("<SELECT")
        sb.Append(" name=edit_" + fieldName + "_" + (GetRoleTypeId().ToString))
        sb.Append(" id=edit_" + fieldName + "_" + (GetRoleTypeId().ToString))
        sb.Append(" class=" + ValueKey)
        If onChangeFunction.Length > 0 Then
            sb.Append(" onchange=" + onChangeFunction)
        End If
        sb.Append(">")
        For Each code As String In codes
            Dim display As String = descriptions(Array.IndexOf(codes, code))
            sb.Append("<OPTION")
            sb.Append(" value=""" + HttpUtility.HtmlEncode(code) + """")
            ' When selectedCode is "", the builders' leading empty code matches, so the blank
            ' first option becomes the selected one.
            If code = selectedCode Then
                sb.Append(" selected")
            End If
            sb.Append(">")
            sb.Append(HttpUtility.HtmlEncode(display))
            sb.Append("</OPTION>")
        Next
        sb.Append("</SELECT>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The postback target is commandKey and selector joined by an underscore, such as
    ''' "EnterRolesNewContact_4". The link text is inserted without encoding.
    ''' </summary>
    Protected Function BuildAddLink(ByVal text As String, ByVal commandKey As String, ByVal selector As String) As String
        Dim sb As New StringBuilder(500)

        sb.Append("<a href=""javascript:__doPostBack('")
        sb.Append(commandKey)
        sb.Append("_")
        sb.Append(selector)
        sb.Append("');"">")
        sb.Append(text)
        sb.Append("</a>")
        Return sb.ToString
    End Function

    Protected Function BuildUserSelect() As String
        ' Users are limited to the session's business units and then to active users before
        ' loading.
        Dim users As New SecUserList(Context.GetCurrentConnection(), "Users", CType(Context.Options.GetBusinessUnits(), EntityList))
        users.FilterActiveUsers()
        users.Load()

        Dim selected As String = ""
        ' A user is preselected only when role_ns is the user namespace and role_ref is present;
        ' otherwise the blank option is selected.
        If Entity.HasNamedValue("role_ns") AndAlso (Entity.GetRawValue("role_ns").Equals(DataNode.QualifyWithHash("sec_user", "user_id")) And Entity.HasNamedValue("role_ref")) Then
            selected = Entity.GetRawValue("role_ref").ToString
        End If

        ' Codes and descriptions build up as pipe-joined strings, each item prefixed by the
        ' separator, so Split gives both arrays a leading empty item. Users 5 "Ann" and 9 "Bob"
        ' give {"","5","9"} and {"","Ann","Bob"}, a blank first option. The arrays stay aligned
        ' only while no id or tag contains a pipe.
        Dim codes As New StringBuilder(200)
        Dim descriptions As New StringBuilder(500)
        Dim separator As String = "|"
        For Each user As UserRecord In users
            codes.Append(separator + user.GetRecord().GetRawValue("user_id").ToString)
            descriptions.Append(separator + user.GetRecord().GetSourceTag())
        Next
        Return BuildSelect(DataNode.QualifyWithHash("cm_contract_role", "role_ref"), selected, codes.ToString.Split("|".ToCharArray), descriptions.ToString.Split("|".ToCharArray), "")
    End Function

    Protected Function BuildContactSelect() As String
        ' Existing contacts come from a virtual field of the parent contract. Newly entered
        ' contacts are optional and are listed before them.
        Dim contacts As EntityList = CType(parentContract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "counterparty_contacts")), EntityList)
        Dim newContacts As EntityList = Nothing
        If parentContract.HasValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")) Then
            newContacts = CType(parentContract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")), EntityList)
        End If

        Dim selected As String = ""
        If Entity.HasNamedValue("role_ns") Then
            If Entity.GetRawValue("role_ns").Equals(DataNode.QualifyWithHash("co_contact", "contact_id")) And Entity.HasNamedValue("role_ref") Then
                selected = Entity.GetRawValue("role_ref").ToString
            End If
        End If

        Dim codes As New StringBuilder(200)
        Dim descriptions As New StringBuilder(500)
        Dim separator As String = "|"
        Dim contact As DataFieldBase
        If Not newContacts Is Nothing Then
            For Each contact In newContacts
                codes.Append(separator + contact.GetRecord().GetRawValue("contact_id").ToString)
                descriptions.Append(separator + contact.GetRecord().GetSourceTag())
            Next
        End If
        For Each contact In contacts
            codes.Append(separator + contact.GetRecord().GetRawValue("contact_id").ToString)
            descriptions.Append(separator + contact.GetRecord().GetSourceTag())
        Next

        Dim result As String = BuildSelect(DataNode.QualifyWithHash("cm_contract_role", "role_ref"), selected, codes.ToString.Split("|".ToCharArray), descriptions.ToString.Split("|".ToCharArray), "")
        ' The role's raw role_type_id becomes the add link's selector, so the postback names the
        ' role that asked for a new contact.
        Dim roleTypeId As Integer = CInt(Entity.GetRawValue("role_type_id"))
        result += BuildAddLink("Add New Contact", "EnterRolesNewContact", roleTypeId.ToString)
        Return result
    End Function

    Protected Function BuildWorkflowSelect() As String
        ' The single option has an empty code. Posting it is non-numeric, so LoadPostedValue
        ' clears role_ref.
        Dim codes(0) As String
        codes(0) = ""
        Dim descriptions(0) As String
        descriptions(0) = "Workflow System Not Installed"
        Return BuildSelect(DataNode.QualifyWithHash("cm_contract_role", "role_ref"), "", codes, descriptions, "")
    End Function

    Protected Function GetRoleTypeId() As Integer
        ' This id suffixes every form name and element id so that several role editors can share
        ' one page.
        Return CInt(Entity.GetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_type_id")))
    End Function

End Class

''' <summary>
''' Data record for the cm_status_type table, with its keys, validation rules and delete guard set
''' up in OnInitialized.
''' </summary>
Friend NotInheritable Class StatusTypeRecord
    Inherits DataNode

    Public Sub New(ByVal s As DbConnectionSettings)
        MyBase.New(s)
        ' A new record starts with bus_unit_id 7 and the Created state. The reader constructor
        ' instead marks the state FromDataReader before loading its columns.
        Me.SetValue("bus_unit_id", 7)
        Me.State = RecordState.Created
    End Sub
    Public Sub New(ByVal s As DbConnectionSettings, ByVal r As System.Data.IDataReader)
        MyBase.New(s)
        Me.State = RecordState.FromDataReader
        Me.LoadFromReader(r)
    End Sub
    Public Overrides Function GetKind() As String
        Return "Status Type"
    End Function

    Protected Overrides Function GetItemName() As String
        Dim table As String = "cm_status_type"
        Return table
    End Function

    Public Overrides Function GetSourceTag() As String
        Dim str As String = GetText("status_descr")
        Return str
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim strArray(0) As String
        ' The key path is the single column status_type_id; GetPathSegments returns an empty
        ' array.
        strArray(0) = "status_type_id"
        Return strArray
    End Function
    Public Overrides Function GetPathSegments() As String()
        Dim params(-1) As String
        Return params
    End Function
    Public Overrides Sub OnFlagProcessed(ByVal paramString As String)
    End Sub
    Public Overrides Sub OnInitialized()
        ' An allocator supplies the key, and the description must be present and unique. The
        ' business unit is required and must match a sec_group row whose is_bus_unit is "Y".
        AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("cm_status_type", "status_type_id")))
        AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("cm_status_type", "status_descr")))
        AddListEntry(New UniqueValueValidator(Me, New String() {QualifyWithHash("cm_status_type", "status_descr")}))
        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))
        Dim AddWhere As New ConditionalRelation(Me, "sec_group")
        AddWhere.AddUniqueField(GetQualifiedName("bus_unit_id"), QualifyWithHash("sec_group", "sec_group_id"))
        AddWhere.AddOperatorRule(QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        AddListEntry(AddWhere)
        ' The allowed system codes O, C and X pair by position with the display texts Open, Closed
        ' and Cancelled.
        Dim system_codeVals(2) As String
        system_codeVals(0) = "O"
        system_codeVals(1) = "C"
        system_codeVals(2) = "X"
        Dim displays(2) As String
        displays(0) = "Open"
        displays(1) = "Closed"
        displays(2) = "Cancelled"
        AddListEntry(New AllowedValuesRule(Me, QualifyWithHash("cm_status_type", "system_code"), system_codeVals, displays))
        ' Deletion is refused with this message while any cm_contract row references the
        ' status_type_id.
        AddSourceEntry(New DependentRecordRule(Me, "status_type_id", "cm_contract", "status_type_id", "This status type may not be deleted as there are contracts which require it"))
    End Sub
    Public Overrides Sub OnItemAdded()
        ' Registers display fields for the system code and for the business unit's group name.
        Me.RegisterDefinition(New StatusCodeField("cm_status_type", "system_code"))
        Me.RegisterDefinition(New SecGroupNameField(QualifyWithHash("cm_status_type", "bus_unit_id")))
    End Sub
    Public Overrides Function GetSourceName() As String
        Dim table As String = GetText("status_type_help")
        Return table
    End Function
End Class


''' <summary>
''' Panel that assigns contract roles one at a time, showing the role at _currentIndex in the list
''' of role keys chosen from the contract type.
''' </summary>
Friend NotInheritable Class DetailsPanel
    Inherits PersistentItem

    Protected _ownerEntity As ObjectDefinition

    Protected _database As SessionContext

    Protected _formContext As ScreenBase

    Protected _contractTypes As ContractTypeCollection

    Protected _roleSource As ContractRoleCollection

    ''' <summary>
    ''' Keys of the contract type's role entries whose selectionOption is neither "N" nor "Y", in
    ''' sorting order. _currentIndex and _lastIndex index this list, and -1 means no role.
    ''' </summary>
    Protected _selectedRoles As ArrayList

    Protected _currentIndex As Integer = -1

    Protected _lastIndex As Integer = -1

    ''' <summary>
    ''' Makes LoadItems build the role list only once, until Initialize or Resize(1) clears the
    ''' flag.
    ''' </summary>
    Protected _rolesLoaded As Boolean = False

    Public Sub New(ByVal q As ObjectDefinition, ByVal contractTypes As ContractTypeCollection, ByVal o As SessionContext, ByVal sm As ScreenBase)
        MyBase.New()

        Me._ownerEntity = q
        Me._database = o
        Me._formContext = sm

        Me._contractTypes = contractTypes
    End Sub

    Public Overrides Function LoadItems() As IEnumerable
        Dim tFKPs As New Collection

        If Not Me._rolesLoaded Then
            setRoleTypes()
        End If

        ' The contract type is looked up by the owner's contract_type_id; here it only supplies
        ' the name in the no-roles message.
        Dim contractType As ContractTypeRecord2 = CType(Me._contractTypes.GetByKey(_ownerEntity.GetRawValue("contract_type_id").ToString).GetRecord, ContractTypeRecord2)

        If _
         _currentIndex >= 0 Then
            ' get roleTypes
            Dim rcontractRoles As ContractRoleCollection = CType(_ownerEntity.GetItemValue(EntityList.QualifyListName("ContractRoles")), ContractRoleCollection)
            Dim cState As ContractRoleEntity
            ' The current key is looked up in the owner's ContractRoles. setRoleTypes restored
            ' every listed key there, so this lookup can find it.
            cState = CType(rcontractRoles.GetByKey(_selectedRoles(_currentIndex).ToString).GetRecord, ContractRoleEntity)
            tFKPs.Add(New ContractRoleField(cState.GetDecodedString("role_type_id"), cState, True, True, Me._database, Me._formContext, Me._ownerEntity))
            tFKPs.Add(New EditFieldHelpControl("", DataNode.QualifyWithHash("cm_contract_role", "role_type_id"), cState, Me._database, _formContext))
        Else

            ' With no roles, a throwaway Contract2 holds the message in a "justadummy" value so
            ' the help control has something to show.
            Dim role_nsState As New Contract2(Me._database.Options, Me._database.GetCurrentConnection())
            role_nsState.SetItemValue("justadummy", "No Roles are configured for this type of contract (" + contractType.GetSourceTag + ")")
            tFKPs.Add(New EditFieldHelpControl("", "justadummy", role_nsState, Me._database, _formContext))
        End If
        LoadItems = tFKPs
    End Function

    Public Overrides Function GetTitle() As String
        GetTitle = "Contract Role Assignment"
    End Function

    Public Overrides Function IsVisible() As Boolean
        ' Each call made while the current index is below the last advances it by one and reports
        ' not visible; at the last index, or with both at -1, it reports visible. For three roles
        ' starting at 0, calls return False (index 1), False (index 2), then True.
        If _
         (Me._currentIndex < Me._lastIndex) Then
            Me._currentIndex = Me._currentIndex + 1
            IsVisible = False
        Else
            IsVisible = True
        End If
    End Function

    Public Overrides Function IsComplete() As Boolean
        IsComplete = False
    End Function

    Private Sub setRoleTypes()
        ' The flag is set first, so the list is not rebuilt even if a later step throws.
        Me._rolesLoaded = True

        Dim cTypes As ContractTypeCollection = Me._contractTypes
        Dim contractType As ContractTypeRecord2 = CType(cTypes.GetByKey(Me._ownerEntity.GetRawValue("contract_type_id").ToString).GetRecord, ContractTypeRecord2)

        Dim roleTypes As ContractRoleCollection
        ' Reuses the owner's ContractRoles collection if it has one; otherwise it creates one and
        ' attaches it to the owner.
        If _
         Not Me._ownerEntity.HasValue(EntityList.QualifyListName("ContractRoles")) Then
            roleTypes = New ContractRoleCollection(Me._database.GetCurrentConnection(), EntityList.QualifyListName("ContractRoles"), _ownerEntity)
            _ownerEntity.AddChild(New XmlBackedProperty(EntityList.QualifyListName("ContractRoles"), roleTypes))
        Else
            roleTypes = CType(_ownerEntity.GetItemValue(EntityList.QualifyListName("ContractRoles")), ContractRoleCollection)
        End If
        roleTypes.FilterByContractType(CInt(_ownerEntity.GetRawValue("contract_type_id")))

        ' set usable role types
        Dim selectedRoleTypes As EntityList = CType(contractType.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)
        _selectedRoles = New ArrayList(selectedRoleTypes.Count)

        For Each tDS As DataFieldBase In selectedRoleTypes.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), True)
            ' A missing selectionOption counts as "N", so that entry is left out.
            Dim val As String = "N"
            If _
             tDS.GetRecord.HasNamedValue("selectionOption") Then
                val = tDS.GetRecord.GetRawValue("selectionOption").ToString
            End If

            ' Only entries with an option other than "N" and "Y" are listed. RestoreKey makes sure
            ' each listed key exists in the role collection for the later GetByKey calls.
            If _
             val <> "N" And val <> "Y" Then

                ' add to data collection
                _selectedRoles.Add(tDS.GetKeyValue)
                If _
                 Not roleTypes.ContainsKey(tDS.GetKeyValue) Then
                    roleTypes.RestoreKey(tDS.GetKeyValue)
                End If
            End If
        Next
        If _
         _selectedRoles.Count > 0 Then
            ' The indices become 0 and Count-1, so three listed roles give 0 and 2. An empty list
            ' keeps both at -1.
            Me._currentIndex = _selectedRoles.ToArray.GetLowerBound(0)
            Me._lastIndex = _selectedRoles.ToArray.GetUpperBound(0)
        End If
    End Sub

    Public Overrides Function GetMessages() As ItemCollection
        ' With roles, the current role is passed to a persister limited to the virtual mandatory
        ' field and role_ref. Otherwise an empty persister runs, and the result of ApplyChanges is
        ' returned either way.
        If Me._lastIndex > -1 Then
            Dim cRoles As ContractRoleCollection = CType(Me._ownerEntity.GetItemValue(EntityList.QualifyListName("ContractRoles")), ContractRoleCollection)
            Dim cRoleValues As ContractRoleEntity = CType(cRoles.GetByKey(_selectedRoles(_currentIndex).ToString).GetRecord, ContractRoleEntity)
            Dim tSel As New DataPersister(_database.GetCurrentConnection(), False)
            tSel.AddEntry(cRoleValues)
            tSel.SetPopulatedFields(New String() {DataNode.QualifyVirtual("cm_contract_role", "mandatory"), DataNode.QualifyWithHash("cm_contract_role", "role_ref")})
            Return tSel.ApplyChanges
        Else
            Dim tSel As New DataPersister(_database.GetCurrentConnection(), False)
            Return tSel.ApplyChanges
        End If
    End Function

    Public Overrides Sub Initialize()
        ' Replaces ContractRoles with a new collection on the owner's Owner and clears the flag
        ' and indices. The next LoadItems then runs setRoleTypes again, which reuses this new
        ' collection.
        Dim roles As New ContractRoleCollection(_ownerEntity.Owner, EntityList.QualifyListName("ContractRoles"), _ownerEntity)
        _ownerEntity.SetItemValue(EntityList.QualifyListName("ContractRoles"), roles)
        Me._rolesLoaded = False
        Me._currentIndex = -1
        Me._lastIndex = -1
    End Sub

    Public Overrides Sub Resize(ByVal count As Integer)
        ' A count of 1 resets everything. Other counts rewind to the first role without rebuilding
        ' and keep _lastIndex; if the list was never built, nothing changes.
        If _
count = 1 Then
            Initialize()
        Else
            If Not Me._selectedRoles Is Nothing Then
                If _selectedRoles.Count > 0 Then
                    Me._currentIndex = _selectedRoles.ToArray.GetLowerBound(0)
                Else
                    Me._currentIndex = -1
                End If
            End If
        End If
    End Sub

    Public Overrides Function TryHandleRequest(ByVal _request As System.Web.HttpRequest, _
                                       ByVal response As System.Web.HttpResponse, _
                                       ByVal controlName As String, _
                                       ByVal arguments As String, _
                                       ByVal controlVal As String) As Boolean
        ' "EnterRolesNewContact" is the command key of AssignedRenderer's add-contact link. Any
        ' other control name returns False.
        Select Case controlName
            Case "EnterRolesNewContact"
                ' The role type id comes from the current index, not from the postback argument,
                ' so the role list must be built and _currentIndex must be 0 or more.
                Dim roleTypeId As Integer = CInt(Me._selectedRoles(Me._currentIndex))
                Dim newContact As DataNode = New ContactPerson(_database.GetCurrentConnection())
                ' The session template becomes an AddContactRecord that holds the owner, the role
                ' type, the new ContactPerson and the previous template.
                _database.SetTemplate(New AddContactRecord(_ownerEntity, roleTypeId, newContact, _database, _database.GetTemplate()))
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
