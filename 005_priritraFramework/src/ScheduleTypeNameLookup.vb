''' <summary>
''' Turns a schedule type id into text by reading the wf_sched_type row whose sched_type_id equals
''' the record value and returning its ScheduleType source tag. It returns an empty string when no
''' row matches, and it closes the reader in both cases.
''' </summary>
Friend Class ScheduleTypeNameLookup
    Inherits CachedLookup

    Public Sub New(ByVal aTable As String, ByVal aColumn As String)
        MyBase.New(DataNode.QualifyWithHash(aTable, aColumn))
    End Sub

    Protected Overrides Function ResolveValue(ByVal aRecord As Object, ByVal aNode As DataNode) As String
        Dim lDescription As String
        Dim lReader As System.Data.IDataReader
        Dim lQuery As QueryBuilder

        lQuery = New QueryBuilder(aNode.Owner)
        lReader = lQuery.ReadByNumber("wf_sched_type", "sched_type_id", CInt(aRecord))
        lDescription = ""
        If lReader.Read Then
            Dim lListItem As New ScheduleType(aNode.Owner, lReader)
            lDescription = lListItem.GetSourceTag()
        End If
        lReader.Close()
        Return lDescription

    End Function

End Class
