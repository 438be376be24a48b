''' <summary>
''' Picklist screen that lists contract status types for a user to pick one to create or edit. The
''' constructor builds the grid columns and loads every status type, but only when the enterprise
''' licence check passes; otherwise it shows a message and loads nothing. Picking a row hands
''' control to ContractStatusTypeScreen2 by making it the session's template.
''' </summary>
Friend NotInheritable Class ContractStatusTypeScreen
  Inherits PicklistControl

  Public Sub New(ByVal pParent As ScreenBase, ByVal pContext As SessionContext)
    MyBase.New(ContainerKind.Table, DataNode.QualifyName("cm_status_type"), pParent, pContext)

    '
    ' Check that the user can customise these values
    '
    If Session.Policy.CheckEnterpriseLicence() Then

      '
      ' Set up grid for selection of action
      '
      AddColumn(FieldKind2.Description, "", "Contract Status")
      ' The business unit column appears only in the enterprise edition, so the grid has three or
      ' four columns.
      If Session.Policy.IsEnterpriseEdition() Then
        AddColumn(FieldKind2.TextBox, "bus_unit_id", "Business Unit")
      End If
      AddColumn(FieldKind2.TextBox, "system_code", "Internal Code")
      AddColumn(FieldKind2.Action, "", "")

      ' Records are loaded here and nowhere else, so HandleAction relies on this licensed branch
      ' having run.
      _records = New StatusType(Session.GetCurrentConnection(), EntityList.QualifyListName("AllStatusTypes"), True)
      _records.Load()

    Else
      SetStatusMessage("Your licence does not allow for customising Contract Statuses")
    End If

  End Sub

  Public Overrides Function GetScreenTitle() As String
    Return "Contract Status Type Selection Screen"
  End Function

  Protected Overrides Sub HandleAction(ByVal request As System.Web.HttpRequest, ByVal action As String, ByVal selectedKey As String, ByVal formName As String)
    Select Case action
      Case "select"
        Dim lScreen As ContractStatusTypeScreen2
        Dim lRecord As StatusTypeRecord
        ' The "NEW" key opens the detail screen in create mode on a fresh record; any other key is
        ' looked up in the loaded list and its record is edited.
        If selectedKey = "NEW" Then
          lRecord = New StatusTypeRecord(Session.GetCurrentConnection())
          lScreen = New ContractStatusTypeScreen2(lRecord, Session, Me, ScreenMode.CreateNew)
        Else
          lScreen = New ContractStatusTypeScreen2(_records.GetByKey(selectedKey).GetRecord(), Session, Me, ScreenMode.Edit)
        End If
        ' Swapping the session template is what moves the user to the detail screen.
        Session.SetTemplate(lScreen)
    End Select
  End Sub

End Class
