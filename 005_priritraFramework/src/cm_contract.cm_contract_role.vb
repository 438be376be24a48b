' Provides the edit field that lets a contract role be filled by an internal user or a
' counterparty contact, plus record classes, a field base class and a menu screen used alongside
' it. ContractRoleControl asks RoleType which kinds the role type allows, writes a SELECT named
' from the qualified role_ns key and the role type id, and on post reads that same name back to
' store a qualified table key in role_ns. ContractTypeRoleEntity and ContractTypeTextEntity
' declare their key columns and register their definitions when added. EntityField holds one value
' and can write it as XML or as an OleDb parameter. MainMenuRenderer lists menu items that pass
' their lock check and sends events to registered handlers first.
Imports System.Web
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Data.OleDb

''' <summary>
''' This class needs the Contract Type Role Type information populated before it can set up its user interface
''' </summary>
''' <remarks>
''' Control should be populated with the Role_NS field
''' </remarks>
Friend NotInheritable Class ContractRoleControl
    Inherits EditField

    ''' <summary>
    ''' fieldName, node, isMandatory, sessionContext and screen go to the base, with the qualified
    ''' role_ns key placed second as the field's data key; isReadOnly is not forwarded.
    ''' </summary>
    Public Sub New(ByVal fieldName As String, ByVal node As DataNode, ByVal isReadOnly As Boolean, ByVal isMandatory As Boolean, ByVal sessionContext As SessionContext, ByVal screen As ScreenBase)
        MyBase.New(fieldName, DataNode.QualifyWithHash("cm_contract_role", "role_ns"), node, isMandatory, sessionContext, screen)
    End Sub

    ''' <summary>
    ''' Reads the posted role selection and puts the matching field into the role_ns value of the entity.
    ''' </summary>
    ''' <param name="Request">The request that holds the posted form.</param>
    Public Overrides Sub LoadPostedValue(ByVal [Request] As System.Web.HttpRequest)
        Dim frm As Collections.Specialized.NameValueCollection = Request.Form
        ' The form key must equal the name BuildSelectHtml writes, "edit_" plus the qualified
        ' role_ns key plus "_" plus the role type id, so role type 7 reads "edit_<key>_7"; the id
        ' suffix keeps several role controls on one form apart.
        Dim selection As String = frm("edit_" & DataNode.QualifyWithHash("cm_contract_role", "role_ns") & "_" & GetRoleTypeId().ToString())
        ' A missing field gives Nothing and an unknown word matches no case, so role_ns keeps its
        ' previous value; otherwise role_ns gets the qualified key of the column that holds the
        ' role's holder, not the word itself.
        Select Case selection
            Case "USER"
                Entity.SetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns"), DataNode.QualifyWithHash("sec_user", "user_id"))
            Case "CONTACT"
                Entity.SetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns"), DataNode.QualifyWithHash("co_contact", "contact_id"))
            Case "WORKFLOW"
                Entity.SetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns"), DataNode.QualifyWithHash("wf_role", "role_id"))
        End Select
    End Sub

    ''' <summary>
    ''' Read-only display: writes into the control directly when it is a TableCell, otherwise nests
    ''' a one-row, one-cell table inside it.
    ''' </summary>
    Public Overrides Sub ApplyStyle(control As System.Web.UI.WebControls.WebControl)
        Dim TD As TableCell
        If TypeOf control Is TableCell Then
            TD = control
        Else
            Dim tbl As New Table
            control.Controls.Add(tbl)

            Dim tr As New TableRow
            tbl.Rows.Add(tr)

            TD = New TableCell
            tr.Cells.Add(TD)
        End If

        ' The NotAllowedValueKey class marks the cell as not editable, and NOBR keeps the decoded
        ' role_ns text on one line.
        TD.CssClass = EditField.NotAllowedValueKey
        TD.Text = "<NOBR>" & Entity.GetDecodedString("role_ns") & "</NOBR>"
    End Sub

    Protected Overrides Sub RenderEditor(ByVal ctrlParent As WebControl)
        Dim SelectionType As String = ""
        Dim lit As Literal
        Dim hasUser As Boolean
        Dim hasContact As Boolean
        ' The two lists are kept in step, so entry i of one is the label for entry i of the other;
        ' BuildSelectHtml relies on that pairing.
        Dim v_RoleSelection_NV As New List(Of String) ' contains name values of the role selection
        Dim v_RoleSelection_Str As New List(Of String) ' contains string display values of the role selection
        hasUser = False
        hasContact = False

        ' Each check queries RoleType on the current connection, so a role type can yield two
        ' options, one, or none.
        If RoleType.IsUserRoleFor(GetRoleTypeId(), Context.GetCurrentConnection()) Then
            v_RoleSelection_NV.Add("USER")
            v_RoleSelection_Str.Add("Internal User")
            hasUser = True
        End If

        If RoleType.IsContactRoleFor(GetRoleTypeId(), Context.GetCurrentConnection()) Then
            v_RoleSelection_NV.Add("CONTACT")
            v_RoleSelection_Str.Add("Counterparty Contact")
            hasContact = True
        End If

        ' An unset role_ns defaults to the user key when users are allowed, else to the contact
        ' key; if neither is allowed it stays unset and SelectionType stays empty.
        If Not Entity.HasNamedValue("role_ns") Then
            If hasUser Then
                Entity.SetValue("role_ns", DataNode.QualifyWithHash("sec_user", "user_id"))
            ElseIf hasContact Then
                Entity.SetValue("role_ns", DataNode.QualifyWithHash("co_contact", "contact_id"))
            End If
        End If
        ' This maps the stored key back to its option word, the reverse of LoadPostedValue; the
        ' wf_role key gives WORKFLOW, which matches none of the options built above, so no option
        ' is marked selected.
        If Entity.HasNamedValue("role_ns") Then
            Dim roleValue As String
            roleValue = Convert.ToString(Entity.GetRawValue("role_ns"))
            If roleValue = DataNode.QualifyWithHash("sec_user", "user_id") Then
                SelectionType = "USER"
            ElseIf roleValue = DataNode.QualifyWithHash("co_contact", "contact_id") Then
                SelectionType = "CONTACT"
            ElseIf roleValue = DataNode.QualifyWithHash("wf_role", "role_id") Then
                SelectionType = "WORKFLOW"
            End If
        End If

        'Create your web control
        lit = New Literal
        ' The onchange script also passes the page element whose id is "roleselector" followed by
        ' the role type id. That id has to use the same role type id as the select.
        lit.Text = BuildSelectHtml(DataNode.QualifyWithHash("cm_contract_role", "role_ns"), SelectionType, v_RoleSelection_NV.ToArray, v_RoleSelection_Str.ToArray(), _
            "doContractRoleSelectionChange(this,document.getElementById(""roleselector" & GetRoleTypeId().ToString & """));")
        ctrlParent.Controls.Add(lit)

    End Sub

    ''' <summary>
    ''' Creates the selector based on the selectValues, selectionValue, selectionLabels
    ''' </summary>
    ''' <param name="name">Provides name attribute for the particular effect.  
    ''' Can be used by JavaScript function to access the controls on screen</param>
    ''' <param name="selectionValue">Points to particular selected function on SELECT /OPTION control</param>
    ''' <param name="selectionValues">Holds the underlying "value" of each OPTION</param>
    ''' <param name="selectionLabels">Holds the displayed "text" of each OPTION</param>
    ''' <param name="onchangeScript">Holds the JavaScript on onChange event of the control</param>
    ''' <returns>String - this is the HTML Select/Option control with the relevant selection highlighted</returns>
    Protected Function BuildSelectHtml(ByVal name As String, ByVal selectionValue As String, _
                                        ByVal selectionValues() As String, ByVal selectionLabels() As String, _
                                        ByVal onchangeScript As String) As String
        ' 500 is only the starting capacity; the builder grows as options are appended.
        Dim v_Selector_Str As New Text.StringBuilder(500) ' use to build up the SELECT/OPTION control
        Dim v_SelectorString As String ' will hold the completed control
        Dim varValue As String ' will be the variable on the OPTION
        Dim varDesc As String ' will be the variable on the OPTION
        With v_Selector_Str
            .Append("<SELECT") 'Start HTML Select Box definition
            ' Name and id are the same string and use the same role type id as LoadPostedValue,
            ' which reads the posted value by this name.
            .Append(" name=" & "edit_" & name & "_" & GetRoleTypeId.ToString)
            .Append(" id=" & "edit_" & name & "_" & GetRoleTypeId.ToString)
            .Append(" class=" & EditField.ValueKey)
            ' An empty script leaves out the onchange attribute altogether.
            If onchangeScript.Length > 0 Then
                .Append(" onchange=" & onchangeScript)
            End If
            .Append(">")
            For Each varValue In selectionValues
                ' The label is found by the value's position, so the label array must be at least
                ' as long; with duplicate values IndexOf returns the first match and both options
                ' get the first label.
                varDesc = selectionLabels(Array.IndexOf(selectionValues, varValue))
                .Append("<OPTION") 'Start HTML Option Control definition
                .Append(" value=" & varValue)
                ' Only an exact match is marked selected, so an empty selectionValue marks none
                ' and the browser shows the first option.
                If varValue = selectionValue Then
                    .Append(" selected")
                End If
                .Append(">")
                .Append(varDesc) 'HTML Option Control sent to browser.
                .Append("</OPTION>") 'End definition for this HTML Option Box
            Next
            .Append("</SELECT>") 'End definition for HTML Select Box

        End With

        v_SelectorString = v_Selector_Str.ToString
        Return v_SelectorString
    End Function

    Protected Function GetRoleTypeId() As Integer
        ' Converts role_type_id from the entity; a Nothing value converts to 0, giving ids ending
        ' in "_0".
        Dim intRetVal As Integer = CType(Entity.GetItemValue(DataNode.QualifyWithHash("cm_contract_role", "role_type_id")), Integer)
        Return intRetVal

    End Function

End Class

''' <summary>
''' Corresponds to the cm_contract_type_role table
''' </summary>
Friend NotInheritable Class ContractTypeRoleEntity
    Inherits DataNode

    ''' <summary>
    ''' A new, empty record starts in the Bof state.
    ''' </summary>
    Public Sub New(ByVal p_mgr As DbConnectionSettings)
        MyBase.New(p_mgr)
        State = RecordState.Bof
    End Sub
    ''' <summary>
    ''' Loads the columns of the reader's current row, so the reader must already be positioned on a
    ''' row.
    ''' </summary>
    Public Sub New(ByVal p_mgr As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_mgr)
        State = RecordState.Reader
        LoadFromReader(p_reader)
    End Sub
    Protected Overrides Function GetItemName() As String
        Return "cm_contract_type_role"
    End Function
    Public Overrides Function GetKind() As String
        Return "Contract Type Role"
    End Function
    Public Overrides Function GetSourceTag() As String
        Return MyBase.GetDecodedString("role_type_id")
    End Function
    ''' <summary>
    ''' The record is identified by contract_type_id together with role_type_id.
    ''' </summary>
    Public Overrides Function GetPathParts() As String()
        Dim k(1) As String
        k(0) = "contract_type_id"
        k(1) = "role_type_id"
        Return k
    End Function
    ''' <summary>
    ''' k(-1) declares a zero-length array, so no path segments are given.
    ''' </summary>
    Public Overrides Function GetPathSegments() As String()
        Dim k(-1) As String
        Return k
    End Function
    Public Overrides Sub OnInitialized()
        ' Registers a UniqueKeyAllocator that pairs the parent contract type's contract_type_id
        ' with this table's contract_type_id.
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract_type", "contract_type_id"), DataNode.QualifyWithHash("cm_contract_type_role", "contract_type_id")))
    End Sub
    Public Overrides Sub OnItemAdded()
        ' Definitions are registered when the record is added: role type name resolution on
        ' role_type_id, the contract type status loader and the selection option field.
        Me.RegisterDefinition(New RoleTypeNameResolver(Me.GetItemName(), "role_type_id"))
        Me.RegisterDefinition(New ContractTypeStatusLoader(GetItemName()))
        RegisterDefinition(New SelectionOptionField(GetItemName()))
    End Sub
End Class

''' <summary>
''' Corresponds to the cm_contract_type_text table
''' </summary>
Friend NotInheritable Class ContractTypeTextEntity
    Inherits DataNode

    Public Sub New(ByVal p_mgr As DbConnectionSettings)
        MyBase.New(p_mgr)
        State = RecordState.Bof
    End Sub

    ''' <summary>
    ''' Same as the other constructor but in the Reader state, filling columns from the reader's
    ''' current row.
    ''' </summary>
    Public Sub New(ByVal p_mgr As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_mgr)
        State = RecordState.Reader
        LoadFromReader(p_reader)
    End Sub
    Public Overrides Function GetKind() As String
        Return "Contract Type Text"
    End Function
    Protected Overrides Function GetItemName() As String
        Return "cm_contract_type_text"
    End Function

    ''' <summary>
    ''' The source tag is the decoded text type id, as the role record uses the role type id.
    ''' </summary>
    Public Overrides Function GetSourceTag() As String
        Return MyBase.GetDecodedString("text_type_id")
    End Function
    ''' <summary>
    ''' Keyed by contract_type_id together with text_type_id.
    ''' </summary>
    Public Overrides Function GetPathParts() As String()
        Dim k(1) As String
        k(0) = "contract_type_id"
        k(1) = "text_type_id"
        Return k
    End Function
    Public Overrides Function GetPathSegments() As String()
        Dim k(-1) As String
        Return k
    End Function
    Public Overrides Sub OnInitialized()
        ' Pairs the parent contract type key with this table's contract_type_id, as
        ' ContractTypeRoleEntity does.
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract_type", "contract_type_id"), DataNode.QualifyWithHash("cm_contract_type_text", "contract_type_id")))
    End Sub
    Public Overrides Sub OnItemAdded()
        Me.RegisterDefinition(New ContractTypeStatusLoader(Me.GetItemName()))
        Me.RegisterDefinition(New SelectionOptionField(GetItemName()))
        RegisterDefinition(New TextTypeLookup(GetItemName(), "text_type_id"))
    End Sub
End Class

''' <summary>
''' Base for one named value: subclasses define XML loading, cloning for a new parent and value
''' text, while this class provides XML output and an OleDb parameter.
''' </summary>
Friend MustInherit Class EntityField
    Public FieldName As String
    Protected _fieldValue As Object
    Public _owner As DataNode
    ''' <summary>
    ''' Stays None for fields built from a name and value; the XML constructor sets it to the
    ''' settings' provider.
    ''' </summary>
    Public _fieldState As DbConnectionSettings.ProviderKind = DbConnectionSettings.ProviderKind.None

    Public MustOverride Sub LoadFromXml(ByVal settings As DbConnectionSettings, ByVal node As XmlNode)
    Public MustOverride Function CloneForParent(ByVal parent As DataNode) As EntityField
    Public MustOverride Function BuildValueText(ByVal parent As DataNode) As String

    Public Sub New(ByVal name As String, ByVal value As Object)
        FieldName = name
        SetValue(value)
    End Sub

    ''' <summary>
    ''' LoadFromXml runs inside the base constructor, before the subclass's field initialisers and
    ''' constructor body, so an override must not depend on them.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal node As XmlNode)
        LoadFromXml(settings, node)
        _fieldState = settings.Provider
    End Sub

    Public Overridable Function AppendXmlTo(ByVal parentNode As XmlNode) As XmlNode
        Dim doc As XmlDocument = parentNode.OwnerDocument
        ' The element's local name is the last token of FieldName and its namespace URI is the
        ' full FieldName.
        Dim node As XmlNode = parentNode.AppendChild(doc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(Me.FieldName), FieldName))
        ' A Nothing value throws here, because ToString is called on the result of GetValue.
        node.InnerText = GetValue().ToString()
        ' The DMPropertyType attribute records the runtime type name of the field class.
        Dim attr As XmlAttribute = parentNode.OwnerDocument.CreateAttribute("DMPropertyType")
        attr.InnerText = Me.GetType().ToString()
        node.Attributes.Append(attr)
        Return node
    End Function

    ''' <summary>
    ''' Same output as AppendXmlTo, but in a new document of its own; ToString returns its OuterXml.
    ''' </summary>
    Public Overridable Function ToXmlNode() As XmlNode
        Dim doc As New XmlDocument
        Dim node As XmlNode = doc.AppendChild(doc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(Me.FieldName), FieldName))
        node.InnerText = GetValue().ToString()
        Dim attr As XmlAttribute = doc.CreateAttribute("DMPropertyType")
        attr.InnerText = Me.GetType().ToString()
        node.Attributes.Append(attr)
        Return node
    End Function

    Public Overrides Function ToString() As String
        Return Me.ToXmlNode().OuterXml
    End Function

    Public Overridable Function GetValue() As Object
        Return Me._fieldValue
    End Function

    Public Overridable Sub SetValue(ByVal value As Object)
        Me._fieldValue = value
    End Sub

    Public Overridable Function GetValueText() As String
        Return Me.GetValue().ToString()
    End Function

    ''' <summary>
    ''' The base class always reports clean; subclasses can override this.
    ''' </summary>
    Public Overridable Function IsDirty() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The parameter is named by the last token of FieldName, and a Nothing value is sent as
    ''' DBNull.
    ''' </summary>
    Public Overridable Function CreateParameter() As OleDbParameter
        Dim param As New OleDbParameter
        param.ParameterName = DataNode.GetLastToken(Me.FieldName)
        If Me.GetValue() Is Nothing Then
            param.Value = DBNull.Value
        Else
            param.Value = GetValue()
        End If
        Return param
    End Function
End Class

Friend NotInheritable Class MainMenuRenderer
    Inherits ScreenBase

    ''' <summary>
    ''' Menu whose items are listed and whose source tag is the screen title.
    ''' </summary>
    Protected _menuSource As MenuContract

    Public Sub New(ByVal menu As MenuContract, ByVal sessionContext As SessionContext)
        MyBase.New(sessionContext)
        _menuSource = menu
    End Sub

    Public Sub New(ByVal menu As MenuContract, ByVal parent As ScreenBase, ByVal sessionContext As SessionContext)
        MyBase.New(parent, sessionContext)
        _menuSource = menu
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal container As WebControl)
        Dim item As MenuItemRecord
        Dim menuItem As AppMenuItem
        Dim tbl As New Table
        container.Controls.Add(tbl)
        Dim lockName As String = ""
        ' Items come back ordered by the qualified menu_item_no column before rows are built.
        For Each menuItem In _menuSource.GetMenuItems().GetSortedBy(DataNode.QualifyWithHash("app_menu_item", "menu_item_no"), True)
            item = CType(menuItem.GetRecord(), MenuItemRecord)
            ' An InvalidCastException from reading lock_ns is treated as having no lock.
            Try
                lockName = item.GetText("lock_ns")
            Catch ex As InvalidCastException
                lockName = ""
            End Try
            ' Or does not short-circuit, so controlVisible is evaluated even when lockName is empty. An item
            ' with no lock is always shown.
            If lockName = "" Or Session.Options.controlVisible(lockName, "", 0) Then
                Dim td As New TableCell
                td.CssClass = "mainmenucell"
                Dim tr As New TableRow
                tr.Controls.Add(td)
                tbl.Controls.Add(tr)
                ' Each visible item gets its own row with one cell holding a MenuButton.
                Dim btn As New MenuButton(New MenuItem2(item))
                td.Controls.Add(btn)
            End If
        Next
    End Sub

    Protected Overrides Sub ProcessEvent(ByVal request As HttpRequest, ByVal response As HttpResponse, ByVal eventName As String, ByVal eventArg As String, ByVal eventData As String)
        Dim handled As Boolean
        Dim handler As RequestHandler = Nothing
        handled = False
        ' A handler in the session's PropertyRegistry under the event name takes precedence over
        ' the built-in "menu" and "return" events.
        If Me.Session.PropertyRegistry.ContainsKey(eventName) Then
            handler = CType(Me.Session.PropertyRegistry(eventName), RequestHandler)
            handled = True
        Else
            Dim menu As MenuContract
            Dim screen As MainMenuRenderer
            Select Case eventName
                Case "menu"
                    ' eventArg must be numeric for CInt; the submenu screen keeps this screen as
                    ' parent and becomes the session's template.
                    menu = Session.Policy.FindMenuById(CInt(eventArg))
                    screen = New MainMenuRenderer(menu, Me, Session)
                    Session.SetTemplate(screen)
                Case "return"
                    NavigateBack()
            End Select
        End If
        If handled Then
            ' Any other event name that is not registered is ignored.
            handler.ProcessRequest(request, eventName, eventArg, eventData, Session, Me, False)
        End If
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return Me._menuSource.GetSourceTag()
    End Function

    ''' <summary>
    ''' Left empty, so this screen takes no action here.
    ''' </summary>
    Protected Overrides Sub SetFullWidth(ByVal container As WebControl)
    End Sub

    ''' <summary>
    ''' Both counter overrides return False, so this screen neither shows nor checks a screen
    ''' counter.
    ''' </summary>
    Protected Overrides Function ShowScreenCounter() As Boolean
        Return False
    End Function

    Protected Overrides Function ValidatesScreenCounter() As Boolean
        Return False
    End Function
End Class
