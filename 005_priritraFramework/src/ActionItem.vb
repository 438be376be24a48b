''' <summary>
''' Builds a "My Messages" picklist of system warnings about reminder processing, and opens contract
''' details when a message link is selected. IsVisible creates `_messages`, sets its key to the
''' message id, and appends the standard warnings. It reports the control visible only if at least
''' one message exists. BuildControl then renders that list with a single Message column, and
''' Compare orders rows by their numeric id. HandleRequest is separate: it reacts to
''' `SELECT_&lt;id&gt;` activities by loading that contract for the current user and switching the
''' template to its details page.
''' </summary>
Friend NotInheritable Class ActionItem

    Inherits PicklistBase

    ''' <summary>
    ''' No member here assigns this list except IsVisible, so BuildControl and AddStandardMessage
    ''' rely on IsVisible having run first in the request.
    ''' </summary>
    Private _messages As XmlListEntity

    Public Sub New(ByVal sessionContext As SessionContext, ByVal parent As ScreenBase)
        MyBase.New(sessionContext, parent)
    End Sub

    Public Overrides Sub BuildControl(ByVal ctrlContainer As System.Web.UI.WebControls.WebControl)

        RenderPicklist(ctrlContainer, _messages, New PicklistColumn() {New PicklistColumn("Message", DataNode.QualifyWithHash("messages", "message"), PicklistColumn.ColumnAlignment.Left)})

    End Sub

    Public Overrides Function GetEntityName() As String
        Return "My Messages"
    End Function

    Public Overrides Function AddExtraControls() As String
        Return "Shows messages for me"
    End Function

    Public Overrides Function GetControlId() As String
        Return "MyMessages"
    End Function

    Public Overrides Sub HandleRequest( _
        ByVal request As System.Web.HttpRequest, _
        ByVal response As System.Web.HttpResponse, _
        ByVal elementName As String, ByVal activity As String, _
        ByVal elementValue As String)

        ' The activity must split into exactly two parts: "select_42" gives {"select", "42"}, is
        ' matched case-insensitively and selects id 42. Any other shape is ignored, and a
        ' non-numeric second part makes CInt throw.
        Dim act() As String = activity.Split("_"c)
        If act.Length = 2 Then

            Select Case act(0).ToUpper
                Case "SELECT"
                    ' Select an Item Link
                    Dim Id As Integer = CInt(act(1))

                    ' The search is scoped to the current user's id and filtered to the single
                    ' contract, so a contract the user cannot see yields no row.
                    Dim oneContract As New ContractSearch(CInt(Permissions.Options.GetRawValue("user_id")), Permissions.GetCurrentConnection(), EntityList.QualifyListName("OneContract"))

                    oneContract.FilterContractId(Id)
                    oneContract.Load()

                    ' Show the details of the selected contract
                    Dim row As ContractRecord = DirectCast(oneContract.GetByKey(act(1)), ContractRecord)
                    ' Nothing matched the key, so the request ends without changing the page.
                    If row Is Nothing Then Exit Sub
                    Dim contract As Contract2 = DirectCast(row.GetRecord(), Contract2)
                    Dim detailsPage As New ContractDetailsPage(contract, Context, Permissions)

                    Permissions.SetTemplate(detailsPage)

            End Select
        End If

    End Sub

    Public Overrides Function GetKeyField() As String
        Return ""
    End Function

    Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer

        ' Ids are compared as integers, so id 2 sorts before id 10, and rows keep the order in
        ' which AddStandardMessage numbered them.
        Dim xId As Integer = CInt(DirectCast(x, DataFieldBase).GetRecord().GetItemValue(DataNode.QualifyWithHash("messages", "id")))
        Dim yId As Integer = CInt(DirectCast(y, DataFieldBase).GetRecord().GetStringOrEmpty(DataNode.QualifyWithHash("messages", "id")))

        If xId > yId Then
            Return 1
        ElseIf xId = yId Then
            Return 0
        Else
            Return -1
        End If
    End Function

    ' Adds standard messages
    Private Sub AppendStandardMessages(ByVal myMessagesCollection As XmlListEntity)

        ' Check for recent reminder processing activity :
        Dim processCollection As New ProcessRecord(Permissions.GetCurrentConnection(), EntityList.QualifyListName("RecentProcesses"), Today.AddDays(-6), Today.AddDays(1))

        processCollection.Load()

        ' No processes fall in the window from six days ago to tomorrow. A deferred count of all
        ' processes then tells "never run" apart from "not run for over a week".
        If processCollection.Count = 0 Then
            Dim processCount As ProcessRecord = New ProcessRecord(Permissions.GetCurrentConnection(), EntityList.QualifyListName("ProcessCount"))
            processCount._isDeferred = True
            processCount.Load()
            If processCount.Count = 0 Then
                AddStandardMessage("WARNING: Reminder Processing hasn't been run yet. Reminder processing is scheduled to run automatically every night. Please contact support if this message is still visible tomorrow.", True)
            Else
                AddStandardMessage("WARNING: Reminder Processing has not been run for over a week. Please contact support to ensure that reminder processing is being run on a daily basis.", True)
            End If
        Else
            ' Get the latest end time
            Dim latestProcess As DataFieldBase = Nothing
            Dim LatestEndTime As Date? = Nothing
            Dim x As ProcessRecord2

            For Each x In processCollection

                ' Only processes with status "C" that also carry an end time compete for the
                ' latest end time.
                If x.GetRecord().GetRawValue("process_status").ToString() = "C" And x.GetRecord().HasNamedValue("process_end_time") Then
                    If Not LatestEndTime.HasValue Then
                        LatestEndTime = CDate(x.GetRecord().GetRawValue("process_end_time"))
                        latestProcess = x
                    ElseIf LatestEndTime.HasValue And LatestEndTime.Value < CDate(x.GetRecord().GetRawValue("process_end_time")) Then
                        LatestEndTime = CDate(x.GetRecord().GetRawValue("process_end_time"))
                        latestProcess = x
                    End If
                End If

            Next

            ' Processes exist in the window, but none qualified above.
            If latestProcess Is Nothing Then
                AddStandardMessage("WARNING: Reminder Processing has not completed successfully in over a week. Please contact support.", True)
            Else
                ' Example: a latest end time three days before Now is earlier than Now minus two
                ' days, so the warning is added.
                If Now.AddDays(-2) > LatestEndTime.Value Then
                    AddStandardMessage("WARNING: Reminder Processing has not completed successfully in over two days. Please contact support.", True)
                End If
            End If
        End If

    End Sub

    ' Support adding a standard message
    Private Sub AddStandardMessage(ByVal message As String, ByVal isStandard As Boolean)
        ' The id is the list count before adding, so messages are numbered 0, 1, 2… in the order
        ' they are added. The messages are always flagged with the alert flag passed in, which
        ' every caller here sets to True.
        Dim msg As New DmEntityList(Permissions.GetCurrentConnection(), "messages")
        msg.GetRecord().SetValue("message", message)
        msg.GetRecord().SetItemValue(AlertFlagName, isStandard)
        msg.GetRecord().SetItemValue(DataNode.QualifyWithHash("messages", "id"), _messages.Count)
        _messages.AddEntity(msg)
    End Sub

    Public Overrides Function ShowAllRows() As Boolean
        Return False
    End Function

    Public Overrides Function IsVisible() As Boolean

        ' The list is rebuilt on every call, so repeated calls do not accumulate duplicate
        ' warnings.
        _messages = New XmlListEntity(Permissions.GetCurrentConnection(), _
           EntityList.QualifyListName("Messages"), "messages")
        _messages.SetListKeyNamespace(DataNode.QualifyWithHash("messages", "id"))
        AppendStandardMessages(_messages)

        Return _messages.Count > 0 ' Always load if there is data
    End Function

End Class
