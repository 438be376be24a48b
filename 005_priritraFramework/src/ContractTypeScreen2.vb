''' <summary>
''' A picklist screen that lists every contract type and opens a ContractTypeScreen for the chosen
''' one. The constructor defines the columns and loads the records up front, so HandleAction can
''' look a selected key up in that loaded list. The literal key NEW opens an empty record in create
''' mode instead.
''' </summary>
Friend NotInheritable Class ContractTypeScreen2

    Inherits PicklistControl

    Public Sub New(ByVal a As ScreenBase, ByVal b As SessionContext)

        MyBase.New(ContainerKind.Print, DataNode.QualifyName("cm_contract_type"), a, b)
        MyBase.AddColumn(FieldKind2.Description, "", "Contract Type")
        ' The business unit column appears only in the enterprise edition, so the column positions
        ' differ between editions.
        If Session.Policy.IsEnterpriseEdition() Then MyBase.AddColumn(FieldKind2.Text, "bus_unit_id", "Business Unit")
        MyBase.AddColumn(FieldKind2.SelectColumn, "", "")
        MyBase._records = New ContractTypeCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("AllContractTypes"))
        MyBase._records.Load()
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Contract Type Selection Screen"
    End Function

    Protected Overrides Sub HandleAction(ByVal a As System.Web.HttpRequest, ByVal b As String, ByVal c As String, ByVal d As String)

        ' Any other action name is ignored and leaves the current template in place.
        If b = "select" Then
            Dim contract_type As ContractTypeRecord2
            Dim ds As ContractTypeScreen
            ' Is there a key for this screen ?
            If c = "NEW" Then
                ' Create a new contract type 
                contract_type = New ContractTypeRecord2(Session.GetCurrentConnection())
                ds = New ContractTypeScreen(contract_type, Session, Me, ScreenMode.CreateNew)
            Else
                ' View the selected contract type 
                ' Use the selected key to create a data_source, passing the contract type object
                ds = New ContractTypeScreen(MyBase._records.GetByKey(c).GetRecord(), Session, Me, ScreenMode.Edit)
            End If
            ' Both branches end here, so the chosen ContractTypeScreen replaces this picklist as
            ' the session's template.
            Session.SetTemplate(ds)
        End If

    End Sub

End Class
