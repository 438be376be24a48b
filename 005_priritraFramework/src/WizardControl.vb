Imports System.Web.UI

''' <summary>
''' Multi-step wizard screen. Steps come from an IContractPage, and enabled steps are keyed "1",
''' "2", ... in source order.
''' </summary>
Friend NotInheritable Class WizardControl
    Inherits ScreenBase

    Protected _isDirty As Boolean = False
    Protected _stepSource As IContractPage
    Protected _allSteps As Collection = New Collection
    ''' <summary>
    ''' Only enabled steps, keyed by their 1-based position. _currentStepIndex is one of these keys.
    ''' </summary>
    Protected _visibleSteps As Collection = New Collection
    Protected _currentStepIndex As Integer = -1
    Protected _currentStepControls As Collection = New Collection
    Protected _messages As ItemCollection = New ItemCollection

    Public Sub New(ByVal stepSource As IContractPage, ByVal parentScreen As ScreenBase, ByVal session As SessionContext)
        MyBase.New(parentScreen, session)
        _stepSource = stepSource

        'Cycle through the steps of the process
        Dim dc As WizardStep
        For Each dc In _stepSource.GetSteps(Me)
            _allSteps.Add(dc, vbNullString, Nothing, Nothing)
        Next

        ' Runs while the index is still -1, so there is no current step to keep. With no enabled
        ' step, key "1" is missing and every lookup of the current step fails.
        RefreshVisibleSteps()

        'Start on the first step
        _currentStepIndex = 1

    End Sub

    ''' <summary>
    ''' Returns to the first step
    ''' </summary>
    Public Sub GoToFirstStep()
        ' Does not call SetStepNumber on the steps, unlike the GOTOWIZARDSTEP and BACK events.
        _currentStepIndex = 1
    End Sub

    ''' <summary>
    ''' Returns the number of steps in the process
    ''' </summary>
    ''' <returns>count of wizard steps</returns>
    ''' <remarks>Call this instead of the collection count which adds disabled pages</remarks>
    Private Function GetCurrentStepCount() As Integer

        Dim i As Integer = 0

        'Cycle through the steps of the process
        Dim p As WizardStep
        For Each p In _allSteps
            'Increment the step count if the step is enabled
            If p.IsEnabled() Then
                i += 1
            End If
        Next

        Return i

    End Function

    ''' <summary>
    ''' Rebuilds the collection of enabled steps and keeps the current step selected.
    ''' </summary>
    Private Sub RefreshVisibleSteps()

        Dim currentId As String = Nothing

        ' The current step is remembered by id so it stays selected after renumbering. Example:
        ' with A, B, C and C current, disabling B re-keys C as "2" and the index becomes 2.
        If _currentStepIndex >= 0 And _visibleSteps.Contains(_currentStepIndex.ToString()) Then
            currentId = CType(_visibleSteps(_currentStepIndex.ToString()), WizardStep).GetStepId().ToString()
        End If

        _visibleSteps.Clear()

        Dim i As Integer = 0
        Dim dc As WizardStep
        For Each dc In _allSteps
            If dc.IsEnabled() Then
                i += 1
                _visibleSteps.Add(dc, i.ToString(), Nothing, Nothing)

                ' If the current step itself was disabled, the index moves to the next enabled
                ' step after it.
                If Not String.IsNullOrEmpty(currentId) Then
                    If currentId = dc.GetStepId().ToString() Then
                        _currentStepIndex = i
                    End If
                End If
            ElseIf Not String.IsNullOrEmpty(currentId) AndAlso currentId = dc.GetStepId().ToString() Then
                _currentStepIndex = i + 1
            End If
        Next

    End Sub


#Region " Step-by-step Editor "

    ''' <summary>
    ''' Builds the control hierarchy for viewing and editing the wizard steps.
    ''' </summary>
    ''' <param name="control">The control that receives the wizard.</param>
    Protected Overrides Sub AddScreenContent(ByVal control As WebControls.WebControl)

        ' The source is reloaded only while there are no uncommitted edits. _isDirty is cleared on
        ' cancel and on finish.
        If Not _isDirty Then
            _stepSource.LoadData()
        End If

        ' Refreshes so the tracker and the current-step lookup use the current IsEnabled results.
        RefreshVisibleSteps()

        Dim t As WebControls.Table, tr As WebControls.TableRow
        Dim tc As WebControls.TableCell

        t = New WebControls.Table
        t.CellPadding = 0
        t.CellSpacing = 0
        t.BorderWidth = 0

        control.Controls.Add(t)

        tr = New WebControls.TableRow
        t.Rows.Add(tr)

        'Add the cells for the status bar of the wizard
        tc = New WebControls.TableCell
        tc.CssClass = "steptrackercell"
        tc.VerticalAlign = WebControls.VerticalAlign.Top

        Dim tcControls As WebControls.TableCell
        tcControls = New WebControls.TableCell
        tcControls.VerticalAlign = WebControls.VerticalAlign.Top

        tr.Cells.Add(tc)
        tr.Cells.Add(tcControls)

        Dim t1 As WebControls.Table, tr1 As WebControls.TableRow, tc1 As WebControls.TableCell
        t1 = New WebControls.Table
        tc.Controls.Add(t1)
        tr1 = New WebControls.TableRow
        t1.Rows.Add(tr1)
        tc1 = New WebControls.TableCell()
        tr1.Cells.Add(tc1)
        tc1.Text = "<nobr>Progress Tracker</nobr>"
        tc1.CssClass = EditField.TitleKey

        'Add the steps to the tracker
        Dim iStepCount As Integer = 0
        Dim dc As WizardStep
        For Each dc In _visibleSteps
            iStepCount += 1

            tr1 = New WebControls.TableRow()
            t1.Rows.Add(tr1)
            tc1 = New WebControls.TableCell()
            tr1.Cells.Add(tc1)
            tc1.Text = iStepCount.ToString() + ": " + dc.GetTitle()

            'If the current step is selected, change the class
            If iStepCount = _currentStepIndex Then
                tc1.CssClass = "wizardsteptrackerselected"
            ElseIf iStepCount < _currentStepIndex Then
                tc1.CssClass = "wizardsteptrackerpast"
                tc1.Attributes.Add("onmouseover", "this.className = 'wizardsteptrackerhighlight';")
                tc1.Attributes.Add("onmouseout", "this.className = 'wizardsteptrackerpast';")
                tc1.Attributes.Add("onclick", "__doPostBack('GOTOWIZARDSTEP_" + iStepCount.ToString() + "');")
            Else
                tc1.CssClass = "wizardsteptracker"
            End If

            'Separator between the steps
            If iStepCount <> GetCurrentStepCount() Then
                tr1 = New WebControls.TableRow()
                t1.Rows.Add(tr1)
                tc1 = New WebControls.TableCell()
                tr1.Cells.Add(tc1)
            End If

        Next

        'Add the cell for the controls
        Dim t2 As WebControls.Table
        Dim tr2 As WebControls.TableRow
        Dim tc2 As WebControls.TableCell

        t2 = New WebControls.Table
        t2.CssClass = "contentTable"
        tcControls.Controls.Add(t2)

        'Add the controls to the table
        dc = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)
        ' Kept so the next postback loads values into the fields rendered now, whatever the index
        ' has become.
        _currentStepControls = CType(dc.GetEditFields(), Collection)

        For Each fld As EditField In _currentStepControls
            fld.RegisterClientScripts(Me)

            tr2 = New WebControls.TableRow
            t2.Rows.Add(tr2)
            tc2 = New WebControls.TableCell
            tr2.Cells.Add(tc2)
            tc2.CssClass = EditField.TitleKey

            tc2.Text = "<nobr>" + fld.Label + "</nobr>"

            tr2 = New WebControls.TableRow
            t2.Rows.Add(tr2)
            tc2 = New WebControls.TableCell
            tr2.Cells.Add(tc2)

            'Create the controls
            fld.ShowEditor(tc2)

            'Add error messages
            Dim first As Boolean = True
            For Each p As QueryParameters In _messages.Filter(fld)
                ' One message cell per field; later messages are added to the same cell.
                If first Then
                    tr2 = New WebControls.TableRow
                    t2.Rows.Add(tr2)
                    tc2 = New WebControls.TableCell
                    tr2.Cells.Add(tc2)
                    tc2.CssClass = "editscreenmessages_nowidth"
                End If
                ' Messages shorter than 75 characters stay on one line, and longer ones may wrap.
                If p.Key.Length < 75 Then
                    tc2.Text &= "<nobr>" & p.Key & "</nobr><BR>"
                Else
                    tc2.Text &= p.Key & "<BR>"
                End If

                first = False
            Next
        Next

        'Add the buttons page
        tr2 = New WebControls.TableRow
        t2.Rows.Add(tr2)
        tc2 = New WebControls.TableCell
        tr2.Cells.Add(tc2)

        Dim t3 As New WebControls.Table
        tc2.Controls.Add(t3)
        Dim t3r As New WebControls.TableRow
        t3.Rows.Add(t3r)

        Dim fc1 As ScreenFunctionButton
        ' Finish appears only on the last enabled step, and only when that step allows it. Any
        ' other step gets Continue.
        If _currentStepIndex = GetCurrentStepCount() And dc.IsFinishButtonEnabledOnThisPage() Then
            fc1 = New ScreenFunctionButton("Finish", "Finish entering data using this wizard", "FINISH", "0")
            fc1.AccessKey = "F"
        Else
            fc1 = New ScreenFunctionButton("Continue", "Continue to the next step", "CONTINUE", iStepCount.ToString())
            fc1.AccessKey = "C"
        End If
        tc2 = New WebControls.TableCell
        tc2.CssClass = "screenfunctioncell"
        t3r.Cells.Add(tc2)
        tc2.Controls.Add(fc1)

        ' Go Back is offered from step 2 onward.
        If _currentStepIndex > 1 Then
            Dim fc0 As ScreenFunctionButton
            fc0 = New ScreenFunctionButton("Go Back", "Return to the previous step", "BACK", "0")
            fc0.AccessKey = "B"
            tc2 = New WebControls.TableCell
            tc2.CssClass = "screenfunctioncell"
            t3r.Cells.Add(tc2)
            tc2.Controls.Add(fc0)
        End If

        Dim fc2 As ScreenFunctionButton
        fc2 = New ScreenFunctionButton("Cancel", "Exit from this wizard", "CANCEL", "0", "Do you wish to exit the wizard?")
        tc2 = New WebControls.TableCell
        tc2.CssClass = "screenfunctioncell"
        t3r.Cells.Add(tc2)
        tc2.Controls.Add(fc2)

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Dim currentStep As WizardStep
        currentStep = GetCurrentStep()

        Dim title As String
        title = _stepSource.GetTitle()

        Return title
    End Function

#End Region

#Region "Event Processing"

    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal action As String, ByVal id As String, ByVal argument As String)


        ' Actions match regardless of case.
        Select Case action.ToUpper()

            Case "GOTOWIZARDSTEP"
                'Make sure all the controls have been set to their applicable values
                AssignValuesToCurrentPage(request)

                'For the step tracker - go to the new step
                Dim dc As WizardStep
                For Each dc In Me._visibleSteps
                    'Sets the step number for the screen.
                    dc.SetStepNumber(CInt(id))
                Next

                'Set the current step to the new step
                _currentStepIndex = CInt(id)

            Case "CANCEL"

                'Do not commit the values on this page
                _stepSource.CancelChanges()
                _isDirty = False
                ' A nested wizard returns through its parent screen.
                If IsNested() Then
                    Parent.NavigateBack()
                Else
                    NavigateBack()
                End If

            Case "CONTINUE"

                ' Make sure all the controls have been set to their applicable values
                DoCommittingCommand(request)

            Case "BACK"

                'Go back a step
                _currentStepIndex -= 1
                'Make sure all the controls have been set to their applicable values
                AssignValuesToCurrentPage(request)

                'For the step tracker - go back a page
                Dim dc As WizardStep
                For Each dc In Me._visibleSteps
                    'Sets the step number for the screen.
                    dc.SetStepNumber(_currentStepIndex)
                Next

            Case "FINISH"

                'Relay that the finish button was pressed
                DoFinishCommand(request)


            Case "AUTOPOSTBACK"

                'Make sure all the controls have been set to their applicable values
                AssignValuesToCurrentPage(request)

                'Let the current step handle the postback
                Dim dc2 As WizardStep
                dc2 = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)
                dc2.HandleAutoPostBack()

            Case Else


                Dim dc As WizardStep
                dc = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)

                'Let individual page handle command
                If Not dc.HandleEvent(request, response, action, id, argument) Then
                    If dc.IsFinishButtonEnabledOnThisPage() Then

                        'They clicked on a "Finish" button on a page
                        DoFinishCommand(request)

                    Else
                        'There is no function button on the page
                        '    The default "Continue" is used
                        DoCommittingCommand(request)

                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' The wizard advances only when the page is complete and the step validates. Otherwise it
    ''' stays on the same step, and _messages holds the messages for the next render.
    ''' </summary>
    Private Sub DoCommittingCommand(ByVal request As System.Web.HttpRequest)

        'Set the value for each of the properties
        AssignValuesToCurrentPage(request)

        If PageIsComplete() Then
            Dim dc As WizardStep = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)

            If dc.ValidateStep() Then
                'Prepare for the next step
                dc.PostCommit()
                ' PostCommit runs before the refresh so the refresh sees enabled states as they
                ' are after the commit. The index is re-keyed by id before it is incremented, so a
                ' step newly enabled just after this one becomes the next step.
                RefreshVisibleSteps()
                If dc.IsEnabled() Then
                    _currentStepIndex += 1
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Order matters: commit the step, save the source, copy the target object into its data node,
    ''' clear _isDirty, then leave.
    ''' </summary>
    Private Sub DoFinishCommand(ByVal request As System.Web.HttpRequest)

        ' Make sure all the controls have been set to their applicable values
        AssignValuesToCurrentPage(request)

        If PageIsComplete() Then
            Dim dc As WizardStep = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)

            If dc.ValidateStep() Then
                'Prepare to exit the wizard
                dc.PostCommit()
                _stepSource.SaveChanges()

                Dim target As ObjectDefinition
                target = CType(_stepSource.GetTargetObject(), ObjectDefinition)
                target.CopyTo(_stepSource.GetDataNode())

                _isDirty = False

                'Then exit the form
                NavigateBack()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Make sure all the controls have been set to their applicable values
    ''' </summary>
    Private Sub AssignValuesToCurrentPage(ByVal request As System.Web.HttpRequest)

        'Load the posted value of each field on the current step
        Dim fld As EditField
        ' Before the first render this collection is empty and nothing is loaded.
        For Each fld In Me._currentStepControls
            fld.LoadPostedValue(request)
        Next

    End Sub

    ''' <summary>
    ''' Also stores the step's messages for rendering. A page counts as complete only if at least
    ''' one active message is a Success. No messages means not complete, and errors alone do not
    ''' matter here.
    ''' </summary>
    Private Function PageIsComplete() As Boolean

        Dim PageValidity As Boolean = False

        _messages = GetCurrentStep().GetMessages()

        Dim p As QueryParameters
        For Each p In _messages.FilterActive()
            If p.Context = MessageKind.Success Then
                PageValidity = True
            End If
        Next

        Return PageValidity

    End Function

    Public Function GetCurrentStep() As WizardStep
        Dim dc As WizardStep
        ' Fails when the index has no enabled step, for example when no step is enabled.
        dc = CType(_visibleSteps.Item(_currentStepIndex.ToString), WizardStep)
        Return dc
    End Function


#End Region

End Class

''' <summary>
''' The page a WizardControl edits: it supplies the steps, loads, saves or drops the data, and names
''' the record and the object the record is copied into on Finish.
''' </summary>
Friend Interface IContractPage
    Function GetSteps(ByVal wizard As Object) As System.Collections.IEnumerable
    Sub LoadData()
    Function GetTitle() As String
    Sub CancelChanges()
    Sub SaveChanges()
    Function GetTargetObject() As DataNode
    Function GetDataNode() As DataNode
End Interface
