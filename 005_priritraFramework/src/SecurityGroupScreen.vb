''' <summary>
''' A picklist over sec_group that shows either security groups or business units, depending on the
''' group type passed in. For the Security type without an enterprise licence, the constructor sets
''' a status message and returns before storing the type, adding columns or loading records.
''' Otherwise it adds a name column, a business-unit lookup (enterprise edition only) and an action
''' column. It then loads groups, without the default group, filtered to match the type, or denies
''' access when the View lock is not visible. A "select" event opens GroupMaintenanceScreen as the
''' template: "NEW" creates a record with is_bus_unit "N" or "Y", and any other key edits that
''' record.
''' </summary>
Friend NotInheritable Class SecurityGroupScreen
    Inherits PicklistControl
    Private mv_enuSecurityAccessType As GroupMaintenanceScreen.GroupType

    Public Sub New(ByVal a_objParent As ScreenBase, ByVal a_objPortal As SessionContext, ByVal a_enuSecurityAccessType As GroupMaintenanceScreen.GroupType)
        MyBase.New(ContainerKind.Table, DataNode.QualifyName("sec_group"), a_objParent, a_objPortal)

        If a_enuSecurityAccessType = GroupMaintenanceScreen.GroupType.Security And Not Session.Policy.CheckEnterpriseLicence() Then
            SetStatusMessage("Your licence does not allow for customising security groups")
            Exit Sub
        End If

        mv_enuSecurityAccessType = a_enuSecurityAccessType

        If mv_enuSecurityAccessType = GroupMaintenanceScreen.GroupType.Security Then
            AddColumn(FieldKind2.Description, "", "Security Group Name")
        Else
            AddColumn(FieldKind2.Description, "", "Business Unit Name")
        End If
        If Session.Policy.IsEnterpriseEdition() Then
            AddColumn(FieldKind2.Lookup, "bus_unit_id", "Business Unit")
        End If
        AddColumn(FieldKind2.Action, "", "Action")

        Dim strModifier As String = DataNode.QualifyName("sec_group") & "/locks/View"

        If a_objPortal.Options.controlVisible(strModifier, "", 0) Then
            Dim objStatus As New SecurityGroup(Session.GetCurrentConnection(), EntityList.QualifyListName("BusUnitGroups"), a_objPortal.Options.GetValidLists(strModifier, ""), SecurityGroup.GroupScope.Lookup)
            objStatus.ExcludeDefaultGroup()
            If mv_enuSecurityAccessType = GroupMaintenanceScreen.GroupType.Security Then
                objStatus.FilterNotBusUnit()
            Else
                objStatus.FilterBusUnit()
            End If
            _records = objStatus
            _records.Load()
        Else
            DenyAccess()
        End If
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal a_objTitleControl As System.Web.UI.WebControls.WebControl)
        MyBase.AddScreenContent(a_objTitleControl)
    End Sub
    Protected Overrides Sub ProcessEvent(ByVal a_objRequest As System.Web.HttpRequest, ByVal a_objResponse As System.Web.HttpResponse, ByVal a_sAccessMethod As String, ByVal a_sAttributes As String, ByVal a_strAppPath As String)
        MyBase.ProcessEvent(a_objRequest, a_objResponse, a_sAccessMethod, a_sAttributes, a_strAppPath)
    End Sub

    Protected Overrides Sub OnChildReturn(ByVal a_objParent As ScreenBase)
        NavigateBack()
    End Sub

    Public Overrides Function GetScreenTitle() As String
        If mv_enuSecurityAccessType = GroupMaintenanceScreen.GroupType.Security Then
            Return "Security Group Selection Screen"
        Else
            Return "Business Unit Selection Screen"
        End If
    End Function

    Protected Overrides Sub HandleAction(ByVal a_objRequest As System.Web.HttpRequest, ByVal p_objEvent As String, ByVal p_objEventObject As String, ByVal p_objEventExtra As String)

        Dim strEvent As String = p_objEvent
        Dim strEventObject As String = p_objEventObject

        If strEvent = "select" Then
            Dim objBusGroup As GroupMaintenanceScreen
            If strEventObject = "NEW" Then
                Dim objDR As New SecurityGroupTable(Session.GetCurrentConnection())
                If mv_enuSecurityAccessType = GroupMaintenanceScreen.GroupType.Security Then
                    objDR.SetValue("is_bus_unit", "N")
                Else
                    objDR.SetValue("is_bus_unit", "Y")
                End If
                objBusGroup = New GroupMaintenanceScreen(objDR, Session, Me, ScreenMode.CreateNew)
            Else
                objBusGroup = New GroupMaintenanceScreen(_records.GetByKey(p_objEventObject).GetRecord(), Session, Me, ScreenMode.Edit)
            End If
            Session.SetTemplate(objBusGroup)
        End If

    End Sub

    Protected Overrides Function HasUserLicenceLimit() As Boolean

        Return False

    End Function

End Class
