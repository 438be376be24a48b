''' <summary>
''' Pick list of all role types that opens a maintenance screen for the chosen type or for a new
''' one. The constructor defines the columns and loads every role type into _records. HandleAction
''' records in IsNew whether a new type was requested. OnChildReturn uses that flag once, after a
''' create, to give the returning child a RoleListPage as its parent.
''' </summary>
Friend NotInheritable Class RoleTypeListScreen
    Inherits PicklistControl

    Protected IsNew As Boolean = False

    Public Sub New(ByVal parentScreen As ScreenBase, ByVal context As SessionContext)
        MyBase.New(ContainerKind.None, DataNode.QualifyName("cm_role_type"), parentScreen, context)

        ' The first column is a link with no bound field, and the last is an unlabeled action
        ' column.
        MyBase.AddColumn(FieldKind2.Link, "", "Role Type")
        MyBase.AddColumn(FieldKind2.Text, "role_ns", "Source")
        ' The Business Unit column appears only when Session.Policy.IsEnterpriseEdition() returns True.
        If Session.Policy.IsEnterpriseEdition() Then
            MyBase.AddColumn(FieldKind2.Text, "bus_unit_id", "Business Unit")
        End If
        MyBase.AddColumn(FieldKind2.Action, "", "")
        MyBase._records = New RoleTypeRepository(Session.GetCurrentConnection(), EntityList.QualifyListName("AllRoleTypes"))
        _records.Load()

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Role Type Selection Screen"
    End Function

    Protected Overrides Sub HandleAction(ByVal httpreq As System.Web.HttpRequest, ByVal strKey As String, ByVal strValue As String, ByVal strExtra As String)
        Select Case strKey
            Case "select"
                Dim maintenanceScreen As RoleTypeMaintenanceScreen
                Select Case strValue
                    ' "NEW" is the selection value for creating a type. Any other value is looked
                    ' up as a key in _records.
                    Case "NEW" 'selected create new
                        IsNew = True
                        Dim newRoleType As RoleType = New RoleType(Session.GetCurrentConnection())
                        maintenanceScreen = New RoleTypeMaintenanceScreen(newRoleType, Session, Me, ScreenMode.CreateNew)
                    Case Else 'selected existing type
                        IsNew = False
                        maintenanceScreen = New RoleTypeMaintenanceScreen(_records.GetByKey(strValue).GetRecord(), Session, Me, ScreenMode.Edit)
                End Select
                Session.SetTemplate(maintenanceScreen)
        End Select
    End Sub

    Protected Overrides Sub OnChildReturn(ByVal childScreen As ScreenBase)
        If IsNew Then
            ' The flag is cleared first so later returns leave the child's parent alone. The new
            ' ObjectDefinition is marked Detached.
            IsNew = False
            Dim roleTypeDefinition As ObjectDefinition = New ObjectDefinition(Session.GetCurrentConnection(), "cm_role_type")
            roleTypeDefinition.State = RecordState.Detached
            childScreen.Parent = New RoleListPage(roleTypeDefinition, Session, Me, ScreenMode.Edit)
        End If
    End Sub

End Class
