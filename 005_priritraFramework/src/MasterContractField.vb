' Supplies the master-contract choice for a contract on an edit screen and saves that choice after
' commit. LoadItems reads the contract's virtual SubRequirement code. When a counterparty is
' known, it searches that party's master contracts to build a selection field; otherwise it
' returns a help control carrying an explanatory message. IsVisible reports the validity flag that
' LoadItems sets. GetMessages persists the master_contract_id column, and PostCommit passes the
' chosen id to Contract2.SetMasterContract.
Imports System.Web

''' <summary>
''' Selects the master contract for a sub contract
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class MasterContractField
    Inherits PersistentItem

    Protected _contract As DataNode
    Protected _dataSource As SessionContext
    Protected _fieldFactory As ScreenBase
    Protected _lookupDefinition As ContractText2
    Protected _fieldList As ArrayList
    ''' <summary>
    ''' _currentIndex and _lastIndex drive IsVisible, and both start at -1.
    ''' </summary>
    Protected _currentIndex As Integer = -1
    Protected _lastIndex As Integer = -1
    Protected _isDirty As Boolean = False
    ''' <summary>
    ''' Set by LoadItems, and False only when code M applies and no master contract can be offered.
    ''' </summary>
    Private _isValid As Boolean = True

    Public Sub New(ByVal contract As DataNode, ByVal context As SessionContext, ByVal screen As ScreenBase)
        MyBase.New()
        _contract = contract
        _dataSource = context
        _fieldFactory = screen
        Enabled = False
    End Sub

    Public Overrides Function LoadItems() As System.Collections.IEnumerable
        Dim items As New Collection
        Dim message As String = "Master contracts do not apply to this contract."

        Me._isValid = True
        ' Code N skips the search and keeps the default message. A code other than N, A or M with
        ' no counterparty also keeps that message.
        If GetSubRequirement() <> "N" Then
            ''You cannot select a master if the linked party is unknown at this point
            If _contract.HasNamedValue("other_party_id") = False Then
                If GetSubRequirement() = "A" Then
                    message = "A master contract may not be selected at this time. There are no master contracts available for the new party."
                ElseIf GetSubRequirement() = "M" Then
                    message = "A master contract must be selected for this contract. However, there are no master contracts available for the new party."
                    Me._isValid = False

                End If
            Else
                Dim ownerId As Integer = _dataSource.Options.FindIntValue.Value
                Dim contracts As New ContractSearch(ownerId, _dataSource.GetCurrentConnection, EntityList.QualifyListName("MasterContracts"))
                contracts.FilterContractTypeMaster(CInt(_contract.GetRawValue("other_party_id")))
                contracts.Load()

                ' When there are no masters and the code is neither A nor M, the Else branch still
                ' builds a selection field over the empty list.
                If contracts.Count = 0 And GetSubRequirement() = "A" Then
                    message = "A master contract may not be selected at this time. There are no master contracts available for the selected party."
                ElseIf contracts.Count = 0 And GetSubRequirement() = "M" Then
                    message = "A master contract must be selected for this contract. However, there are no master contracts available for the selected party."
                    Me._isValid = False
                Else
                    Dim field As New SelectionField("Master Contract", _contract.GetQualifiedName("master_contract_id"), _contract, True, contracts, _dataSource, _fieldFactory)

                    ' ShowPrompt is set for code A only.
                    If GetSubRequirement() = "A" Then field.ShowPrompt = True

                    items.Add(field)
                End If
            End If
        End If

        ' Every call returns at least one item. When no selection field was added, a throwaway
        ' Contract2 holds the message under justadummy so EditFieldHelpControl can display it.
        If items.Count = 0 Then
            Dim dummy As New Contract2(_dataSource.Options, _dataSource.GetCurrentConnection)
            dummy.SetItemValue("justadummy", message)
            items.Add(New EditFieldHelpControl("", "justadummy", dummy, _dataSource, _fieldFactory))
        End If


        Return items


    End Function

    Private Function GetMasterRequirement() As String
        Return _contract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "MasterRequirement")).ToString
    End Function
    Private Function GetSubRequirement() As String
        Return _contract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "SubRequirement")).ToString
    End Function

    Public Overrides Function GetTitle() As String
        Return "Master Contract"
    End Function



    ''' <summary>
    ''' With both indexes at their starting -1, index &gt;= _lastIndex holds at once and the result
    ''' is _isValid. Otherwise the index advances by one and the item reports itself hidden.
    ''' </summary>
    Public Overrides Function IsVisible() As Boolean

        Dim index As Integer = GetCurrentIndex()

        If index >= _lastIndex Then
            Return Me._isValid
        End If

        SetCurrentIndex(GetCurrentIndex() + 1)

        Return False


    End Function


    Public Overrides Sub PostCommit()

        Contract2.SetMasterContract(_contract, _contract.GetNullableIntByName("master_contract_id"))

    End Sub

    ''' <summary>
    ''' Only master_contract_id is marked as populated for the persister, and the collection
    ''' returned by ApplyChanges becomes the messages.
    ''' </summary>
    Public Overrides Function GetMessages() As ItemCollection
        Dim persister As New DataPersister(_dataSource.GetCurrentConnection, False)
        persister.AddEntry(_contract)
        persister.SetPopulatedFields(New String() {DataNode.QualifyWithHash("cm_contract", "master_contract_id")})
        Return persister.ApplyChanges
    End Function

    Protected Function GetCurrentIndex() As Integer
        Return _currentIndex

    End Function
    Protected Sub SetCurrentIndex(ByVal index As Integer)
        _currentIndex = index
    End Sub
End Class
