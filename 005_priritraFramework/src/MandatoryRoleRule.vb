''' <summary>
''' Accepts a contract role only when its virtual mandatory flag is "Y" and FindContractSchedules
''' returns at least one schedule for it.
''' </summary>
Friend NotInheritable Class MandatoryRoleRule
    Inherits TargetFilter

    Public Overrides Function IsApplicable(ByVal value As DataNode) As Boolean
        Dim Isok As Boolean = False

        If value.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract_role", "mandatory")) = "Y" Then

            Dim cp2mandatory As List(Of DataNode) = ContractRoleEntity.FindContractSchedules(value)

            If cp2mandatory.Count > 0 Then Isok = True

        End If

        Return Isok
    End Function

End Class
