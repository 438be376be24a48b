''' <summary>
''' Builds a virtual source_ref text field for scheduled events by loading the workflow schedule
''' named by the record's sched_id. The value is copied only when exactly one schedule loads;
''' otherwise, or without sched_id, it is empty. The cache key is constant.
''' </summary>
Friend NotInheritable Class SourceRefColumn
  Inherits CachedFieldBase

  Sub New()
    MyBase.New(DataNode.QualifyVirtual("wf_sched_event", "source_ref"), False)
  End Sub

  Protected Overrides Function GetCacheKey(ByVal p_bo As DataNode) As String
    GetCacheKey = "X"
  End Function

  Protected Overrides Function CreateField(ByVal p_bo As DataNode) As EntityField
    Dim l_link_name As String = ""
    If p_bo.HasNamedValue("sched_id") Then
      Dim l_schedules As New WorkflowSchedule(p_bo.Owner, EntityList.QualifyListName("Schedule"), CInt(p_bo.GetRawValue("sched_id")))
      l_schedules.Load()
      If l_schedules.Count = 1 Then
        Dim l_item As DataFieldBase = CType(l_schedules(0), DataFieldBase)
        l_link_name = l_item.GetRecord().GetRawValue("source_ref").ToString
      End If
    End If
    Return New TextProperty(FieldName, l_link_name)
  End Function

End Class
