' Builds a contract type record on cm_contract_type, either as a new record with defaults or from
' a database row. Both constructors then flag five list names, and OnFlagProcessed turns each
' flagged name into a child property that wraps a list object. When the record already has a
' contract_type_id, that list is loaded from the database. OnInitialized registers the key
' allocation, the required-value and allowed-value rules, the business-unit relation and a delete
' guard. The shared functions give the codes and labels for master and child contract choices.
#Region "Contract Type Record"

Friend NotInheritable Class ContractTypeRecord2
    Inherits DataNode

    ''' <summary>
    ''' New record: master_contract and sub_contract both start as "N", which the AllowedValuesRule
    ''' labels show as "Not available", and bus_unit_id starts as 7.
    ''' </summary>
    Public Sub New(ByVal objPB As DbConnectionSettings)
        MyBase.New(objPB)
        SetValue("master_contract", "N")
        SetValue("sub_contract", "N")
        SetValue("bus_unit_id", 7)

        State = RecordState.AddRecord

        LoadSelections()

    End Sub

    ''' <summary>
    ''' Existing record: the state is set to ReadRecord, values come from the reader, and then the
    ''' same list names are flagged as in the new-record constructor.
    ''' </summary>
    Public Sub New(ByVal objPB As DbConnectionSettings, ByVal objRow As IDataReader)
        MyBase.New(objPB)

        State = RecordState.ReadRecord
        LoadFromReader(objRow)

        LoadSelections()
    End Sub

    ''' <summary>
    ''' Each name flagged here has a matching Case in OnFlagProcessed. A name added here without a
    ''' Case gets no child property.
    ''' </summary>
    Protected Sub LoadSelections()
        ' These fields go into multivalue tables connected to the main contract type table
        FlagName(EntityList.QualifyListName("selectedTextFields"))
        FlagName(EntityList.QualifyListName("selectedRoleTypes"))
        FlagName(EntityList.QualifyListName("selectedSchedTypes"))
        FlagName(EntityList.QualifyListName("selectedStatusTypes"))


        FlagName(EntityList.QualifyListName("selectedBusinessUnits"))
    End Sub


    Public Overrides Function GetKind() As String
        Return "Contract Type"
    End Function
    Protected Overrides Function GetItemName() As String
        Return "cm_contract_type"
    End Function
    Public Overrides Function GetSourceTag() As String
        Return GetText("contr_type_descr")
    End Function
    Public Overrides Function GetPathParts() As String()
        Return New String() {"contract_type_id"}
    End Function
    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function

#Region "Selections"

    ''' <summary>
    ''' Every Case follows the same pattern. If the record contains contract_type_id, the list is
    ''' built with that ID (converted with CInt) and Load is called. Otherwise an empty list is
    ''' built for a record that has no ID yet. The list is then wrapped in an XmlBackedProperty
    ''' under the flag name and added as a child. Names that match no Case are ignored.
    ''' </summary>
    Public Overrides Sub OnFlagProcessed(ByVal strFlagName As String)
        Select Case strFlagName

            Case EntityList.QualifyListName("selectedTextFields")
                Dim objTextFields As ContractTypeTextForm
                If Contains(QualifyWithHash("cm_contract_type", "contract_type_id")) Then
                    objTextFields = New ContractTypeTextForm(Owner, EntityList.QualifyListName("selectedTextFields"), CInt(FindItem(QualifyWithHash("cm_contract_type", "contract_type_id"), False).GetValue()))
                    objTextFields.Load()
                Else
                    objTextFields = New ContractTypeTextForm(Owner, EntityList.QualifyListName("selectedTextFields"))
                End If
                AddChild(New XmlBackedProperty(strFlagName, objTextFields))

            Case EntityList.QualifyListName("selectedRoleTypes")
                Dim objRoleTypes As ContractTypeRole
                If Contains(QualifyWithHash("cm_contract_type", "contract_type_id")) Then
                    objRoleTypes = New ContractTypeRole(Owner, EntityList.QualifyListName("selectedRoleTypes"), CInt(FindItem(QualifyWithHash("cm_contract_type", "contract_type_id"), False).GetValue()))
                    objRoleTypes.Load()
                Else
                    objRoleTypes = New ContractTypeRole(Owner, EntityList.QualifyListName("selectedRoleTypes"))
                End If
                AddChild(New XmlBackedProperty(strFlagName, objRoleTypes))

            Case EntityList.QualifyListName("selectedSchedTypes")
                Dim objSchedTypes As ContractTypeScheduleList
                If Contains(QualifyWithHash("cm_contract_type", "contract_type_id")) Then
                    objSchedTypes = New ContractTypeScheduleList(Owner, EntityList.QualifyListName("selectedSchedTypes"), CInt(FindItem(QualifyWithHash("cm_contract_type", "contract_type_id"), False).GetValue()))
                    objSchedTypes.Load()
                Else
                    objSchedTypes = New ContractTypeScheduleList(Owner, EntityList.QualifyListName("selectedSchedTypes"))
                End If
                AddChild(New XmlBackedProperty(strFlagName, objSchedTypes))

            Case EntityList.QualifyListName("selectedStatusTypes")
                Dim objStatusTypes As ContractTypeStatus2
                If Contains(QualifyWithHash("cm_contract_type", "contract_type_id")) Then
                    objStatusTypes = New ContractTypeStatus2(Owner, EntityList.QualifyListName("selectedStatusTypes"), CInt(FindItem(QualifyWithHash("cm_contract_type", "contract_type_id"), False).GetValue()))
                    objStatusTypes.Load()
                Else
                    objStatusTypes = New ContractTypeStatus2(Owner, EntityList.QualifyListName("selectedStatusTypes"))
                End If
                AddChild(New XmlBackedProperty(strFlagName, objStatusTypes))

            Case EntityList.QualifyListName("selectedBusinessUnits")
                Dim objBusinessUnits As ContractTypeBusUnit
                If Contains(QualifyWithHash("cm_contract_type", "contract_type_id")) Then
                    objBusinessUnits = New ContractTypeBusUnit(Owner, EntityList.QualifyListName("selectedBusinessUnits"), CInt(FindItem(QualifyWithHash("cm_contract_type", "contract_type_id"), False).GetValue()))
                    objBusinessUnits.Load()
                Else
                    objBusinessUnits = New ContractTypeBusUnit(Owner, EntityList.QualifyListName("selectedBusinessUnits"))
                End If
                AddChild(New XmlBackedProperty(strFlagName, objBusinessUnits))

        End Select
    End Sub

#End Region
#Region "Edit Page"
    ''' <summary>
    ''' Registers the record's rules and relations. Each entry is built with Me, so it acts on this
    ''' record.
    ''' </summary>
    Public Overrides Sub OnInitialized()


        ' Supplies the contract_type_id key for a new record, which the selection lists above
        ' depend on when they are loaded.
        AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("cm_contract_type", "contract_type_id")))


        AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("cm_contract_type", "contr_type_descr")))


        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))


        ' Ties bus_unit_id to sec_group.sec_group_id and limits the choices to groups whose
        ' is_bus_unit is "Y".
        Dim objRecFilter As New ConditionalRelation(Me, "sec_group")
        With objRecFilter
            .AddUniqueField(GetQualifiedName("bus_unit_id"), QualifyWithHash("sec_group", "sec_group_id"))
            .AddOperatorRule(QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        End With
        AddListEntry(objRecFilter)


        AddListEntry(New StatusTypeSelectionRule(Me, EntityList.QualifyListName("selectedStatusTypes")))

        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("master_contract")))
        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("sub_contract")))


        ' Master and sub contract fields both accept N, A and M here, a wider set than the N and A
        ' that GetChildContractValues returns.
        AddListEntry(New AllowedValuesRule(Me, GetQualifiedName("master_contract"), New String() {"N", "A", "M"}, New String() {"Not available", "Available", "Mandatory"}))
        AddListEntry(New AllowedValuesRule(Me, GetQualifiedName("sub_contract"), New String() {"N", "A", "M"}, New String() {"Not available", "Available", "Mandatory"}))

        AddListEntry(New MasterContractUsageRule(Me))

        AddListEntry(New SubContractUsageRule(Me))



        ' Blocks deletion while any cm_contract row refers to this contract_type_id, and shows the
        ' given message.
        AddSourceEntry(New DependentRecordRule(Me, "contract_type_id", "cm_contract", "contract_type_id", "This contract type may not be deleted as there are contracts which require it"))

    End Sub
    Public Overrides Sub OnItemAdded()
        ' Registers a SecGroupNameField definition for bus_unit_id, so that field is linked to a
        ' security group name.
        RegisterDefinition(New SecGroupNameField(QualifyWithHash("cm_contract_type", "bus_unit_id")))

    End Sub
#End Region
    ''' <summary>
    ''' Codes of the AllowedValuesRule lists in OnInitialized (a master is never mandatory, so N and A
    ''' here). Labels are matched to these codes by position, so keep both arrays in the same order.
    ''' </summary>
    Public Shared Function GetChildContractValues() As String()
        Return New String() {"N", "A"}

    End Function
    ''' <summary>
    ''' These labels match GetChildContractValues by position: "N" is "Not available" and "A" is
    ''' "Available".
    ''' </summary>
    Public Shared Function GetChildContractLabels() As String()
        Return New String() {"Not available", "Available (is allowed to have child contracts)"}

    End Function
    ''' <summary>
    ''' Unlike the child list, the master list includes "M". The three labels in
    ''' GetMasterContractLabels match these codes in the same order.
    ''' </summary>
    Public Shared Function GetMasterContractValues() As String()
        Return New String() {"N", "A", "M"}

    End Function
    Public Shared Function GetMasterContractLabels() As String()
        Return New String() {"Not available", "Available", "Mandatory (must be linked to a master contract)"}
    End Function

End Class
#End Region
