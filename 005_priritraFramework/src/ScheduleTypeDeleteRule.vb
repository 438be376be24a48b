''' <summary>
''' Removal check that refuses to delete a record whose sched_type_id is 2, adding this rule's
''' violation and returning False; the connection and transaction passed in are not used.
''' </summary>
Friend NotInheritable Class ScheduleTypeDeleteRule
    Inherits ValidationRuleBase

    Public Sub New(ByVal item As DataNode)
        MyBase.New(item)
    End Sub

    Public Overrides Function ValidateRemoval(ByVal item As DataNode, ByVal violations As ItemCollection, ByVal dbConnection As Data.OleDb.OleDbConnection, ByVal dbTransaction As Data.OleDb.OleDbTransaction) As Boolean

        Dim schedTypeId As Integer = CInt(item.GetRawValue("sched_type_id"))
        Dim success As Boolean = schedTypeId <> 2

        If Not success Then
            AddViolation(violations)
        End If

        Return success

    End Function

    Public Overrides Function GetRuleName() As String
        Return "You may not delete the end date"
    End Function

End Class
