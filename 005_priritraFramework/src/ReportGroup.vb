''' <summary>
''' Builds a report page for one node, titled with the node's kind plus " Reports", and registers an
''' audit report only when the database is ready and the node has an integer value.
''' </summary>
Friend NotInheritable Class ReportGroup
  Inherits ReportPage

  Private _reportName As String

  Public Sub New(ByVal node As DataNode, ByVal parentScreen As ScreenBase, ByVal context As SessionContext)

    MyBase.New(DataNode.QualifyName(node.GetName2()), parentScreen, context)

    If Session.Policy.IsDatabaseReady() And node.FindIntValue().HasValue Then
      Me.RegisterReport(New AuditReport(node.FindIntValue().Value, node.GetSourceTag(), node.GetName2(), node.GetKind(), context))
    End If

    ' set the title bar
    _reportName = node.GetKind() & " Reports"

  End Sub

  Public Overrides Function GetScreenTitle() As String
    Return _reportName
  End Function

End Class
