Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Text

''<summary>
''Base class for screen objects. A Screen Object collects data and performs
''processing.  Screen Objects may retrieve and update data from the persistant
''data store
''</summary>
Friend MustInherit Class EditScreen
    Inherits ScreenBase

    ''' <summary>
    ''' Stores the definition node and wraps it in a new ObjectDefinition, which becomes the working
    ''' Record that the fields edit. Both DefaultMode and Mode start at the initial mode, and then
    ''' the OnInitialize hook runs. Because this runs inside the base constructor, any override
    ''' called here runs before the derived class's own field initializers. NamedFormBase subclasses
    ''' skip both the audit write and InitializeScreen, so they must set up their fields themselves.
    ''' </summary>
    Sub New(definitionNode As DataNode, context As SessionContext, parentScreen As ScreenBase, initialMode As ScreenMode)
        MyBase.New(parentScreen, context)
        Definition = definitionNode
        Record = New ObjectDefinition(definitionNode)
        DefaultMode = initialMode
        Mode = initialMode
        OnInitialize()
        If Not TypeOf Me Is NamedFormBase Then '<-- we don't want do do this on NamedFormBase, which inherits from this object
            ' An audit record is written only when the definition node yields an integer value.
            If definitionNode.FindIntValue().HasValue = True Then
                Dim policyId As Integer = Session.Policy.FindIntValue().Value
                ' Record and Session.Options must each yield an integer here, because .Value is
                ' read without a HasValue check and would throw on an empty result.
                AuditLogger.WriteAuditRecord(Session.GetCurrentConnection(), Record.GetName2, AuditLogger.AuditAction.Open_EditScreen, Record.FindIntValue().Value, Session.Options.FindIntValue().Value)
            End If
            ' InitializeScreen is where subclasses create their sections and fields. It runs after
            ' OnInitialize and after any audit write.
            InitializeScreen()
        End If
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Feedback items, mostly returned by the persister. Screen-level items come from FilterActive
    ''' and per-field items from Filter(field). The whole collection is replaced, not cleared, on
    ''' edit, update and delete.
    ''' </summary>
    Protected Messages As ItemCollection = New ItemCollection
    ''' <summary>
    ''' Decides how every field is rendered, which buttons appear, whether posted values are read,
    ''' and which lock CheckLocks tests.
    ''' </summary>
    Public Mode As ScreenMode
    ''' <summary>
    ''' The mode to return to when a save or delete does not report RecordSaved. The "edit" command
    ''' switches it to Edit.
    ''' </summary>
    Protected DefaultMode As ScreenMode
    ''' <summary>
    ''' While True, a Message-kind item with blank text is still printed as-is, instead of being
    ''' replaced by the generic corrections prompt.
    ''' </summary>
    Protected IsDeleting As Boolean = False

    ''' <summary>
    ''' The node the screen was built from. Delete queues this node directly, while saves reach it
    ''' only through Record.CopyTo after a successful update.
    ''' </summary>
    Protected Definition As DataNode
    Protected Record As ObjectDefinition

    ''' <summary>
    ''' Hides only the bottom button row. The top row from AddButtonRow(…, "0") is always added.
    ''' </summary>
    Friend ShowToolbar As Boolean = True
    ''' <summary>
    ''' Only read on the NamedFormBase branch of "update". When False, that branch accepts the
    ''' changes without running the persister.
    ''' </summary>
    Protected ValidateOnUpdate As Boolean = True
    ''' <summary>
    ''' Set by "cancel" just before NavigateBack, so code that runs afterwards can tell a cancel
    ''' from a normal return.
    ''' </summary>
    Protected IsCancelled As Boolean = False    'whether the form was cancelled
    ''' <summary>
    ''' Sections are keyed by their compact name, the same key that "selecttab" looks up. Insertion
    ''' order decides the tab order.
    ''' </summary>
    Protected Sections As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Starts as an unnamed placeholder so that AddField works on screens with no sections. The
    ''' first AddSection replaces it.
    ''' </summary>
    Protected CurrentSection As New FieldCollection("", "", Me)
    ''' <summary>
    ''' When set, messages are rendered once and then discarded at the end of AddScreenContent.
    ''' </summary>
    Protected ResetMessages As Boolean = False

#End Region

#Region " Variable assignment "

    ''' <summary>
    ''' Receives "detailfield" and every command that ProcessEvent does not recognise.
    ''' </summary>
    Protected MustOverride Sub ProcessDetailAction(request As HttpRequest, command As String, argument As String, extra As String)

    Public MustOverride Sub InitializeScreen()

    ''' <summary>
    ''' Runs from the base constructor before InitializeScreen. The default does nothing.
    ''' </summary>
    Protected Overridable Sub OnInitialize()
        'do nothing
    End Sub

#End Region

#Region " Rendering the screen "

    ''' <summary>
    ''' Shared helper so the main layout uses the same zero spacing and one-pixel padding
    ''' everywhere.
    ''' </summary>
    Shared Function CreateLayoutTable() As System.Web.UI.WebControls.Table
        Dim layoutTable As New System.Web.UI.WebControls.Table
        layoutTable.CellSpacing = 0
        layoutTable.CellPadding = 1
        Return layoutTable
    End Function

    ''' <summary>
    ''' Builds rows in a fixed order: the top buttons, the screen-level messages, the tab strip,
    ''' then each field of the current section followed by its own message row. After that come the
    ''' hidden text controls, the bottom buttons, and finally the optional message reset.
    ''' </summary>
    Protected Overrides Sub AddScreenContent(container As System.Web.UI.WebControls.WebControl)
        'this does not render the framing; just the contents

        Dim myTable As System.Web.UI.WebControls.Table = CreateLayoutTable()
        container.Controls.Add(myTable)
        AddButtonRow(myTable, "0") 'renders the top buttons

        Dim myCell As System.Web.UI.WebControls.TableCell
        Dim myScreenField As EditField
        Dim myMessage As QueryParameters

        'try to write out the errors if any 
        Dim listTable As System.Web.UI.WebControls.Table = Nothing

        ' FilterActive yields the screen-level messages. Per-field messages are rendered later,
        ' under each field.
        For Each myMessage In Messages.FilterActive
            Dim messageRow As New System.Web.UI.WebControls.TableRow
            Dim messageCell As New System.Web.UI.WebControls.TableCell
            Dim listRow As System.Web.UI.WebControls.TableRow = Nothing
            Dim listCell As System.Web.UI.WebControls.TableCell = Nothing
            messageCell.CssClass = "editscreenmessages"
            messageCell.ColumnSpan = 2
            messageRow.Cells.Add(messageCell)

            Select Case myMessage.Context
                Case MessageKind.List
                    ' The first List message creates a nested table with a header line, and adds
                    ' its message row to the layout exactly once. Later List messages only append
                    ' rows to that nested table, so their own messageRow is never added.
                    If listTable Is Nothing Then
                        listTable = New System.Web.UI.WebControls.Table
                        messageCell.Controls.Add(listTable)
                        'render the first line
                        listRow = New System.Web.UI.WebControls.TableRow
                        listTable.Rows.Add(listRow)
                        listCell = New System.Web.UI.WebControls.TableCell
                        listRow.Cells.Add(listCell)
                        listCell.Text = "Details not saved due to the following error messages. Please contact your administrator."
                        listCell.ColumnSpan = 2
                        listCell.CssClass = "editscreenmessages"
                        myTable.Rows.Add(messageRow)
                    End If
                    listRow = New System.Web.UI.WebControls.TableRow
                    listTable.Rows.Add(listRow)
                    listCell = New System.Web.UI.WebControls.TableCell
                    listRow.Cells.Add(listCell)
                    listCell.CssClass = "editscreenmessages"
                    listCell.Text = "-"
                    listCell.ColumnSpan = 1
                    listCell = New System.Web.UI.WebControls.TableCell
                    listRow.Cells.Add(listCell)
                    ' List text is HTML-escaped. The Message and NewLine kinds below insert the
                    ' key into the cell as markup.
                    listCell.Text = TextProperty.EscapeHtml(myMessage.Key)
                    listCell.CssClass = "editscreenmessages"
                    listCell.ColumnSpan = 1

                Case MessageKind.Message
                    ' For example, when a save fails with an empty message key and IsDeleting is
                    ' False, the user sees the generic "make the required corrections" prompt
                    ' instead.
                    If IsDeleting Or myMessage.Key.Trim.Length > 0 Then
                        messageCell.Text = "<nobr>" & myMessage.Key & "</nobr>"
                    Else
                        messageCell.Text = "<nobr>Please make the required corrections and try again.</nobr>"
                    End If
                    myTable.Rows.Add(messageRow)

                Case MessageKind.NewLine
                    ' Text shorter than 75 characters is kept on one line. Longer text is allowed
                    ' to wrap, and each CRLF becomes a line break, so a 120-character message with
                    ' one CRLF shows as two lines.
                    If myMessage.Key.Length < 75 Then
                        messageCell.Text = "<nobr>" & myMessage.Key & "</nobr>"
                    Else
                        messageCell.Text = myMessage.Key.Replace(vbCrLf, "<br/>")
                    End If
                    myTable.Rows.Add(messageRow)

                Case MessageKind.RecordSaved
                    messageCell.Text = "<nobr>Record Saved</nobr>"
                    myTable.Rows.Add(messageRow)

            End Select

        Next

        'display the tabs
        If Sections.Count > 0 Then
            ' The tab strip appears only when at least one section has been added. It sits in a
            ' single cell spanning three columns.
            Dim tabRow As New System.Web.UI.WebControls.TableRow
            myTable.Rows.Add(tabRow)
            Dim tabCell As New System.Web.UI.WebControls.TableCell
            tabCell.ColumnSpan = 3
            tabRow.Cells.Add(tabCell)


            Dim tabTable As New System.Web.UI.WebControls.Table
            tabTable.CellPadding = 0
            tabTable.CellSpacing = 0
            tabCell.Controls.Add(tabTable)
            Dim tabStripRow As New System.Web.UI.WebControls.TableRow
            tabTable.Rows.Add(tabStripRow)

            'we need an array not a collection
            'otherwise the tabs appear in the wrong order
            Dim visibleTabs As FieldCollection()
            ' Disabled sections are dropped here, so they get no tab even though GetAllFields
            ' still returns their fields.
            visibleTabs = GetVisibleSections()
            Dim tabIndex As Integer
            For tabIndex = 0 To visibleTabs.Length - 1

                ' Each tab is preceded by a 10-unit spacer cell, and one more spacer closes the
                ' strip after the loop.
                Dim tabStripCell As New System.Web.UI.WebControls.TableCell
                tabStripCell.Text = "&nbsp;"
                tabStripCell.Width = New System.Web.UI.WebControls.Unit(10)
                tabStripCell.CssClass = "tabstripspacer"
                tabStripRow.Controls.Add(tabStripCell)

                tabStripCell = New System.Web.UI.WebControls.TableCell
                Dim tab As FieldCollection = visibleTabs(tabIndex)
                ' Tabs are matched by display Name, not by compact name. The selected tab gets no
                ' click handler.
                If tab.Name = CurrentSection.Name Then
                    tabStripCell.CssClass = "tabstripselected"
                Else
                    ' An unselected tab is highlighted when any of its fields has an inactive
                    ' message, so errors on hidden tabs remain visible.
                    If SectionHasMessages(tab) Then
                        tabStripCell.CssClass = "tabstripmessage"
                    Else
                        tabStripCell.CssClass = "tabstripnotselected"
                    End If
                    ' Posts back "selecttab_" plus the compact name. ProcessEvent receives the
                    ' part after the prefix as the argument and uses it as the Sections key.
                    tabStripCell.Attributes.Add("onclick", "__doPostBack('selecttab_" & tab.GetCompactName & "')")
                End If
                tabStripCell.Text = "<nobr>&nbsp;" & tab.Name & "&nbsp;</nobr>"
                tabStripCell.ToolTip = tab.Description

                tabStripRow.Controls.Add(tabStripCell)
            Next
            Dim lastSpacer As New System.Web.UI.WebControls.TableCell
            lastSpacer.Text = "&nbsp;"
            lastSpacer.CssClass = "tabstripspacer"
            tabStripRow.Controls.Add(lastSpacer)

        End If
        'show the main screen controls
        Dim myFirstFieldController As Integer = 0
        ' Ends up holding the value cell of the last field rendered. It stays Nothing only when
        ' the current section has no fields.
        myCell = Nothing
        'render textbox fields as readonly since the user won't be updating them
        For Each myScreenField In CurrentSection.GetItems
            ' Counts the TextFieldControls in the section. The hidden-control step below depends
            ' on this count being exactly 1.
            If TypeOf myScreenField Is TextFieldControl Then myFirstFieldController = myFirstFieldController + 1

            'show the field name in its own row
            '2002-08-14: this should not be shown if it is also the record name for the page
            If Not myScreenField.GetActive And myScreenField.GetLabel.Length > 0 Then
                ' A field that is not active but has a label gets its label on a separate row
                ' above. Its value cell then spans both columns.
                Dim myRow As New TableRow
                Dim myFirstCell As New TableCell
                myRow.Cells.Add(myFirstCell)
                myTable.Rows.Add(myRow)
                myScreenField.AddLabelControl(myFirstCell) 'display name
            End If

            Dim myTableRow As New TableRow
            myTableRow.CssClass = "editrow"
            myTable.Rows.Add(myTableRow)

            'first, show the field name in the first cell
            '2002-08-14 Edited: only display field name for screenfields that are children of records
            '2003-01-23 Edited: display all field names, to fit requirements of form fields
            If myScreenField.GetActive Then
                ' An active field puts its label in a fixed 200-pixel first column, beside the
                ' value.
                Dim myFirstCell As New TableCell
                myFirstCell.Width = New Unit(200, UnitType.Pixel)
                myTableRow.Cells.Add(myFirstCell)

                myScreenField.AddLabelControl(myFirstCell) 'display name
            End If

            'now show the field itself in the next cell
            Dim mySecondCell As New TableCell
            myCell = mySecondCell
            If Not myScreenField.GetActive Then
                mySecondCell.ColumnSpan = 2
            End If
            myTableRow.Cells.Add(mySecondCell)

            Try
                ' In CreateNew and Edit, only editable fields get an editor, through
                ' RenderEditorControl and ShowEditor respectively; the others are decorated
                ' read-only. DisplayOnly binds every field to Record.
                Select Case Mode
                    Case ScreenMode.CreateNew
                        If myScreenField.IsEditable Then
                            myScreenField.RenderEditorControl(mySecondCell)
                        Else
                            myScreenField.DecorateControl(mySecondCell)
                        End If

                    Case ScreenMode.DisplayOnly
                        myScreenField.BindControl(mySecondCell, Record)

                    Case ScreenMode.Edit
                        If myScreenField.IsEditable Then
                            'render as an editable control
                            myScreenField.ShowEditor(mySecondCell)
                        Else
                            'render as a read-only control
                            myScreenField.DecorateControl(mySecondCell)
                        End If

                End Select

            Catch ex As Exception
                ' Rethrows with the field label, column name and mode added, keeping the original
                ' exception as the inner exception.
                Throw New Exception("An error occurred displaying the field '" & myScreenField.GetLabel & "'; Field namespace=" & myScreenField.ColumnName & "; Screen Mode=" & Mode.ToString & ";", ex)
            End Try


            'if there is validation, we'll display the errors
            '20021216: we now allow multiple messages to be displayed
            ' so we cant put the screen field in right away
            ' so we'll have to fetch the messages and add put them in linebylinebyline
            Dim myMessageAsString As String
            ' Collects every message attached to this field. The default GetMessageText gives ""
            ' for any kind except Message, so other kinds still add an empty line.
            Dim myColl As New Microsoft.VisualBasic.Collection
            For Each myMessage In Messages.Filter(myScreenField)
                myColl.Add(GetMessageText(myMessage))
            Next

            'process the collection
            If myColl.Count > 0 Then
                Dim myMessageRow As New TableRow
                Dim myCellA As New TableCell
                Dim myEmptyCell As New TableCell

                Dim myBuilder As New Text.StringBuilder(500)
                For Each myMessageAsString In myColl
                    myBuilder.Append(myMessageAsString & "<BR>")
                Next
                myBuilder.Append("&nbsp;")

                ' The length includes the "<BR>" tags and the trailing "&nbsp;". For example, one
                ' 40-character message gives 40 + 4 + 6 = 50, which is under 75, so it is not
                ' wrapped.
                If myBuilder.Length < 75 Then
                    myCellA.Text = "<nobr>" & myBuilder.ToString & "</nobr>"
                Else
                    myCellA.Text = myBuilder.ToString
                End If

                ' An active field's message lines up under the value column, with an empty cell
                ' under the label. Otherwise the message spans both columns and uses the wide
                ' style.
                If myScreenField.GetActive = True Then
                    myMessageRow.Cells.Add(myEmptyCell)
                    myCellA.CssClass = "editscreenmessages"
                Else
                    myCellA.ColumnSpan = 2
                    myCellA.CssClass = "editscreenmessages_wide"
                End If

                myMessageRow.Cells.Add(myCellA)
                myTable.Rows.Add(myMessageRow)
            End If

        Next

        'we need to make sure that theres at least one updatable 
        'control per screen
        If myFirstFieldController = 1 Or Mode = ScreenMode.DisplayOnly Then
            ' This block runs when the section holds exactly one TextFieldControl, or when the
            ' screen is display-only. A new row is created only if no field cell exists to host
            ' the hidden controls.
            If myCell Is Nothing Then
                Dim myTableRow As New TableRow
                myTableRow.CssClass = "editrow"
                myTable.Rows.Add(myTableRow)
                myCell = New TableCell
                myCell.CssClass = "editscreenmessages"
                myTableRow.Cells.Add(myCell)
            End If
            ' The hidden text controls use a virtual "Dummy" name bound to Record. They are
            ' appended to the last field's value cell.
            Dim myCntrl As New TextFieldControl("", DataNode.QualifyVirtual("Dummy", "InvisibleText1"), Record, True, 50, Session, Me)

            myCntrl.IsVisible2 = False
            myCntrl.ShowEditor(myCell)

            ' Display-only screens get a second hidden text control in the same cell.
            If Mode = ScreenMode.DisplayOnly Then
                myCntrl = New TextFieldControl("", DataNode.QualifyVirtual("Dummy", "InvisibleText2"), Record, True, 50, Session, Me)
                myCntrl.IsVisible2 = False
                myCntrl.ShowEditor(myCell)
            End If
        End If

        'show the buttons
        If ShowToolbar Then AddButtonRow(myTable, "1")

        ' Messages are cleared only after all of them have been rendered, so they appear for
        ' exactly one render.
        If ResetMessages Then 'reset messages
            Messages = New ItemCollection
            ResetMessages = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the enabled sections into an array in collection order. If all sections are disabled,
    ''' the array is empty and no tab cells are produced.
    ''' </summary>
    Private Function GetVisibleSections() As FieldCollection()
        'this function iterates through Sections, and those tabs which are visible
        'are placed in an arraylist of tabs, which is then returned
        Dim visibleSections As New Collections.Generic.List(Of FieldCollection)
        For Each section As FieldCollection In Sections
            If section.IsEnabled Then
                visibleSections.Add(section)
            End If
        Next
        Return visibleSections.ToArray
    End Function
    ''' <summary>
    ''' Returns True on the first field that has an inactive message among its filtered messages.
    ''' Active messages do not count here.
    ''' </summary>
    Private Function SectionHasMessages(section As FieldCollection) As Boolean
        'displays whether the tab in question has a message applying to it
        'so one could display it differently
        For Each field As EditField In section.GetItems
            Dim fieldMessages As ItemCollection = Messages.Filter(field)
            If fieldMessages.FilterInactive.GetCount > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Dispatches a postback command. Most branches read the posted values first, so the fields
    ''' reflect what the user typed before any save or navigation.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(request As System.Web.HttpRequest, response As System.Web.HttpResponse, command As String, argument As String, extra As String)

        'by the time we get here, the __doPostback function in client has been decoded
        Dim selectedCommand As String = command
        Select Case selectedCommand
            Case "edit"
                DefaultMode = ScreenMode.Edit
                Mode = ScreenMode.Edit
                ' Entering edit marks the record unchanged and drops the old messages, so earlier
                ' save feedback is not shown again.
                Record.State = RecordState.NoChanges

                'refresh the message object on the edit screen
                Messages = New ItemCollection
            Case "selecttab"
                ' The posted values must be loaded before CurrentSection changes, because
                ' LoadFieldValues reads only the current section. Otherwise the edits on the tab
                ' being left would be lost.
                LoadFieldValues(request)
                ' The argument must be an existing section key. A missing key makes the Collection
                ' indexer throw ArgumentException.
                CurrentSection = DirectCast(Sections(argument), FieldCollection)
            Case "autopostback"
                'something in one of the screen variables got changed
                LoadFieldValues(request)
                ' The values are loaded before the hook runs, so OnAutoPostBack sees the user's
                ' latest input.
                OnAutoPostBack(request, command, argument, extra)
            Case "return" 'only one screen send this command
                NavigateBack()
            Case "cancel"
                ' The flag is set before navigating away, so nothing is saved and the caller can
                ' detect the cancel.
                IsCancelled = True
                NavigateBack()
            Case "update"
                LoadFieldValues(request)

                ' NamedFormBase forms validate through ApplyChanges, limited to their own column
                ' names. On success they call OnInitialize2, copy Record into Definition and
                ' navigate back. With ValidateOnUpdate off, WorkedOut stays True and these steps
                ' run without calling the persister.
                If TypeOf Me Is NamedFormBase Then
                    Dim myRep As NamedFormBase = DirectCast(Me, NamedFormBase)
                    Dim WorkedOut As Boolean = True

                    If ValidateOnUpdate Then
                        WorkedOut = False
                        Dim myDal As New DataPersister(Session.GetCurrentConnection(), True, Session.Options.FindIntValue)
                        myDal.QueueEntry(Record, True)
                        myDal.SetPopulatedFields(myRep.GetColumnNames)
                        IsDeleting = False 'off to begin with
                        ' The returned messages replace the old ones. Success is detected only by
                        ' a RecordSaved item among the active messages.
                        Messages = myDal.ApplyChanges

                        'the record has been saved so let the user carry on
                        Dim myMessage As QueryParameters
                        For Each myMessage In Messages.FilterActive
                            If myMessage.Context = MessageKind.RecordSaved Then WorkedOut = True
                        Next
                    End If

                    If WorkedOut Then
                        myRep.OnInitialize2()
                        ' Changes reach Definition only on success. A failed validation leaves
                        ' Definition as it was and keeps the form open with its messages.
                        Record.CopyTo(Definition)
                        NavigateBack()
                    End If
                Else
                    ' Other screens save for real. ExecuteLoad lets subclasses queue related
                    ' entries on the same persister before SaveChanges, with isDelete False.
                    Dim myDal As New DataPersister(Session.GetCurrentConnection(), True, Session.Options.FindIntValue)
                    myDal.QueueEntry(Record, True)
                    ExecuteLoad(myDal, False) 'this link everything
                    IsDeleting = False 'off to begin with
                    Messages = myDal.SaveChanges

                    'the record has been saved so let the user carry on
                    Dim myMessage As QueryParameters
                    ' Messages are handled in order. Each RecordSaved item marks the parent dirty,
                    ' sets display-only mode, copies Record into Definition and calls
                    ' OnSaveCompleted. The first other item restores DefaultMode and stops the
                    ' loop, so [Message] leaves the screen editable.
                    For Each myMessage In Messages.FilterActive
                        If myMessage.Context = MessageKind.RecordSaved Then
                            Parent.MarkDirty()
                            Mode = ScreenMode.DisplayOnly
                            Record.CopyTo(Definition)
                            OnSaveCompleted()
                        Else
                            Mode = DefaultMode 'do this ONLY after checking for record saved 
                            Exit For
                        End If
                    Next
                End If
            Case "delete"
                ' Repeats the same two checks that decide whether the Delete button is rendered:
                ' IsDeleteAllowed and the "/locks/Delete" control for the record's GetBusUnitId. A
                ' delete postback is refused even when no button was shown.
                If Not IsDeleteAllowed() OrElse Not Session.Options.controlVisible(DataNode.QualifyName(Definition.GetName2) & "/locks/Delete", "", Record.GetBusUnitId) Then
                    DenyAccess()
                    Exit Sub
                End If
                Dim myDal As New DataPersister(Session.GetCurrentConnection(), True, Session.Options.FindIntValue)
                ' Delete queues Definition itself after BeginEdit, not the working Record.
                ' ExecuteLoad receives isDelete True.
                Definition.BeginEdit()
                myDal.QueueEntry(Definition, True)
                ExecuteLoad(myDal, True)

                ' Display-only is set before saving, and IsDeleting makes a blank failure message
                ' print as-is.
                Mode = ScreenMode.DisplayOnly 'cant edit or anything
                IsDeleting = True
                Messages = myDal.SaveChanges

                'the record has been saved so let the user carry on
                Dim myMessage As QueryParameters
                ' Unlike update, this loop has no early exit. Each RecordSaved item runs
                ' OnDeleteCompleted and NavigateBack, and each other item resets the mode to
                ' DefaultMode.
                For Each myMessage In Messages.FilterActive
                    If myMessage.Context = MessageKind.RecordSaved Then
                        Parent.MarkDirty()
                        Mode = ScreenMode.DisplayOnly 'cant edit or anything
                        OnDeleteCompleted()
                        NavigateBack()
                    Else
                        Mode = DefaultMode
                    End If
                Next
            Case "ok"
                NavigateBack()
            Case "gosub"
                ' The argument must name a field of an existing details link. FindDetailScreen
                ' returns Nothing otherwise, and the ResetState call would then fail.
                LoadFieldValues(request)
                Dim myGoto As NamedFormBase
                myGoto = FindDetailScreen(argument)
                myGoto.ResetState()
                Record.Label = "working copy from main screen"
                ' The detail screen is given this screen's working Record, not Definition, so its
                ' edits apply to the unsaved copy.
                myGoto.BindRecord(Record)
                Session.SetTemplate(myGoto)
            Case "detailfield"
                'this updates the screen's fields from the request object
                'and then goes to a detailfield screen
                LoadFieldValues(request)
                ProcessDetailAction(request, command, argument, extra)
            Case "reports"
                LoadFieldValues(request)
                ' CreateReport can return Nothing, and in that case the current screen stays in
                ' place.
                Dim rep As ReportPage = CreateReport()

                If rep IsNot Nothing Then Session.SetTemplate(rep)
            Case "wizard"
                LoadFieldValues(request)
                RunWizard()
            Case Else
                ProcessDetailAction(request, command, argument, extra)
        End Select
    End Sub

    ''' <summary>
    ''' Copies the posted values into the fields. It does nothing in DisplayOnly. Only the current
    ''' section is read, or every field if CurrentSection is Nothing, and details links never read
    ''' posted values.
    ''' </summary>
    Protected Sub LoadFieldValues(request As System.Web.HttpRequest)
        'this updates the screen's fields from the request object
        If Mode = ScreenMode.DisplayOnly Then
            'on a read-only screen, the variables are read only
            Exit Sub
        End If

        If CurrentSection Is Nothing Then
            For Each field As EditField In GetAllFields()
                ' In CreateNew even non-editable fields read their posted value. In Edit, only
                ' editable fields do.
                If field.IsEditable Or Mode = ScreenMode.CreateNew Then
                    If Not TypeOf field Is DetailsLink Then
                        field.LoadPostedValue(request)
                    End If
                End If
            Next
        Else
            For Each field As EditField In CurrentSection.GetItems()
                If field.IsEditable Or Mode = ScreenMode.CreateNew Then
                    If Not TypeOf field Is DetailsLink Then
                        field.LoadPostedValue(request)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a report group only when the connection's provider is ProjectDefinitionMode and the
    ''' group holds at least one report. Otherwise it returns Nothing.
    ''' </summary>
    Protected Overridable Function CreateReport() As ReportPage
        Dim report As ReportPage
        If Session.GetCurrentConnection().Provider <> DbConnectionSettings.ProviderKind.ProjectDefinitionMode Then Return Nothing

        report = New ReportGroup(Definition, Me, Session)
        If report.GetReportCount = 0 Then report = Nothing
        Return report
    End Function

    ''' <summary>
    ''' Called from "delete" for each RecordSaved message, before NavigateBack.
    ''' </summary>
    Protected Overridable Sub OnDeleteCompleted()
        'the default implementation does nothing
    End Sub

    ''' <summary>
    ''' Called from "update" for each RecordSaved message, after Record has been copied into
    ''' Definition.
    ''' </summary>
    Protected Overridable Sub OnSaveCompleted()
        'the default implementation does nothing
    End Sub

    ''' <summary>
    ''' The position string is passed into every button. "0" marks the top row, and AddScreenContent
    ''' passes "1" for the bottom row. In CreateNew and Edit both positions get the full set of
    ''' buttons. In DisplayOnly only the top row is built.
    ''' </summary>
    Protected Sub AddButtonRow(targetTable As System.Web.UI.WebControls.Table, position As String)
        'the first version of this pushed the buttons all to the right, set the parameter to 0
        'to get that
        Dim myRow As TableRow
        Dim myCell As TableCell
        Select Case Mode
            Case ScreenMode.CreateNew, ScreenMode.Edit
                myRow = New TableRow
                myCell = New TableCell

            Case ScreenMode.DisplayOnly
        End Select

        Dim myCell2 As TableCell
        Select Case Mode
            Case ScreenMode.CreateNew, ScreenMode.Edit
                targetTable.Rows.Add(myRow)
                myRow.Cells.Add(myCell)

                myCell.ColumnSpan = 2
                myCell.HorizontalAlign = HorizontalAlign.Left

                'this creates a 0-border table for all the buttons
                Dim myButtonTable As New System.Web.UI.WebControls.Table
                myCell.Controls.Add(myButtonTable)
                Dim myButtonRow As New TableRow
                myButtonTable.Rows.Add(myButtonRow)

                'add the "OK" button
                myCell2 = New System.Web.UI.WebControls.TableCell
                myCell2.CssClass = "screenfunctioncell"
                myButtonRow.Cells.Add(myCell2)

                Dim myButton As ScreenFunctionButton
                ' Both labels post "update". NamedFormBase forms say OK because they accept the
                ' changes and return, while the others save to the database.
                If TypeOf Me Is NamedFormBase Then
                    myButton = New ScreenFunctionButton("OK", "Accept any changes and return to the previous screen", "update", position)
                Else
                    myButton = New ScreenFunctionButton("Save", "Save these changes to the database", "update", position)
                End If
                myCell2.Controls.Add(myButton)

                'add the "Delete" button
                If Mode = ScreenMode.Edit And Not TypeOf Me Is NamedFormBase And IsDeleteAllowed() Then
                    If Session.Options.controlVisible(DataNode.QualifyName(Definition.GetName2) & "/locks/Delete", "", Record.GetBusUnitId) Then
                        myButton = New ScreenFunctionButton("Delete", "Delete this record", "delete", position, "Are you sure you wish to delete?")
                        myCell2 = New System.Web.UI.WebControls.TableCell
                        myCell2.CssClass = "screenfunctioncell"
                        myButtonRow.Cells.Add(myCell2)
                        myCell2.Controls.Add(myButton)
                    End If
                End If

                'add the "Cancel" button
                myButton = New ScreenFunctionButton("Cancel", "Exit this screen without saving any changes", "cancel", position, "Are you sure you wish to cancel?")
                ' Cancel always follows Save or OK and the optional Delete, and asks for
                ' confirmation before posting "cancel".
                myCell2 = New System.Web.UI.WebControls.TableCell
                myCell2.CssClass = "screenfunctioncell"
                myButtonRow.Cells.Add(myCell2)
                myCell2.Controls.Add(myButton)

                'add the Reports button
                If HasReports() Then
                    ' HasReports calls CreateReport, so a report group is built just to decide
                    ' whether this button is shown.
                    Dim myRepButton As New ScreenFunctionButton("Reports", "View Reports", "reports", position, "")
                    myCell2 = New System.Web.UI.WebControls.TableCell
                    myCell2.CssClass = "screenfunctioncell"
                    myButtonRow.Cells.Add(myCell2)
                    myCell2.Controls.Add(myRepButton)
                End If

                'add the Wizard button
                If HasWizard() Then
                    ' HasWizard is False by default, so this button appears only when a subclass
                    ' overrides it.
                    Dim myWiz As New ScreenFunctionButton("Wizard", "Rerun the wizard", "wizard", position, "")
                    myCell2 = New System.Web.UI.WebControls.TableCell
                    myCell2.CssClass = "screenfunctioncell"
                    myButtonRow.Cells.Add(myCell2)
                    myCell2.Controls.Add(myWiz)

                End If

                'add any user-defined buttons
                For Each action As priritra.Framework.WebAppAction In GetExtraActions()
                    ' Subclass actions are appended last, in the order GetExtraActions returns
                    ' them.
                    Dim myButton2 As New ScreenFunctionButton(action)
                    myCell2 = New System.Web.UI.WebControls.TableCell
                    myCell2.CssClass = "screenfunctioncell"
                    myButtonRow.Cells.Add(myCell2)
                    myCell2.Controls.Add(myButton2)
                Next

            Case ScreenMode.DisplayOnly
                ' A display-only screen gets buttons only in the top row. The bottom call with "1"
                ' adds nothing.
                If position = "0" Then
                    'a 0 parameter indicates that we are rendering it at the top of the screen
                    Dim myRowA As New TableRow
                    targetTable.Rows.Add(myRowA)
                    Dim myCellA As New TableCell
                    myCellA.ColumnSpan = 2
                    myCellA.HorizontalAlign = HorizontalAlign.Left

                    myRowA.Cells.Add(myCellA)

                    'this creates a 0-border table for all the buttons
                    Dim myButtonTable As New System.Web.UI.WebControls.Table
                    myCellA.Controls.Add(myButtonTable)
                    Dim myButtonRow As New TableRow
                    myButtonTable.Rows.Add(myButtonRow)

                    'add the "OK" button
                    myCell2 = New TableCell
                    myCell2.CssClass = "screenfunctioncell"
                    myButtonRow.Cells.Add(myCell2)

                    ' Posts "ok", which only navigates back without saving.
                    myCell2.Controls.Add(New ScreenFunctionButton("OK", "Return to the previous screen", "ok", position))

                    'add the Reports button
                    If HasReports() Then
                        Dim myRepButton As New ScreenFunctionButton("Reports", "View Reports", "reports", position, "")
                        myCell2 = New System.Web.UI.WebControls.TableCell
                        myCell2.CssClass = "screenfunctioncell"
                        myButtonRow.Cells.Add(myCell2)
                        myCell2.Controls.Add(myRepButton)
                    End If

                End If

        End Select

    End Sub

    ''' <summary>
    ''' The default returns an empty list, so no extra buttons are added unless a subclass overrides
    ''' it.
    ''' </summary>
    Protected Overridable Function GetExtraActions() As priritra.Framework.WebAppActionList
        Return New priritra.Framework.WebAppActionList
    End Function

    ''' <summary>
    ''' Searches every field, and the children returned by each field's GetAllFields, for a details
    ''' link whose session has the given field name. There is no early exit, so the last match wins,
    ''' and Nothing is returned when there is no match.
    ''' </summary>
    Private Function FindDetailScreen(fieldName As String) As NamedFormBase
        Dim result As NamedFormBase = Nothing

        For Each field As EditField In GetAllFields()
            Dim cur As EditField = field
            If TypeOf cur Is DetailsLink Then
                Dim detailLink As DetailsLink = DirectCast(cur, DetailsLink)
                If detailLink.Session.GetFieldName = fieldName Then result = detailLink.Session

            End If

            ' A field may return Nothing here, and then it has no children to search.
            Dim coll As Collection = field.GetAllFields
            If coll IsNot Nothing Then
                For Each child As EditField In coll
                    If TypeOf child Is DetailsLink Then
                        Dim detailLink As DetailsLink = DirectCast(child, DetailsLink)
                        If detailLink.Session.GetFieldName = fieldName Then result = detailLink.Session
                    End If
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Called after the posted values are loaded for "autopostback". The default ignores the
    ''' change.
    ''' </summary>
    Protected Overridable Sub OnAutoPostBack(request As HttpRequest, command As String, argument As String, extra As String)
        'the default implementation does nothing
    End Sub

    ''' <summary>
    ''' With no sections, this returns the placeholder section's items. With sections, it flattens
    ''' every section in insertion order, including disabled ones, and ignores anything left in the
    ''' placeholder.
    ''' </summary>
    Public Function GetAllFields() As System.Collections.IEnumerable
        'this returns an IEnumerable containing a collection of screen fields
        'this deals with either a Apage object or a Amainscreen object
        If Sections.Count = 0 Then Return CurrentSection.GetItems

        Dim fields As New ArrayList

        For Each section As FieldCollection In Sections
            For Each field As EditField In section.GetItems
                fields.Add(field)
            Next
        Next

        Return fields
    End Function

    ''' <summary>
    ''' Counts the same way as GetAllFields: the placeholder section alone when there are no
    ''' sections, otherwise the sum over all sections.
    ''' </summary>
    Public Function GetRowCount() As Integer
        Dim total As Integer
        If Sections.Count = 0 Then Return CurrentSection.GetCount

        total = 0
        For Each section As FieldCollection In Sections
            total += section.GetCount
        Next

        Return total
    End Function

    ''' <summary>
    ''' Adds to CurrentSection. After sections exist, that is the first section or the one last
    ''' selected, so later sections should be filled through the object that AddSection returns.
    ''' </summary>
    Public Sub AddField(field As EditField)
        CurrentSection.AddItem(field)
    End Sub

    Public Function AddSection(sectionName As String, sectionDescription As String) As FieldCollection
        'factory method
        Dim myAnswer As New FieldCollection(sectionName, sectionDescription, Me)
        ' A duplicate compact name makes Collection.Add throw ArgumentException, so section names
        ' must differ in compact form.
        Me.Sections.Add(myAnswer, myAnswer.GetCompactName)
        ' Only the first section becomes current. Fields added earlier through AddField stay in
        ' the old placeholder and are no longer rendered or returned.
        If Sections.Count = 1 Then CurrentSection = myAnswer
        Return myAnswer
    End Function

    ''' <summary>
    ''' A hook for queuing extra entries on the persister before saving. isDelete is True from
    ''' "delete" and False from "update".
    ''' </summary>
    Protected Overridable Sub ExecuteLoad(persister As DataPersister, isDelete As Boolean)
        Return
    End Sub

#End Region

#Region " Screen information "
    Public Overrides Function GetScreenTitle() As String
        Return "Edit Screen"
    End Function

    ''' <summary>
    ''' Only Message-kind items produce text under a field. Override this to show other kinds.
    ''' </summary>
    Protected Overridable Function GetMessageText(message As QueryParameters) As String
        'the current screenvariable
        Select Case message.Context
            Case MessageKind.Message
                Return message.Key
            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region " Experimental "

    ''' <summary>
    ''' Clears all sections and restores an empty placeholder, so GetAllFields and GetRowCount
    ''' return nothing until fields are added again.
    ''' </summary>
    Public Sub ResetSections()
        Sections = New Microsoft.VisualBasic.Collection
        CurrentSection = New FieldCollection("", "", Me)
    End Sub

    ''' <summary>
    ''' Checked both when the Delete button is rendered and when the "delete" command runs.
    ''' </summary>
    Public Overridable Function IsDeleteAllowed() As Boolean
        Return True
    End Function

    Public Overridable Function HasReports() As Boolean
        ' Builds a full report group on every call. It is called once for each button row
        ' rendered.
        Return CreateReport() IsNot Nothing 'cant do a report on a non-existent table
    End Function

    Public Overridable Function HasWizard() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Runs for the "wizard" command after the posted values are loaded. The default does nothing.
    ''' </summary>
    Public Overridable Sub RunWizard()
        Return
    End Sub

#End Region

#Region " testing "

    ''' <summary>
    ''' Picks the View, Edit or Add lock for the current mode, built from the record's qualified
    ''' name and GetBusUnitId, and calls DenyAccess when that control is not visible.
    ''' </summary>
    Public Sub CheckLocks()
        Select Case Mode
            Case ScreenMode.DisplayOnly
                If Not Session.Options.controlVisible(DataNode.QualifyName(Record.GetName2) & "/locks/View", "", Record.GetBusUnitId) Then DenyAccess()
            Case ScreenMode.Edit
                If Not Session.Options.controlVisible(DataNode.QualifyName(Record.GetName2) & "/locks/Edit", "", Record.GetBusUnitId) Then DenyAccess()
            Case ScreenMode.CreateNew
                If Not Session.Options.controlVisible(DataNode.QualifyName(Record.GetName2) & "/locks/Add", "", Record.GetBusUnitId) Then DenyAccess()
        End Select
    End Sub

    ''' <summary>
    ''' Serialises the definition node, not the working copy. Unsaved edits appear only in
    ''' GetRecordXml.
    ''' </summary>
    Public Function GetDefinitionXml() As String
        Return Definition.ToXml.ToString
    End Function
    Public Function GetRecordXml() As String
        Return Record.ToXml.OuterXml
    End Function


#End Region

End Class
