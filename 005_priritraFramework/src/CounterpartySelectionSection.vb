' A form section for choosing a contract's counterparty. LoadItems builds three controls: a list
' of active organisations for the session's business units, bound to other_party_id; a free-text
' field bound to the dummy OtherPartyName; and help text taken from the contract's type. Client
' scripts clear one entry when the other is used. GetMessages runs the contract through a
' DataPersister with OtherPartyName passed to SetPopulatedFields and returns what ApplyChanges
' gives back. The constructor only stores the contract, session, view and type list that these two
' methods use.
Option Strict On
Option Explicit On

Friend NotInheritable Class CounterpartySelectionSection
  Inherits PersistentItem

  Protected _contract As ObjectDefinition
  Protected _session As SessionContext
  Protected _viewContext As ScreenBase
  Protected _contractTypeList As ContractTypeCollection
  Protected _isUnbuilt As Boolean = True

  Public Sub New(roContract As ObjectDefinition, cltContractTypes As ContractTypeCollection, roSession As SessionContext, roViewContext As ScreenBase)
    MyBase.New()

    Me._contract = roContract
    Me._session = roSession
    Me._viewContext = roViewContext
    _contractTypeList = cltContractTypes
  End Sub

  Public Overrides Function LoadItems() As IEnumerable
    Dim roContractType As ContractTypeRecord2
    Dim roType As SelectionField
    Dim roWorkOptions As Collection

    roWorkOptions = New Collection
    ' The contract's contract_type_id, as a string, is used as the key into the supplied type
    ' list, so the contract must already have a type that is in that list.
    roContractType = DirectCast(_contractTypeList.GetByKey(_contract.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

    ' Only active organisations are offered, limited to the session's business units.
    Dim roList2 As New OrganisationRecord(_session.GetCurrentConnection(), EntityList.QualifyListName("PossibleOtherParties"), CType(_session.Options.GetBusinessUnits(), EntityList))
    roList2.FilterByActive(True)
    roList2.Load()

    roType = New SelectionField("Select a counterparty from this list", _contract.GetQualifiedName("other_party_id"), _contract, True, roList2, _session, _viewContext)
    roType.ShowPrompt = True
    ' Choosing from the list calls ClearOtherPartyName, and typing in the text box calls
    ' ClearOtherPartyList, so the two entries clear each other in the browser.
    roType.OnChangeScript = "ClearOtherPartyName();"
    roWorkOptions.Add(roType)

    ' This field is the same dummy OtherPartyName that Contract2 checks with its
    ' RequiredFieldRule.
    Dim rouOtherPartyName As New TextFieldControl("Or enter a new counterparty", "http://www.priritra.com/ns/data/dummy#OtherPartyName", _contract, True, 50, _session, _viewContext)
    rouOtherPartyName.SetKeyPressScript("ClearOtherPartyList();")
    roWorkOptions.Add(rouOtherPartyName)

    roWorkOptions.Add(New EditFieldHelpControl("", roContractType.GetQualifiedName("def_other_party_help"), roContractType, _session, _viewContext))

    ' _isUnbuilt becomes False only after all three controls are built; if an earlier step throws,
    ' it stays True.
    _isUnbuilt = False
    LoadItems = roWorkOptions

  End Function

  Public Overrides Function GetTitle() As String

    Return "Counterparty Selection"

  End Function

  Public Overrides Function GetMessages() As ItemCollection
    Dim roFilter As DataPersister

    roFilter = New DataPersister(_session.GetCurrentConnection(), False)

    ' Only the contract is added to the persister, so ApplyChanges works on that one record.
    roFilter.AddEntry(_contract)

    roFilter.SetPopulatedFields(New String() {"http://www.priritra.com/ns/data/dummy#OtherPartyName"})

    GetMessages = roFilter.ApplyChanges()

  End Function
End Class
