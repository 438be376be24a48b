''' <summary>
''' Shows application log rows as a list with no row selector. The constructor passes fixed flags to
''' the base list and turns off the selector. BuildGroup supplies seven columns, each bound to an
''' app_log field. GetFirstContent gives the list a new ApplicationLogEntry on the session's current
''' connection. LoadPostedValue, OnDataBound and OnRefresh have empty bodies, so this view reads
''' nothing from the posted request and does no extra work after binding or on refresh.
''' </summary>
Friend NotInheritable Class AppLogView
  Inherits ListViewBase

  Public _isReadOnly2 As Boolean = True

  Public Sub New(ByVal psName As String, ByVal psSourceName As String, ByVal roDefRow As DataNode, ByVal risTraySet As SessionContext, ByVal reLookupList As ScreenBase)
    MyBase.New(psName, psSourceName, roDefRow, False, True, risTraySet, reLookupList)

    ' The selector is switched off after the base constructor has run, so this setting replaces
    ' whatever the base set up.
    _showSelector = False
  End Sub

  Public Overrides Sub LoadPostedValue(ByVal roCurrentInstance As System.Web.HttpRequest)

  End Sub

  Protected Overrides Function BuildGroup(ByVal roDefRow As DataNode, ByVal plFunctionId As String) As Collection
    Dim rolSelections As Collection

    rolSelections = New Collection

    ' The Add calls run in display order, and the returned Collection keeps that order, so moving
    ' a line here moves the column on screen.
    rolSelections.Add(New ContractValueCell("Log ID", DataNode.QualifyWithHash("app_log", "log_id"), roDefRow, False, 10, Context, Scripts))

    ' Log Time is the only column built as a DateFieldControl; the other six are ContractValueCell
    ' columns.
    rolSelections.Add(New DateFieldControl("Log Time", DataNode.QualifyWithHash("app_log", "log_time"), roDefRow, False, Context, Scripts))
    rolSelections.Add(New ContractValueCell("Message", DataNode.QualifyWithHash("app_log", "message"), roDefRow, False, 0, Context, Scripts))
    rolSelections.Add(New ContractValueCell("Exception", DataNode.QualifyWithHash("app_log", "exception_text"), roDefRow, False, 0, Context, Scripts))
    rolSelections.Add(New ContractValueCell("Program Trace", DataNode.QualifyWithHash("app_log", "exception_trace"), roDefRow, False, 0, Context, Scripts))
    rolSelections.Add(New ContractValueCell("Source", DataNode.QualifyWithHash("app_log", "exception_source"), roDefRow, False, 0, Context, Scripts))
    rolSelections.Add(New ContractValueCell("Exception Type", DataNode.QualifyWithHash("app_log", "exception_type"), roDefRow, False, 0, Context, Scripts))

    BuildGroup = rolSelections

  End Function

  Protected Overrides Function GetFirstContent() As DataNode
    ' A new entry is built on the connection that is current when this is called, not one saved
    ' when the view was built.
    GetFirstContent = New ApplicationLogEntry(Context.GetCurrentConnection())
  End Function

  Protected Overrides Sub OnDataBound()

  End Sub

  Protected Overrides Sub OnRefresh()

  End Sub
End Class
