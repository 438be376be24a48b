''' <summary>
''' Edits which contracts are children of the bound contract. Unless the record's MasterRequirement
''' value is "N", InitializeScreen adds a radio list in which each row is flagged "N" (Unrelated) or
''' "C" (Child), and the list combines the record's current children with candidate contracts.
''' addChildContracts builds both lists in one pass and caches them, so whichever getter runs first
''' fills both. OnInitialize2 completes existing child entries that lack a title, loading their
''' title, start date, status and type from a fresh contract search.
''' </summary>
Friend NotInheritable Class ChildContractEditor
    Inherits NamedFormBase

    ''' <summary>
    ''' Candidate contracts, filtered and loaded in addChildContracts.
    ''' </summary>
    Private _potentialChildren As ContractSearch
    ''' <summary>
    ''' This is never changed here, so candidates are always restricted to status type "O" when they
    ''' are loaded.
    ''' </summary>
    Private _showUnrelated As Boolean = True
    ''' <summary>
    ''' The record's own ChildContracts list, not a new query.
    ''' </summary>
    Private _childContracts As ContractSearch

    Public Sub New(ByVal record As DataNode, ByVal context As SessionContext, ByVal previous As EditScreen)
        MyBase.New("Edit Child Contracts", "SELCHILD", record, context, previous)
        Me.BindRecord(record)

        Me.ValidateOnUpdate = True
        Me.ShowToolbar = False

    End Sub

    Public Overrides Sub InitializeScreen()

        If Me.getMasterRequirements <> "N" Then

            ' The two lists pair by index: stored flag "N" shows as Unrelated and "C" shows as
            ' Child.
            Dim lists As New List(Of String)
            Dim listTitles As New List(Of String)

            lists.Add("N")
            listTitles.Add("Unrelated")

            lists.Add("C")
            listTitles.Add("Child")

            Dim esls As New MultiValueRadioList("", EntityList.QualifyListName("ChildContracts"), Me.Record, True, Me.GetChildContracts(), Me.GetPossibleChildren(), "N", MasterChildFlagName(), lists.ToArray, listTitles.ToArray, Me.Session, Me)
            esls.SetWidth(New System.Web.UI.WebControls.Unit(100, System.Web.UI.WebControls.UnitType.Percentage))
            esls.SetActive(False)
            esls.SetColumnsEnabled(True)
            esls.AddColumn("ID#", Me.Record.GetQualifiedName("contract_id"))
            ' Title gets only a header here, with no qualified field name like the other columns
            ' have.
            esls.AddColumnHeader("Title")

            esls.AddColumn("Start Date", DataNode.QualifyVirtual("cm_contract", "start_date"))
            esls.AddColumn("Status", Me.Record.GetQualifiedName("status_type_id"))
            esls.AddColumn("Type", Me.Record.GetQualifiedName("contract_type_id"))
            esls.Mode = MultiValueRadioList.DisplayMode.SingleSelection
            Me.AddField(esls)
        End If

    End Sub

    Private Function getMasterRequirements() As String
        Return Me.Record.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract", "MasterRequirement"))
    End Function

    Public Overrides Sub OnInitialize2()
        For Each entity As DataFieldBase In CType(Me.Record.GetItemValue(EntityList.QualifyListName("ChildContracts")), EntityList)
            Dim child As DataNode = entity.GetRecord()
            If Not child.HasNamedValue("title") Then
                ' An entry whose id has no integer value is skipped and gets no title.
                Dim child_contract_id As Integer? = child.FindIntValue()
                If child_contract_id.HasValue Then
                    Dim undeletedContracts As New ContractSearch(0, Me.Session.GetCurrentConnection(), EntityList.QualifyListName("RestoredContract"))
                    undeletedContracts.FilterContractId(child_contract_id.Value)
                    undeletedContracts.Load()
                    ' Any result other than exactly one match leaves the entry without title,
                    ' date, status or type.
                    If undeletedContracts.Count = 1 Then
                        Dim currentChildContract As Contract2 = CType(undeletedContracts.GetByKey(child_contract_id.Value.ToString()).GetRecord(), Contract2)
                        child.SetValue("title", currentChildContract.GetRawValue("title"))
                        child.SetItemValue(DataNode.QualifyVirtual("cm_contract", "start_date"), currentChildContract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "start_date")))
                        child.SetValue("status_type_id", currentChildContract.GetRawValue("status_type_id"))
                        child.SetValue("contract_type_id", currentChildContract.GetRawValue("contract_type_id"))
                    End If
                End If
            End If
        Next

    End Sub

    Public Overrides Sub OnReturned()

    End Sub

    Protected Function GetPossibleChildren() As EntityList
        If Me._potentialChildren Is Nothing Then
            Me.addChildContracts()
        End If
        Return Me._potentialChildren
    End Function

    Public Shared Function MasterChildFlagName() As String
        Return DataNode.QualifyVirtual("cm_contract", "master_child_flag")
    End Function

    Protected Function GetChildContracts() As EntityList
        If Me._childContracts Is Nothing Then
            Me.addChildContracts()
        End If
        Return Me._childContracts

    End Function

    Private Sub addChildContracts()
        Me.ShowToolbar = False
        ' Session.Options must yield an integer, because .Value throws InvalidOperationException
        ' when the nullable has no value.
        Dim contextContractId As Integer? = Me.Session.Options.FindIntValue()
        Me._potentialChildren = New ContractSearch(contextContractId.Value, Me.Session.GetCurrentConnection(), EntityList.QualifyListName("PossibleChildren"))
        ' Without other_party_id the candidate search is created but neither filtered nor loaded.
        If Me.Record.HasNamedValue("other_party_id") Then
            Me._potentialChildren.FilterOtherPartyId(CInt(Me.Record.GetRawValue("other_party_id")))
            If Me._showUnrelated Then
                Me._potentialChildren.FilterStatusType("O")
            End If
            Me._potentialChildren.FilterSubContractType(CInt(Me.Record.GetRawValue("other_party_id")))
            If Me.Record.HasNamedValue("contract_id") Then
                ' Excludes the contract being edited from its own candidates.
                Me._potentialChildren.FilterContractIdNotEqual(CInt(Me.Record.GetRawValue("contract_id")))
            End If
            Me._potentialChildren.Load()
            ' ShowToolbar is reset to False at the start, so the toolbar shows only with 11 or
            ' more candidates; exactly 10 keeps it hidden.
            If Me._potentialChildren.Count > 10 Then
                Me.ShowToolbar = True
            End If
        End If

        ' CType requires the ChildContracts item to be a ContractSearch, and this is the same list
        ' that OnInitialize2 walks.
        Me._childContracts = CType(Me.Record.GetItemValue(EntityList.QualifyListName("ChildContracts")), ContractSearch)
        ' Existing children with an empty master_child_flag default to "C".
        For Each possibleMaster As DataFieldBase In Me._childContracts
            If possibleMaster.GetRecord().GetItemValue(DataNode.QualifyVirtual("cm_contract", "master_child_flag")).ToString() = "" Then
                possibleMaster.GetRecord().SetItemValue(MasterChildFlagName(), "C")
            End If
        Next
    End Sub

End Class
