''' <summary>
''' Wraps rows of wf_sched_type as ScheduleType nodes: the reader constructor builds one from a data
''' row, the other an empty one, both using the inherited Connection. The key used to identify each
''' entry is the qualified sched_type_id.
''' </summary>
Friend NotInheritable Class ScheduleTypeRecord
  Inherits DataFieldBase

#Region " Constructor "

  Public Sub New(ByVal Settings As DbConnectionSettings, ByVal Row As System.Data.IDataReader)
    MyBase.New(Settings, "wf_sched_type", Row)
  End Sub

  Public Sub New(ByVal Settings As DbConnectionSettings)
    MyBase.New(Settings, "wf_sched_type")
  End Sub

#End Region

#Region " Public members "

  Protected Overrides Function CreateEmptyRecord() As DataNode
    Return New ScheduleType(Me.Connection)
  End Function

  Protected Overrides Function CreateRecord(ByVal Row As System.Data.IDataReader) As DataNode
    Return New ScheduleType(Me.Connection, Row)
  End Function

  Public Overrides Function GetKeyName() As String
    Return DataNode.QualifyWithHash("wf_sched_type", "sched_type_id")
  End Function

#End Region

End Class
