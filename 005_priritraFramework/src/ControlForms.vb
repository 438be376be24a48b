' Two edit-screen pieces for a contract's roles. ContractRoleSelectorPage shows an
' Excluded/Included radio choice per role, backed by the contract's ContractRoles list and an
' AllowableRoles list. LoadRoleSelections fills both lists on first use from the contract type's
' selected role types, and both getters share that one load. ContractRolesSummary writes the
' contract's roles into one hidden input and ignores posted values.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class ContractRoleSelectorPage
    Inherits NamedFormBase

    ''' <summary>
    ''' AllowableRoles and ContractRoles stay Nothing until LoadRoleSelections fills both at once.
    ''' </summary>
    Protected AllowableRoles As RoleTypeRepository
    Protected ContractRoles As ContractRoleCollection
    Protected _selectedRoleTypes As EntityList

    Public Sub New(ByVal dataRecord As DataNode, ByVal context As SessionContext, ByVal owner As EditScreen)
        MyBase.New("Exclude or include optional contract roles", "SELROLE", dataRecord, context, owner)
        BindRecord(dataRecord)
        ValidateOnUpdate = False
    End Sub

    Public Overrides Sub InitializeScreen()
        Dim selectedPrompt As String = ""
        Dim selectedKey As String = EntityList.QualifyListName("ContractRoles")
        Dim definition As ObjectDefinition = Record
        Dim isEditable As Boolean = True
        ' GetContractRoles runs the load, so the following GetAllowableRoles finds its list
        ' already set.
        Dim roleList As EntityList = GetContractRoles()
        Dim allowedList As EntityList = GetAllowableRoles()
        Dim defaultSelectedRoleTypes As String = "N"
        ' This is the same column that LoadRoleSelections sets to "Y", so the radio list can read
        ' those marks.
        Dim selectedColumn As String = DataNode.QualifyWithHash("dummy", "selected")
        Dim selector As MultiValueRadioList
        ' Values and descriptions pair by index: "N" is shown as Excluded and "Y" as Included.
        Dim selectionValues As String() = New String(1) {"N", "Y"}
        Dim selectionDescriptions As String() = New String(1) {"Excluded", "Included"}

        selector = New MultiValueRadioList(selectedPrompt, selectedKey, definition, isEditable, roleList, allowedList, defaultSelectedRoleTypes, selectedColumn, selectionValues, selectionDescriptions, Session, Me)

        selector.SetActive(False)

        AddField(selector)

    End Sub

    Protected Function GetAllowableRoles() As EntityList

        If AllowableRoles Is Nothing Then
            LoadRoleSelections()
        End If

        Return AllowableRoles

    End Function

    Protected Function GetContractRoles() As EntityList

        If ContractRoles Is Nothing Then
            LoadRoleSelections()
        End If

        Return ContractRoles

    End Function

    Private Sub LoadRoleSelections()
        ' Every role type is loaded here so that titles can be copied by key into the allowable
        ' list.
        Dim roleTypes As RoleTypeRepository = New RoleTypeRepository(Record.Owner, EntityList.QualifyListName("AllRoleTypes"))
        roleTypes.Load()

        ' This list is not loaded; entries are added only through RestoreKey in the loop below.
        AllowableRoles = New RoleTypeRepository(Record.Owner, EntityList.QualifyListName("AllowableRoles"))

        ContractRoles = CType(Record.GetItemValue(EntityList.QualifyListName("ContractRoles")), ContractRoleCollection)

        Dim contractType As ContractTypeRecord2
        ' The collection is limited to the contract's type id and then looked up by that same id
        ' as a string key.
        Dim contractTypes As ContractTypeCollection = New ContractTypeCollection(Record.Owner, EntityList.QualifyListName("ContractType"), CInt(Record.GetRawValue("contract_type_id")))

        contractTypes.Load()

        contractType = CType(contractTypes.GetByKey(Record.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)
        _selectedRoleTypes = CType(contractType.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)

        For Each contractRoletypeRow As DataFieldBase In _selectedRoleTypes.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_role", "sortingOrder"), True)
            Dim selected As String = "N"
            Dim selectionOption As String = "N"
            ' A role type with no selectionOption is treated as "N".
            If contractRoletypeRow.GetRecord().HasValue(DataNode.QualifyWithHash("cm_contract_type_role", "selectionOption")) Then
                selectionOption = contractRoletypeRow.GetRecord().GetStringOrEmpty(DataNode.QualifyWithHash("cm_contract_type_role", "selectionOption"))
                If selectionOption = "R" Then 'required
                    selected = "Y"
                End If
            End If

            ' Only options "Y" and "S" add the role type to the allowable list; "R" and "N" do
            ' not. For example, with option "S" the type is added, and if the contract already
            ' holds that role it is marked "Y".
            If selectionOption = "Y" Or selectionOption = "S" Then
                AllowableRoles.RestoreKey(contractRoletypeRow.GetKeyValue())

                ' include the role type title
                AllowableRoles.GetByKey(contractRoletypeRow.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("cm_role_type", "role_type_title"), roleTypes.GetByKey(contractRoletypeRow.GetKeyValue()).GetRecord().GetSourceTag())

                ' Allowed role types that the contract does not hold are left unmarked.
                If ContractRoles.ContainsKey(contractRoletypeRow.GetKeyValue()) Then
                    ContractRoles.GetByKey(contractRoletypeRow.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("dummy", "selected"), "Y")
                End If
            End If
        Next

    End Sub

    Public Overrides Sub OnReturned()

    End Sub
End Class

Friend NotInheritable Class ContractRolesSummary
    Inherits EditField

    Public ShowSummary As Boolean = True

    Public Sub New(ByVal dataRecord As DataNode, ByVal context As SessionContext, ByVal owner As ScreenBase)
        MyBase.New("", EntityList.QualifyListName("ContractRoles") & "Summary", dataRecord, True, context, owner)
    End Sub

    ''' <summary>
    ''' This field only produces output, so posted form data is ignored.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
    End Sub

    ''' <summary>
    ''' Both ApplyStyle and RenderEditor add the same hidden-input literal.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal container As WebControl)
        container.Controls.Add(CreateLiteral())
    End Sub

    Protected Overrides Sub RenderEditor(ByVal container As WebControl)
        container.Controls.Add(CreateLiteral())
    End Sub

    Private Function CreateLiteral() As Literal
        Dim result As Literal
        Dim summaryLiteral As Literal = New Literal()
        Dim fieldName As String = "role_id_list"
        summaryLiteral.Text = BuildHiddenInput(fieldName, BuildRoleList())
        result = summaryLiteral
        Return result
    End Function

    Private Function BuildRoleList() As String
        Dim result As String
        Dim roles As EntityList = CType(Entity.GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
        Dim roleText As String = ""
        Dim separator As String = ""
        For Each role As DataFieldBase In roles
            ' Builds "key|tag" pairs separated by commas, with no leading comma; for example,
            ' roles 5 and 7 with tags A and B give "5|A,7|B".
            roleText = roleText & separator & role.GetKeyValue() & "|" & role.GetRecord().GetSourceTag()
            separator = ","
        Next
        result = roleText
        Return result
    End Function

    Private Function BuildHiddenInput(ByVal fieldName As String, ByVal value As String) As String
        Dim result As String
        ' The value is attribute-encoded so that quotes in tags cannot end the attribute; both id
        ' and name become "sched_role_id_list".
        result = "<INPUT type=hidden id=sched_" & fieldName & " value=""" & HttpUtility.HtmlAttributeEncode(value) & """ name=sched_" & fieldName & ">"
        Return result
    End Function
End Class
