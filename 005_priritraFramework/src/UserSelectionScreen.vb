''' <summary>
''' List of users, that allows the user to select a user for editing or to create a new one
''' </summary>
Friend NotInheritable Class UserSelectionScreen
    Inherits PicklistControl

    ''' <summary>
    ''' constructor
    ''' </summary>
    Public Sub New(ByVal aParent As ScreenBase, ByVal aSession As SessionContext)

        ' A read-only picklist over sec_user. Columns appear in the order they are added, and the
        ' business unit column exists only in the enterprise edition.
        MyBase.New(ContainerKind.Read, DataNode.QualifyName("sec_user"), aParent, aSession)

        Me.AddColumn(FieldKind2.Hidden, "", "Full Name")
        Me.AddColumn(FieldKind2.Data, "login", "Login ID")
        If Session.Policy.IsEnterpriseEdition() Then
            Me.AddColumn(FieldKind2.Data, "bus_unit_id", "Business Unit")
        End If
        Me.AddColumn(FieldKind2.Data, "user_email", "Email")

        ' The final column has no field or heading and is the edit column.
        Me.AddColumn(FieldKind2.Edit, "", "")

        Dim formId As String = DataNode.QualifyName("sec_user") & "/locks/View"

        ' Users load only when the sec_user view lock is visible to the session, limited to the
        ' lists valid for that form id. Otherwise DenyAccess runs and no records load.
        If (aSession.Options.controlVisible(formId, "", 0)) Then
            Me._records = New SecUserList(Session.GetCurrentConnection(), _
                EntityList.QualifyListName("BusUnitUsers"), aSession.Options.GetValidLists(formId, ""))
            Me._records.Load()
        Else
            ' enforce permissions
            Me.DenyAccess()
        End If


    End Sub

    Protected Overrides Sub AddScreenContent(ByVal aContainer As System.Web.UI.WebControls.WebControl)
        MyBase.AddScreenContent(aContainer)

    End Sub

    Protected Overrides Sub ProcessEvent(ByVal httpRequest As System.Web.HttpRequest, ByVal httpResponse As System.Web.HttpResponse, ByVal rowId As String, ByVal sortExpression As String, ByVal sortDirection As String)
        MyBase.ProcessEvent(httpRequest, httpResponse, rowId, sortExpression, sortDirection)
    End Sub

    Protected Overrides Sub OnChildReturn(ByVal aChild As ScreenBase)
        ' Returning from a child screen navigates back instead of reloading this list.
        Me.NavigateBack()
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "User Selection Screen"
    End Function

    Protected Overrides Sub HandleAction(ByVal httpRequest As System.Web.HttpRequest, ByVal arg As String, ByVal eventTarget As String, ByVal eventArgument As String)

        Dim objForm As UserMaintenanceScreen = Nothing
        Dim strAction As String

        strAction = arg
        Select Case strAction
            Case "select"
                ' The "NEW" target creates a user prefilled with the session's own business unit.
                ' Any other target is looked up in the loaded list; one that is not there is ignored.
                If eventTarget = "NEW" Then
                    Dim objUser As New UserRecord2(Session.GetCurrentConnection())
                    ' A new user starts with the session's own business unit id, taken as a raw
                    ' value.
                    objUser.SetValue("bus_unit_id", Session.Options.GetRawValue("bus_unit_id"))
                    objForm = New UserMaintenanceScreen(objUser, Session, Me, ScreenMode.CreateNew)
                ElseIf Me._records.ContainsKey(eventTarget) Then
                    ' The found row's record is cast to UserRecord2 and opened in edit mode with
                    ' this screen as its parent.
                    objForm = New UserMaintenanceScreen(CType(Me._records.GetByKey(eventTarget).GetRecord(), UserRecord2), Session, Me, ScreenMode.Edit)
                End If

                If objForm IsNot Nothing Then
                    Session.SetTemplate(objForm)
                End If
        End Select
    End Sub

    Protected Overrides Function HasUserLicenceLimit() As Boolean
        ' HasUserLicenceLimit is False for this screen.
        Return False
    End Function
End Class
