''' <summary>
''' A picklist of open contracts in which the current user holds a role. BuildControl searches, caps
''' and renders the rows. HandleRequest opens one contract's details page or edits the row-cap
''' setting. Compare orders rows by next event date, then by contract id. The IntegerConverter
''' setting read in BuildControl must be the same type edited under OPTIONS.
''' </summary>
Friend NotInheritable Class MyContractsScreen
    Inherits PicklistBase

    Public Sub New(ByVal aPermissions As SessionContext, ByVal aContext As ScreenBase)

        MyBase.New(aPermissions, aContext)

        Me.IncludeOptions = True

    End Sub

    Public Overrides Sub BuildControl(ByVal aContainer As System.Web.UI.WebControls.WebControl)
        Dim lContracts As New ContractSearch(CInt(Permissions.Options.GetRawValue("user_id")), Permissions.GetCurrentConnection(), EntityList.QualifyListName("MyContracts"))
        lContracts.FilterStatusType("O")
        ' The same session user id that builds the search also limits the rows to contracts where
        ' that user has a role.
        lContracts.FilterContractRole(CInt(Permissions.Options.GetRawValue("user_id")))
        Dim lSetting As New IntegerConverter(Permissions)
        ' The IntegerConverter setting gives the count, and LoadTop loads at most that many
        ' contracts.
        Dim lCount As Integer = lSetting.GetValue2()
        lContracts.LoadTop(lCount)

        Dim lColumns As New List(Of PicklistBase.PicklistColumn)(10)
        lColumns.Add(New PicklistBase.PicklistColumn("ID", DataNode.QualifyWithHash("cm_contract", "contract_id"), PicklistBase.PicklistColumn.ColumnAlignment.Right))
        lColumns.Add(New PicklistBase.PicklistColumn("Title", DataNode.QualifyWithHash("cm_contract", "title"), PicklistBase.PicklistColumn.ColumnAlignment.Left))
        lColumns.Add(New PicklistBase.PicklistColumn("Status", DataNode.QualifyWithHash("cm_contract", "status_type_id"), PicklistBase.PicklistColumn.ColumnAlignment.Left))
        lColumns.Add(New PicklistBase.PicklistColumn("Next Event Due", DataNode.QualifyVirtual("cm_contract", "next_event_date"), PicklistBase.PicklistColumn.ColumnAlignment.Right))
        Me.RenderPicklist(aContainer, lContracts, lColumns.ToArray())
    End Sub

    Public Overrides Function GetEntityName() As String
        Return "My contracts with upcoming events"
    End Function

    Public Overrides Function AddExtraControls() As String
        Return "Shows active contracts in which I have a role"
    End Function

    Public Overrides Function GetControlId() As String
        Return "MyContracts"
    End Function

    Public Overrides Sub HandleRequest(ByVal httpRequest As System.Web.HttpRequest, ByVal httpResponse As System.Web.HttpResponse, ByVal eventTarget As String, ByVal arg As String, ByVal eventArgument As String)
        ' For example, "SELECT_42" yields the action "SELECT" and the key "42"; upper-casing makes
        ' the action match in any case.
        Dim lValueList() As String = arg.Split("_".ToCharArray)
        If lValueList.Length <= 0 Then Return
        Dim lAction As String = lValueList(0).ToUpper
        Select Case lAction
            Case "SELECT"
                If lValueList.Length > 1 Then
                    ' A non-integer key makes CType throw. Otherwise a one-contract search loads
                    ' it, and the row is fetched by the original key text.
                    Dim lKeyId As Integer = CType(lValueList(1), Integer)
                    Dim lSearch As New ContractSearch(CInt(Permissions.Options.GetRawValue("user_id")), Permissions.GetCurrentConnection(), EntityList.QualifyListName("OneContract"))
                    lSearch.FilterContractId(lKeyId)
                    lSearch.Load()

                    Dim lRecord As ContractRecord
                    lRecord = CType(lSearch.GetByKey(lValueList(1)), ContractRecord)
                    Dim lContract As Contract2
                    lContract = CType(lRecord.GetRecord(), Contract2)
                    Dim lContractForm As New ContractDetailsPage(lContract, Context, Permissions)
                    Permissions.SetTemplate(lContractForm)
                End If

            Case "OPTIONS"
                Dim lFilterList As New List(Of ConfigurableSetting)


                ' Must be the same setting type that BuildControl reads, or saved options will not
                ' change the cap.
                lFilterList.Add(New IntegerConverter(Permissions))

                Dim lForm As New SettingsEditor(lFilterList.ToArray, "My Contracts Today - Options", Permissions.GetCurrentConnection(), Permissions, Context)
                Permissions.SetTemplate(lForm)

        End Select

    End Sub

    Public Overrides Function GetKeyField() As String
        Return DataNode.QualifyWithHash("cm_contract", "contract_id")
    End Function

#Region "Sort"

    ''' <summary>
    ''' The compare function.
    ''' </summary>
    ''' <param name="x">The x in question.</param>
    ''' <param name="y">The y in comparison.</param>
    ''' <returns>The standard -1, 0, 1.</returns>
    Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        Dim lRet As Integer
        Dim lxNED As Object
        Dim lyNED As Object
        Dim lxCont As Integer
        Dim lyCont As Integer

        ' Both rows are cast to DataFieldBase; the date comes from a virtual column and the id
        ' comes from the raw contract_id value.
        lxNED = CType(x, DataFieldBase).GetRecord().GetItemValue(DataNode.QualifyVirtual("cm_contract", "next_event_date"))
        lxCont = CInt(CType(x, DataFieldBase).GetRecord().GetRawValue("contract_id"))

        lyNED = CType(y, DataFieldBase).GetRecord().GetItemValue(DataNode.QualifyVirtual("cm_contract", "next_event_date"))
        lyCont = CInt(CType(y, DataFieldBase).GetRecord().GetRawValue("contract_id"))
        Dim llxNED As String
        Dim llyNED As String

        ' The "0" prefix puts every dated row before values prefixed with "1", and yyyyMMdd text
        ' keeps the dates in time order.
        If TypeOf (lxNED) Is Date Then
            llxNED = "0" & CDate(lxNED).ToString("yyyyMMdd")
        Else
            llxNED = "1" & CStr(lxNED)
        End If

        If TypeOf (lyNED) Is Date Then
            llyNED = "0" & CDate(lyNED).ToString("yyyyMMdd")
        Else
            llyNED = "1" & CStr(lyNED)
        End If

        ' Keys are compared as strings. When they tie, ids 12 and 7 give 1, and matching ids give
        ' 0.
        If llxNED > llyNED Then
            lRet = 1
        ElseIf llxNED < llyNED Then
            lRet = -1
        Else
            If lxCont = lyCont Then
                lRet = 0
            ElseIf lxCont > lyCont Then
                lRet = 1
            Else
                lRet = -1
            End If
        End If

        Return lRet
    End Function

#End Region

End Class
