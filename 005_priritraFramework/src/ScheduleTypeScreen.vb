''' <summary>
''' Builds the schedule type edit form: title, description, a single-date flag and a default
''' reminder message. The enterprise edition also gets a business-unit choice. Fields appear in the
''' order they are added, and detail actions are ignored.
''' </summary>
Friend NotInheritable Class ScheduleTypeScreen
    Inherits EditScreen

    Protected BusinessUnitList As BusUnitList

    Public Sub New(ByVal record As DataNode, ByVal context As SessionContext, ByVal parent As ScreenBase, ByVal mode As ScreenMode)
        MyBase.New(record, context, parent, mode)
    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal request As System.Web.HttpRequest, ByVal strActionCode As String, ByVal strActionRef As String, ByVal strActionArgument As String)
    End Sub

    Public Overrides Sub InitializeScreen()
        MyBase.AddField(New TextFieldControl("Title", DataNode.QualifyWithHash("wf_sched_type", "sched_type_title"), Me.Record, True, 50, Me.Session, Me))

        MyBase.AddField(New EditableField("Description", DataNode.QualifyWithHash("wf_sched_type", "sched_type_descr"), Me.Record, True, 0, Me.Session, Me))

        If Me.Session.Policy.IsEnterpriseEdition() Then
            Dim action As String = ""
            ' The lock path follows the screen's default mode, so Edit gives ".../locks/Edit"; any
            ' other mode leaves the action as "".
            Dim currentAction As ScreenMode = Me.DefaultMode
            Select Case currentAction
                Case ScreenMode.CreateNew
                    action = Me.Definition.GetNamespacedName() + "/locks/Add"
                    Exit Select
                Case ScreenMode.DisplayOnly
                    action = Me.Definition.GetNamespacedName() + "/locks/View"
                    Exit Select
                Case ScreenMode.Edit
                    action = Me.Definition.GetNamespacedName() + "/locks/Edit"
                    Exit Select
            End Select

            ' Business units are limited to those valid for that lock action, then narrowed by the
            ' session options. The default group is excluded, and the list is loaded before the
            ' selection field uses it.
            Me.BusinessUnitList = New BusUnitList(Me.Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Me.Session.Options.GetValidLists(action, ""), SecurityGroup.GroupScope.All)
            Me.BusinessUnitList.AddLimitingExpression(Me.Session.Options, True)
            Me.BusinessUnitList.ExcludeDefaultGroup()
            Me.BusinessUnitList.Load()

            MyBase.AddField(New SelectionField("Business Unit", DataNode.QualifyWithHash("wf_sched_type", "bus_unit_id"), Me.Record, True, Me.BusinessUnitList, Me.Session, Me))
        End If

        MyBase.AddField(New YesNoField("Single Date Only?", DataNode.QualifyWithHash("wf_sched_type", "simple_date"), Me.Record, True, Me.Session, Me))

        MyBase.AddField(New EditableField("Default Reminder Message", DataNode.QualifyWithHash("wf_sched_type", "default_reminder_text"), Me.Record, True, 0, Me.Session, Me))

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Schedule Type Maintenance Screen"
    End Function

End Class
