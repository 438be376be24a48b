' Shows the events logged for one process, plus its logged errors when there are any, with Refresh
' and Exit buttons. The constructor calls LoadProcessLogs, which loads the process record and
' builds the event grid and the optional error view into fields. AddScreenContent then lays these
' out in tables. ProcessEvent reloads them on refresh or navigates back on exit. Because
' AddScreenContent uses _processLog without a check, the logs must be loaded before content is
' added.
Imports System.Web.UI.WebControls

Partial Friend NotInheritable Class EventListingScreen
    Inherits ScreenBase

    ''' <summary>
    ''' Only Normal mode makes LoadProcessLogs load anything; in any other mode the grid fields keep
    ''' their earlier values.
    ''' </summary>
    Protected _displayMode As DisplayMode = DisplayMode.Normal
    Protected _processLog As ScheduleEventGrid
    Protected _errorLog As AppLogView
    Protected _processRecord As ProcessEntity
    Protected _processId As Integer
    Private _toolBar As Boolean = False

    Public Sub New(ByVal processId As Integer, ByVal parent As ScreenBase, ByVal appCtxt As SessionContext)
        MyBase.New(parent, appCtxt)
        _processId = processId
        ' Loading here means _processLog exists before AddScreenContent first dereferences it.
        LoadProcessLogs()
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal functionsContainer As WebControl)

        Dim fncTable As New Table
        functionsContainer.Controls.Add(fncTable)
        Dim funcrow As New TableRow
        fncTable.Rows.Add(funcrow)

        Dim funccell As New TableCell
        funccell.CssClass = "screenfunctioncell"
        funcrow.Cells.Add(funccell)
        ' The third argument is the source id that ProcessEvent switches on, here "refresh".
        Dim funcBtn As New ScreenFunctionButton("Refresh", "Refresh the screen display", "refresh", "0")
        funccell.Controls.Add(funcBtn)

        funccell = New TableCell
        funccell.CssClass = "screenfunctioncell"
        funcrow.Cells.Add(funccell)
        Dim exitBtn As New ScreenFunctionButton("Exit", "Return to the previous screen", "return", "0")
        funccell.Controls.Add(exitBtn)

        Dim dscCell As TableCell
        Dim mainTable As New Table
        mainTable.Width = New Unit(600)
        functionsContainer.Controls.Add(mainTable)

        Dim dscRow As New TableRow
        mainTable.Rows.Add(dscRow)
        dscCell = New TableCell
        dscRow.Cells.Add(dscCell)

        dscCell.Text = "<b>" & "The following events were logged during this process:</b>"

        dscRow = New TableRow
        mainTable.Rows.Add(dscRow)
        dscCell = New TableCell
        dscRow.Cells.Add(dscCell)
        ' In Normal mode LoadProcessLogs always builds _processLog, whereas _errorLog below exists
        ' only when errors were found.
        Me._processLog.StyleControl(dscCell)

        If Not _errorLog Is Nothing Then
            dscRow = New TableRow
            mainTable.Rows.Add(dscRow)
            dscCell = New TableCell
            dscRow.Cells.Add(dscCell)

            dscCell.Text = "<b>" & "The following errors were logged during this process:</b>"

            dscRow = New TableRow
            mainTable.Rows.Add(dscRow)
            dscCell = New TableCell
            dscRow.Cells.Add(dscCell)
            _errorLog.StyleControl(dscCell)
        End If

    End Sub

    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal sourceId As String, ByVal argument As String, ByVal identifier As String)

        Dim targetId As String = sourceId

        ' Source ids other than the two handled here do nothing.
        Select Case targetId
            Case "refresh"
                ' A refresh rebuilds the process record, event grid and error view from the
                ' database, replacing the previous objects.
                LoadProcessLogs()
            Case "return"
                Me.NavigateBack()
        End Select

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Event Listing"
    End Function

    Protected Sub LoadProcessLogs()

        If Me._displayMode = DisplayMode.Normal Then
            Dim connection As DbConnectionSettings = Session.GetCurrentConnection()
            Dim listName As String = EntityList.QualifyListName("OneProcess")
            Dim processes As New ProcessRecord(connection, listName, Me._processId)
            processes.Load()
            ' Only the first record of the one-process list is kept. If the list is empty,
            ' _processRecord keeps whatever value it had before.
            For Each procRecord As ProcessRecord2 In processes
                _processRecord = CType(procRecord.GetRecord(), ProcessEntity)
                Exit For
            Next

            ' The grid is given the same qualified ProcessEvents name that the loop below reads
            ' from _processRecord.
            Me._processLog = New ScheduleEventGrid("Events", EntityList.QualifyListName("ProcessEvents"), _processRecord, Session, Me)

            Dim eventHasEnd As Boolean = False

            ' eventHasEnd becomes True at the first event whose type code IsKnownEventCode
            ' accepts; later events are not checked.
            For Each evtRecord As DataFieldBase In _processRecord.GetObject(EntityList.QualifyListName("ProcessEvents"))
                Dim evtTypeID As Integer = CInt(evtRecord.GetRecord().GetRawValue("event_type_id"))
                If EventTypeRecord2.IsKnownEventCode(evtTypeID) Then
                    eventHasEnd = True
                    Exit For
                End If
            Next

            'We also want to inform the user about errors on the process, if it has 
            'ended with an error 
            If Not _processRecord.HasNamedValue("process_end_time") _
                Or eventHasEnd Then
                ' Errors are loaded when the process has no end time yet or a known event code was
                ' found. For example, a process that has an end time and no such event skips this
                ' block and clears _errorLog.
                Dim errors As New AppLogTable(Session.GetCurrentConnection(), EntityList.QualifyListName("ProcessErrors"))
                errors.WriteProcessLog(_processId)
                errors.Load()
                If errors.Count > 0 Then
                    ' The error table is stored on the process record under the qualified
                    ' ProcessErrors name, and that same name is handed to AppLogView along with
                    ' _processRecord.
                    _processRecord.SetItemValue(EntityList.QualifyListName("ProcessErrors"), errors)
                    Me._errorLog = New AppLogView("Errors", EntityList.QualifyListName("ProcessErrors"), _processRecord, Session, Me)
                Else
                    ' Clearing the view on a refresh makes AddScreenContent drop the whole error
                    ' section when no errors remain.
                    Me._errorLog = Nothing
                End If
            Else
                Me._errorLog = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returning False turns off the screen counter for this screen.
    ''' </summary>
    Protected Overrides Function ShowScreenCounter() As Boolean
        Return False
    End Function

End Class
