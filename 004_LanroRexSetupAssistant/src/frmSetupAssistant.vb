' Runs a setup wizard: a ListView lists setup tasks, a panel hosts the selected task's control,
' and Back/Next buttons move the selection. On load it requires the current Windows identity to be
' in the Administrators role, then takes the summary, IIS and top-level task lists from
' SetupTaskHelper, checks their statuses and shows them. Each list item carries its SetupTask in
' Tag. Selecting a group replaces the list with that group's tasks plus a "Go Back" item, and
' selecting a plain task hosts a fresh control from GetNewControl. The selected index drives
' button state, highlighting, auto-advance in RecheckAll and the index saved across a restart.
Imports System.Security.Principal

Friend Class frmSetupAssistant

#Region " Member Variables and Constants "
    ''' <summary>
    ''' Set in the constructor, so GetForm returns the most recently constructed instance and
    ''' Nothing before any exists.
    ''' </summary>
    Private Shared _form As frmSetupAssistant

    ''' <summary>
    ''' Image indexes into the list view's image list; GetStatusIcon uses only Check, Error,
    ''' Exclamation and Stop.
    ''' </summary>
    Friend Const SYMBOL_Add As Integer = 0
    Friend Const SYMBOL_Check As Integer = 1
    Friend Const SYMBOL_Delete As Integer = 2
    Friend Const SYMBOL_Edit As Integer = 3
    Friend Const SYMBOL_Error As Integer = 4
    Friend Const SYMBOL_Exclamation As Integer = 5
    Friend Const SYMBOL_Info As Integer = 6
    Friend Const SYMBOL_Refresh As Integer = 7
    Friend Const SYMBOL_Stop As Integer = 8

    ''' <summary>
    ''' Text of the extra last item in group view; its Tag is Nothing, so
    ''' ListView1_SelectedIndexChanged recognizes it by this text.
    ''' </summary>
    Friend Const TEXT_GoBack As String = "Go Back"

    Private summaryTask As TaskInstallationSummary
    Private iisTask As TaskIIS
    Private topLevelTasks() As SetupTask

    ''' <summary>
    ''' True while cmdNext_Click runs, which stops RecheckAll from advancing the selection during
    ''' that time.
    ''' </summary>
    Private currentlyMovingNext As Boolean = False

#End Region

#Region " Main Form Interaction "

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _form = Me
    End Sub

    Public Shared Function GetForm() As frmSetupAssistant
        Return _form
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If NotificationTools.ConfirmYesNo("Are you sure you wish to cancel the LanroRex Setup Assistant?") Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If

    End Sub


    Private Sub frmSetupAssistant_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Ensure Elevated Privileges
        Dim principal As WindowsPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent)

        ' Under UAC an unelevated administrator token reports False here, hence the advice to use
        ' "Run as administrator".
        Dim hasAdministrativeRight As Boolean = principal.IsInRole(WindowsBuiltInRole.Administrator)

        If Not hasAdministrativeRight Then
            NotificationTools.WarningPrompt("The LanroRex Setup Assistant Requires Administrative Privileges" & ControlChars.CrLf & ControlChars.CrLf & "Please ""Run as administrator"" via the windows start menu")
            Application.Exit()
            ' Returning keeps RefreshGroups from running while the application shuts down.
            Return
        End If

        Call RefreshGroups()

    End Sub

    ''' <summary>
    ''' Re-runs every status check, refreshes each item's icon and rebuilds the selected task's
    ''' control so it reflects the new status.
    ''' </summary>
    Friend Sub RecheckAll()

        Call SetupTaskHelper.CheckAllStatuses()

        Dim lvi As ListViewItem
        Dim task As SetupTask

        For Each lvi In Me.ListView1.Items

            task = CType(lvi.Tag, SetupTask)
            If task Is Nothing Then Continue For
            lvi.ImageIndex = GetStatusIcon(task.Status)

            ' If the selected task has become Valid and it is not the last item, the selection
            ' moves on. The next item is then the selected one, so it can advance again. For
            ' example, with four items, item 1 selected and items 1 and 2 Valid, the selection
            ' ends on item 3 and item 3's control is shown.
            If lvi.Index = SelectedIndex() AndAlso task.Status = SetupTaskStatus.Valid And Not currentlyMovingNext Then
                If lvi.Index < Me.ListView1.Items.Count - 1 Then
                    Me.GoNext()
                End If
            End If

            If lvi.Index = SelectedIndex() Then
                Me.pnlTaskSetup.Controls.Clear()
                Me.pnlTaskSetup.Controls.Add(task.GetNewControl(Me))
            End If

        Next

    End Sub

    Private Sub RefreshGroups()

        Dim task As SetupTask

        summaryTask = SetupTaskHelper.SummaryTask
        iisTask = SetupTaskHelper.IISTask
        topLevelTasks = SetupTaskHelper.AllTasks

        ' Statuses are checked before display so the icons and the terminal cut-off use current
        ' results.
        Call SetupTaskHelper.CheckAllStatuses()

        For Each task In topLevelTasks
            If SetupTaskStatusHelper.IsTerminal(task.Status) Then
                Exit For
            End If
        Next

        Me.DisplayTopLevelTasks()

    End Sub

#End Region

#Region " Group Details "

    ''' <summary>
    ''' Numbers the tasks into task.Index and stops after the first task with a terminal status, so
    ''' tasks after a blocking failure are not listed. With five tasks where the third is
    ''' InvalidTerminal, three items appear with indexes 0 to 2.
    ''' </summary>
    Private Sub DisplayTopLevelTasks()

        Dim lvi As ListViewItem
        Dim task As SetupTask

        Me.lblSetupTasks.Text = "Setup Tasks"

        Dim items As New List(Of ListViewItem)
        Dim terminalItemFound As Boolean = False

        Dim idx As Integer = -1
        For Each task In topLevelTasks
            idx += 1
            task.Index = idx

            lvi = New ListViewItem(task.TaskName)
            lvi.ImageIndex = GetStatusIcon(task.Status)
            lvi.Text = task.TaskName
            lvi.ToolTipText = task.TaskTooltip
            items.Add(lvi)
            lvi.Tag = task

            If SetupTaskStatusHelper.IsTerminal(task.Status) Then Exit For
        Next

        Me.ListView1.Items.Clear()
        Me.ListView1.Items.AddRange(items.ToArray)

        ' StartupIndex is set by cmdRefreshList_Click before a restart. It is used once and then
        ' cleared, so later redisplays such as Go Back start at item 0.
        Dim index As Integer = 0
        If ConfigTools.StartupIndex.HasValue Then
            index = ConfigTools.StartupIndex.Value
            ConfigTools.StartupIndex = Nothing
        End If

        Call SelectTaskByIndex(index)
        Call RefreshButtonState()

    End Sub

    ''' <summary>
    ''' Lists a group's tasks with the same terminal cut-off, then appends the Go Back item and
    ''' selects the first entry.
    ''' </summary>
    Private Sub DisplayGroupTasks(ByVal group As SetupTaskGroup)

        Dim lvi As ListViewItem
        Dim taskItem As ListViewItem
        Dim terminalItemFound As Boolean

        Me.lblSetupTasks.Text = group.TaskName & " Tasks"

        Dim items As New List(Of ListViewItem)
        terminalItemFound = False
        For Each task As SetupTask In group.Tasks

            taskItem = New ListViewItem(task.TaskName)
            taskItem.ImageIndex = Me.GetStatusIcon(task.Status)
            taskItem.Text = task.TaskName
            taskItem.ToolTipText = task.TaskTooltip
            items.Add(taskItem)
            taskItem.Tag = task
            If SetupTaskStatusHelper.IsTerminal(task.Status) Then Exit For
        Next

        ' Always appended, so the list has at least one item and SelectTaskByIndex(0) has
        ' something to select.
        lvi = New ListViewItem(TEXT_GoBack)
        items.Add(lvi)

        Me.ListView1.Items.Clear()
        Me.ListView1.Items.AddRange(items.ToArray)

        Call SelectTaskByIndex(0)

        Call RefreshButtonState()

    End Sub

    ''' <summary>
    ''' Any status other than Invalid, InvalidTerminal or Valid shows the exclamation icon.
    ''' </summary>
    Private Function GetStatusIcon(ByVal status As SetupTaskStatus) As Integer

        Select Case status

            Case SetupTaskStatus.Invalid
                Return SYMBOL_Error

            Case SetupTaskStatus.InvalidTerminal
                Return SYMBOL_Stop

            Case SetupTaskStatus.Valid
                Return SYMBOL_Check

            Case Else
                Return SYMBOL_Exclamation

        End Select

    End Function

    ''' <summary>
    ''' WinForms also raises this event when the selection is cleared during a change; in that case
    ''' only the panel and title are cleared and the buttons refreshed.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

        Dim taskControl As System.Windows.Forms.UserControl

        Me.pnlTaskSetup.Controls.Clear()
        Me.lblTaskTitle.Text = ""

        If Me.ListView1.SelectedItems.Count > 0 Then

            Dim index As Integer = Me.ListView1.SelectedIndices(0)
            Dim lvi As ListViewItem = Me.ListView1.SelectedItems(0)
            Dim task As SetupTask = CType(lvi.Tag, SetupTask)

            ' The Go Back item's Tag is Nothing, so the TypeOf test is False and the text
            ' comparison decides.
            If TypeOf task Is SetupTaskGroup Then
                DisplayGroupTasks(CType(task, SetupTaskGroup))
            ElseIf lvi.Text = TEXT_GoBack Then
                Call DisplayTopLevelTasks()
            Else
                ' A task may return Nothing, which leaves the panel empty and the title blank.
                taskControl = task.GetNewControl(Me)
                If Not taskControl Is Nothing Then
                    Me.lblTaskTitle.Text = task.TaskName
                    taskControl.Top = 0
                    taskControl.Left = 0
                    Me.pnlTaskSetup.Controls.Add(taskControl)
                End If
            End If

        End If

        Call RefreshButtonState()
        Call UpdateItemStyle()

    End Sub

    Private Sub cmdGoBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Call Me.DisplayTopLevelTasks()

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Dim closeWindow As Boolean = True

        ' Only a summary status of Invalid asks for confirmation; other statuses close at once.
        If summaryTask.Status = SetupTaskStatus.Invalid Then
            If Not NotificationTools.ConfirmYesNo("There are installation tasks requiring attention. Do you still wish to close?") Then
                closeWindow = False
            End If
        End If

        If closeWindow Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Once the summary is valid, Enter triggers Finish instead of Next. Back is disabled on the
    ''' first item and Next on the last; with no selection, Next stays enabled.
    ''' </summary>
    Private Sub RefreshButtonState()

        If SetupTaskStatusHelper.IsValid(Me.summaryTask.Status) Then
            Me.AcceptButton = Me.cmdClose
            Me.cmdClose.Text = "Finish"
        Else
            Me.AcceptButton = Me.cmdNext
            Me.cmdClose.Text = "Close"
        End If

        If Me.ListView1.SelectedItems.Count > 0 Then
            Dim index As Integer = Me.ListView1.SelectedIndices(0)
            Me.cmdBack.Enabled = (index > 0)
            Me.cmdNext.Enabled = (index < (Me.ListView1.Items.Count - 1))
        Else
            Me.cmdBack.Enabled = False
            Me.cmdNext.Enabled = True
        End If

    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        ' A hosted control that implements IOnMoveNext can veto the step by returning False from
        ' DoMoveNext. Other controls advance one item. The code here adds at most one control to
        ' the panel at a time.
        For Each c As Control In Me.pnlTaskSetup.Controls()

            Me.currentlyMovingNext = True

            If TypeOf c Is IOnMoveNext Then
                Dim cOut As IOnMoveNext = CType(c, IOnMoveNext)
                If Not cOut.DoMoveNext() Then
                    Exit For
                Else
                    Me.SelectTaskByIndex(Me.SelectedIndex + 1)
                    Exit For
                End If
            Else
                Me.SelectTaskByIndex(Me.SelectedIndex + 1)
            End If

        Next

        ' With an empty panel the loop body never runs, so Next does nothing.
        Me.currentlyMovingNext = False

    End Sub


    ''' <summary>
    ''' Wraps out-of-range indexes: with four items, -1 selects item 3 and 4 selects item 0. The
    ''' list must hold at least one item. Setting Selected raises SelectedIndexChanged, which loads
    ''' the task's control.
    ''' </summary>
    Private Sub SelectTaskByIndex(ByVal index As Integer)

        Dim lvi As ListViewItem

        Dim _index As Integer = index
        If index < 0 Then _index = Me.ListView1.Items.Count - 1
        If index >= Me.ListView1.Items.Count Then _index = 0

        lvi = Me.ListView1.Items(_index)
        lvi.Selected = True
        lvi.Focused = True
        lvi.EnsureVisible()

        Call UpdateItemStyle()

    End Sub

    ''' <summary>
    ''' Paints the selected item in fixed blue on white text and resets every other item to the
    ''' system window colors.
    ''' </summary>
    Private Sub UpdateItemStyle()

        For Each lvi As ListViewItem In Me.ListView1.Items
            If lvi.Index = SelectedIndex() Then
                lvi.BackColor = Color.FromArgb(26, 102, 177)
                lvi.ForeColor = Color.White
            Else
                lvi.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Window)
                lvi.ForeColor = Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the selected item's Tag, which is Nothing when nothing is selected or Go Back is
    ''' selected.
    ''' </summary>
    Private Function CurrentTask() As SetupTask

        If Me.ListView1.SelectedItems.Count > 0 Then
            Dim task As SetupTask
            Dim lvi As ListViewItem
            lvi = Me.ListView1.SelectedItems(0)
            task = CType(lvi.Tag, SetupTask)
            Return task
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' -1 for no selection, so a caller that adds 1 gets item 0.
    ''' </summary>
    Private Function SelectedIndex() As Integer
        If Me.ListView1.SelectedItems.Count > 0 Then
            Dim index As Integer = Me.ListView1.SelectedIndices(0)
            Return index
        Else
            Return -1
        End If

    End Function

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click

        Call GoBack()

    End Sub

    ''' <summary>
    ''' From the first item this wraps to the last through SelectTaskByIndex.
    ''' </summary>
    Public Sub GoBack()
        Me.SelectTaskByIndex(Me.SelectedIndex - 1)
    End Sub

    Public Sub GoNext()
        Me.SelectTaskByIndex(Me.SelectedIndex + 1)
    End Sub

    ''' <summary>
    ''' Counts the top-level tasks, not the items currently shown.
    ''' </summary>
    Private Function NumTasks() As Integer

        Return Me.topLevelTasks.Count

    End Function

    ''' <summary>
    ''' Items with a Nothing Tag, such as Go Back, are skipped. If no later item is invalid, the
    ''' selection stays unchanged.
    ''' </summary>
    Public Sub MoveForwardToNextError()
        Dim lvi As ListViewItem
        Dim task As SetupTask

        ' The upper bound comes from the number of items shown. With
        ' no selection the search starts at item 0.
        For j As Integer = Me.SelectedIndex + 1 To Me.ListView1.Items.Count - 1
            lvi = Me.ListView1.Items(j)
            task = CType(lvi.Tag, SetupTask)
            If task IsNot Nothing AndAlso Not SetupTaskStatusHelper.IsValid(task.Status) Then
                Me.SelectTaskByIndex(j)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts at item 1, skipping item 0. The upper bound comes from the top-level task count.
    ''' </summary>
    Public Sub MoveForwardToFirstError()
        Dim lvi As ListViewItem
        Dim task As SetupTask

        For j As Integer = 1 To Me.NumTasks - 1
            lvi = Me.ListView1.Items(j)
            task = CType(lvi.Tag, SetupTask)
            If Not SetupTaskStatusHelper.IsValid(task.Status) Then
                Me.SelectTaskByIndex(j)
                Exit For
            End If
        Next
    End Sub


#End Region

    Private Sub cmdRefreshList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshList.Click

        If NotificationTools.ConfirmOkCancel("The LanroRex Setup Assistant will now restart") Then
            ' After the new instance starts, DisplayTopLevelTasks reads this index to reselect the
            ' same position.
            ConfigTools.StartupIndex = Me.SelectedIndex
            Application.Restart()
        End If

    End Sub

    Private Sub cmdDataExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDataExport.Click
        ' Shown modally and disposed when the Using block ends.
        Using exportForm As New frmDataExport()
            exportForm.ShowDialog()
        End Using
    End Sub
End Class
