' Builds the edit screen for cm_role_type records, with the toolbar hidden. InitializeScreen adds
' title, description and source fields. In the enterprise edition only, it adds a business unit
' choice limited to the units allowed by the lock code for the screen's mode. An escalation order
' field is added only when the record's order is above zero.
Imports System.Web

#Region " Customization points "

Friend NotInheritable Class RoleTypeMaintenanceScreen
  Inherits EditScreen

  Protected RestrictedUnits As BusUnitList

  Public Sub New(ByVal pRecord As DataNode, ByVal pSession As SessionContext, ByVal pParent As ScreenBase, ByVal pMode As ScreenMode)
    MyBase.New(pRecord, pSession, pParent, pMode)
    ShowToolbar = False
  End Sub

#Region " Methods "

  ''' <summary>
  ''' Empty override, so detail actions posted to this screen are ignored.
  ''' </summary>
  Protected Overrides Sub ProcessDetailAction(ByVal pRequest As HttpRequest, ByVal pAction As String, ByVal pKey As String, ByVal pValue As String)
  End Sub

  Public Overrides Sub InitializeScreen()
    Dim appCode As String

    AddField(New TextFieldControl("Title", DataNode.QualifyWithHash("cm_role_type", "role_type_title"), Record, True, 50, Session, Me))

    AddField(New EditableField("Description", DataNode.QualifyWithHash("cm_role_type", "role_type_descr"), Record, True, 0, Session, Me))

    ' The stored values are the user and contact key namespaces, shown as 'Internal User' and
    ' 'Counterparty Contact' in the same order.
    AddField(New SelectionField("Source", DataNode.QualifyWithHash("cm_role_type", "role_ns"), Record, True, New String() {DataNode.QualifyWithHash("sec_user", "user_id"), DataNode.QualifyWithHash("co_contact", "contact_id")}, New String() {"Internal User", "Counterparty Contact"}, Session, Me))


    If Session.Policy.IsEnterpriseEdition() Then

      ' appCode stays empty for any mode other than these three and is still passed to
      ' Session.Options.GetValidLists.
      appCode = ""
      ' Each mode maps to a lock path under the definition's namespaced name, so Edit gives
      ' 'name/locks/Edit'.
      Select Case DefaultMode

        Case ScreenMode.CreateNew
          appCode = Definition.GetNamespacedName() & "/locks/Add"

        Case ScreenMode.DisplayOnly
          appCode = Definition.GetNamespacedName() & "/locks/View"

        Case ScreenMode.Edit
          appCode = Definition.GetNamespacedName() & "/locks/Edit"

      End Select

      ' The unit list is filtered by the valid lists and the session limits and excludes the
      ' default group. It is loaded before the selection field below uses it.
      RestrictedUnits = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Session.Options.GetValidLists(appCode, ""), SecurityGroup.GroupScope.All)
      RestrictedUnits.AddLimitingExpression(Session.Options, True)
      RestrictedUnits.ExcludeDefaultGroup()
      RestrictedUnits.Load()

      AddField(New SelectionField("Business Unit", DataNode.QualifyWithHash("cm_role_type", "bus_unit_id"), Record, True, RestrictedUnits, Session, Me))
    End If
    If CInt(Record.GetRawValue("escalation_order")) > 0 Then
      AddField(New ContractValueCell("Default Notification Order for Reminders", DataNode.QualifyWithHash("cm_role_type", "escalation_order"), Record, True, 0, Session, Me))
    End If

  End Sub

  Public Overrides Function GetScreenTitle() As String
    GetScreenTitle = "Role Type Maintenance Screen"
  End Function

#End Region

End Class

#End Region
