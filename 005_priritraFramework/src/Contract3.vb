''' <summary>
''' A schedule list keyed on the hash-qualified contract_id of cm_contract; both constructors put it
''' in Standard mode. The constructor that takes a parent copies the parent's contract_type_id, if
''' present, into the virtual wf_schedule contract_type_id column through SetContractType. Entities
''' it creates, whether empty or read from a data reader, are ContractCollection objects tagged with
''' the list's current Mode. CreateInstance uses the two-argument constructor, so the new list gets
''' no parent contract type.
''' </summary>
Friend Class Contract3
    Inherits WorkflowSchedule

    Protected Lookup As Contract2

    Public Sub New(ByVal vConnection As DbConnectionSettings, ByVal vComboText As String)
        MyBase.New(vConnection, vComboText, DataNode.QualifyWithHash("cm_contract", "contract_id"))
        Me.Mode = WorkflowSchedule.ScheduleMode.Standard
    End Sub

    Public Sub New(ByVal vConnection As DbConnectionSettings, ByVal vComboText As String, ByVal vParent As DataNode)
        MyBase.New(vConnection, vComboText, DataNode.QualifyWithHash("cm_contract", "contract_id"), vParent)
        Me.Mode = WorkflowSchedule.ScheduleMode.Standard
        If vParent.HasNamedValue("contract_type_id") Then
            Me.SetContractType(CInt(vParent.GetRawValue("contract_type_id")))
        End If
    End Sub

    Public Sub SetContractType(ByVal vContractTypeID As Integer)
        Dim vFieldName As String = DataNode.QualifyVirtual("wf_schedule", "contract_type_id")
        Dim vValue As Integer = vContractTypeID
        Me.SetColumnValue(vFieldName, vValue)
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Dim vRecord As New ContractCollection(Me._database)
        vRecord.ScheduleKind = Me.Mode
        Return vRecord
    End Function

    Protected Overrides Function CreateEntity(ByVal rsWF As System.Data.IDataReader) As DataFieldBase
        Dim vRecord As New ContractCollection(Me._database, rsWF)
        vRecord.ScheduleKind = Me.Mode
        Return vRecord
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New Contract3(Me._database, Me._xmlNamespace)
    End Function

End Class
