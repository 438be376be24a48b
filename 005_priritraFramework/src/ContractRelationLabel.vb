''' <summary>
''' Works out how a contract row relates to the current contract, giving "Master", "Child", "This
''' Contract" or an empty string. A master_child_flag on the row takes precedence. Without that
''' flag, the label comes from comparing the id from FindIntValue with the id in
''' Contract2.MasterChildBaseColumn and then with master_contract_id.
''' </summary>
Friend NotInheritable Class ContractRelationLabel
    Inherits CachedLookup

    Public Sub New()
        MyBase.New(Contract2.MasterChildBaseColumn)
    End Sub

    Protected Overrides Function ResolveValue(ByVal eByVal As Object, ByVal eCurRow As DataNode) As String
        Dim strEnded As String = ""

        If eCurRow.HasValue(DataNode.QualifyVirtual("cm_contract", "master_child_flag")) Then
            Dim strFlag As String = eCurRow.GetStringOrEmpty(DataNode.QualifyVirtual("cm_contract", "master_child_flag"))

            ' Any flag code other than M, C or T gives an empty label.
            Select Case strFlag
                Case "M" : strEnded = "Master"
                Case "C" : strEnded = "Child"
                Case "T" : strEnded = "This Contract"
                Case Else : strEnded = ""
            End Select
        ElseIf eCurRow.FindIntValue().HasValue And eCurRow.HasValue(Contract2.MasterChildBaseColumn) And IsNumeric(eByVal) Then
            Dim intContID As Integer = CInt(eCurRow.GetItemValue(Contract2.MasterChildBaseColumn))
            Dim intCheckContID As Integer = eCurRow.FindIntValue().Value

            If intCheckContID = intContID Then
                strEnded = "This Contract"
            Else
                ' Example: base column 7 and FindIntValue 9 give "Master". If master_contract_id
                ' is also 7, the label becomes "Child".
                strEnded = "Master"

                If eCurRow.HasNamedValue("master_contract_id") Then
                    If CInt(eCurRow.GetRawValue("master_contract_id")) = intContID Then
                        strEnded = "Child"
                    End If
                End If
            End If
        End If

        Return strEnded
    End Function

End Class
