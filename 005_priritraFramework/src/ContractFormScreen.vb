''' <summary>
''' Builds and validates the entry screen for a contract's title and summary. LoadItems finds the
''' contract type in the catalog by the contract's contract_type_id. On the first visit only, it
''' fills in a missing title or summary from that type's def_contr_title and def_contract_summary
''' text. It then returns a title field, a summary editor and a help control after each one. It
''' clears IsFirstVisit, so later reloads keep what the user typed. Initialize sets the flag again
''' and blanks both values, and Resize runs Initialize for action 1. GetMessages returns whatever
''' ApplyChanges on a DataPersister over the contract reports.
''' </summary>
Friend Class ContractFormScreen
    Inherits PersistentItem

    Protected Session As ObjectDefinition
    Protected Screen As SessionContext
    Protected Request As ScreenBase
    Protected TypeCatalog As ContractTypeCollection
    Protected IsFirstVisit As Boolean = True

    Public Sub New(ByVal aContract As ObjectDefinition, ByVal aList As ContractTypeCollection, ByVal aContext As SessionContext, ByVal aScreen As ScreenBase)
        MyBase.New()
        Session = aContract
        Screen = aContext
        Request = aScreen
        TypeCatalog = aList
    End Sub

    Public Overrides Function LoadItems() As System.Collections.IEnumerable
        Dim lColl As New Collection
        Dim lContractType As ContractTypeRecord2
        Dim lTypeList As ContractTypeCollection
        Dim lDefault As String
        Dim lHasDefault As Boolean

        lTypeList = TypeCatalog
        lContractType = CType(lTypeList.GetByKey(Session.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

        lHasDefault = Not Session.HasNamedValue("title")
        If lHasDefault And IsFirstVisit Then
            lDefault = lContractType.GetText("def_contr_title")
            Session.SetItemValue(DataNode.QualifyWithHash("cm_contract", "title"), lDefault)
        End If
        lColl.Add(New TextFieldControl("Contract title", DataNode.QualifyWithHash("cm_contract", "title"), Session, True, 75, Screen, Request))
        lColl.Add(New EditFieldHelpControl("", lContractType.GetQualifiedName("def_title_help"), lContractType, Screen, Request))
        If Not Session.HasNamedValue("summary") And IsFirstVisit Then
            Dim lDefaultSummary As String = ""

            lDefaultSummary = lContractType.GetText("def_contract_summary")
            Session.SetValue("summary", lDefaultSummary)
        End If
        lColl.Add(New EditableField("Contract summary", DataNode.QualifyWithHash("cm_contract", "summary"), Session, True, 0, Screen, Request))
        lColl.Add(New EditFieldHelpControl("", lContractType.GetQualifiedName("def_contract_summary_help"), lContractType, Screen, Request))
        IsFirstVisit = False
        Return lColl
    End Function

    Public Overrides Function GetTitle() As String
        Return "Contract Summary Entry"
    End Function

    Public Overrides Function GetMessages() As ItemCollection
        Dim lPersister As DataPersister

        lPersister = New DataPersister(Screen.GetCurrentConnection(), False)
        lPersister.AddEntry(Session)
        ' The title column is the only populated field, so only the title's checks run on this
        ' screen.
        lPersister.SetPopulatedFields(New String() {DataNode.QualifyWithHash("cm_contract", "title")})
        Return lPersister.ApplyChanges()
    End Function

    Public Overrides Sub Initialize()
        IsFirstVisit = True
        Session.SetValue("title", "")
        Session.SetValue("summary", "")
    End Sub

    Public Overrides Sub Resize(ByVal aAction As Integer)
        Select Case aAction
            Case 1
                Me.Initialize()
        End Select
    End Sub
End Class
