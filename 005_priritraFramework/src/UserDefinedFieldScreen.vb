''' <summary>
''' A picklist of user-defined text types, loaded from the AllTextTypes list when the screen is
''' built. Its columns are field name, entry mode, length and an action column. A select action with
''' key NEW opens a UserDefinedFieldPage in create mode on a new UserDefinedTextField. Any other key
''' opens the matching loaded record in edit mode. In both cases the page becomes the session's
''' template, and actions other than select do nothing.
''' </summary>
Friend Class UserDefinedFieldScreen
    Inherits PicklistControl

    Public Sub New(ByVal aParent As ScreenBase, ByVal aSession As SessionContext)
        MyBase.New(ContainerKind.TextType, DataNode.QualifyName("cm_text_type"), aParent, aSession)
        AddColumn(FieldKind2.Label, "", "Field Name")
        ' The Business Unit column is shown only in the Enterprise edition, so the column set
        ' depends on session policy.
        If Session.Policy.IsEnterpriseEdition() Then
            AddColumn(FieldKind2.Id, "bus_unit_id", "Business Unit")
        End If
        AddColumn(FieldKind2.Id, "entry_mode", "Entry Mode")
        AddColumn(FieldKind2.Id, "max_length", "Length")
        AddColumn(FieldKind2.Action, "", "")
        _records = New SelectableList(Session.GetCurrentConnection(), EntityList.QualifyListName("AllTextTypes"))
        _records.Load()
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "User Defined Field Selection Screen"
    End Function

    Protected Overrides Sub HandleAction(ByVal aRequest As System.Web.HttpRequest, ByVal aAction As String, ByVal aKey As String, ByVal aCaption As String)
        Dim lPage As UserDefinedFieldPage
        Dim lField As UserDefinedTextField

        Select Case aAction
            Case "select"
                Select Case aKey
                    Case "NEW"
                        lField = New UserDefinedTextField(Session.GetCurrentConnection())
                        lPage = New UserDefinedFieldPage(lField, Session, Me, ScreenMode.CreateNew)
                    Case Else
                        lPage = New UserDefinedFieldPage(_records.GetByKey(aKey).GetRecord(), Session, Me, ScreenMode.Edit)
                End Select
                Session.SetTemplate(lPage)
        End Select
    End Sub
End Class
