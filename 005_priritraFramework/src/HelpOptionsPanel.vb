''' <summary>
''' A report page titled Help Options that offers one user guide link for the session's application
''' code.
''' </summary>
Friend NotInheritable Class HelpOptionsPanel
	Inherits ReportPage

	Public Sub New(ByVal a As ScreenBase, ByVal b As SessionContext)

		MyBase.New(DataNode.QualifyName("cm_help"), a, b)
		Me.RegisterReport(New UserGuideLink(Me.Session.Policy._appCode, b))

	End Sub

	Public Overrides Function GetScreenTitle() As String
		Return "Help Options"
	End Function

End Class
