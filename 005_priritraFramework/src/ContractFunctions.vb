' Renders a read-only contract summary screen, plus two helper classes for contract fields.
' ContractDetailsPage gathers the contract record and its child lists (text fields, party roles,
' schedules) into one HTML string. It places that string in a single table cell, adds
' View/Edit/Reports buttons, and maps each button's command to a new template on the session.
' ContactsField builds the counterparty contact list either by loading a filtered ContactTable or
' by reusing or creating an in-memory "new_contacts" list. ContractValueCell renders a field value
' as static HTML, turns web-address text into a hyperlink, and ignores posted input.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

NotInheritable Class ContractDetailsPage
    Inherits ScreenFunctionPanel
    Protected LabelBackground As String = "white"
    Protected ValueBackground As String = "f1f1f1"
    ''' <summary>
    ''' Field initializers run in declaration order, so this copies LabelBackground's value
    ''' ("white") at construction; later changes to LabelBackground do not flow through.
    ''' </summary>
    Protected NoteBackground As String = LabelBackground

    Public Sub New(ByVal contractNode As DataNode, ByVal parentScreen As ScreenBase, ByVal runContext As SessionContext)
        MyBase.New("Contract", contractNode, parentScreen, runContext)
        Me.AddScriptFile("WorkflowFunctions.js")
    End Sub

    ''' <summary>
    ''' Adds a table containing the header information
    ''' </summary>
    ''' <param name="control">the control to which the table will be added</param>
    Protected Overrides Sub AddMainContent(ByVal control As WebControl)

        ' 5000 is only the starting capacity; the builder grows if the contract has many text,
        ' role or schedule rows.
        Dim sb As New StringBuilder(5000)

        sb.Append("<table style=""align: left;"">")

        ' Add a row for the title
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Title") & "</td>")
        ' Title and contract_id are shown as raw values via ToString, while the *_id lookup fields
        ' below go through GetDecodedString to get display text; every value is HTML-escaped by
        ' the Format helpers.
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetRawValue("title").ToString()) & "</td>")
        sb.Append("</tr>")

        ' Add Other Party
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Other party") & "</td>")
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetDecodedString("other_party_id")) & "</td>")
        sb.Append("</tr>")

        ' Add Type
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Contract Type") & "</td>")
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetDecodedString("contract_type_id")) & "</td>")
        sb.Append("</tr>")

        ' Add Business Unit
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Business Unit") & "</td>")
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetDecodedString("bus_unit_id")) & "</td>")
        sb.Append("</tr>")

        ' Add Start Date
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Start Date") & "</td>")
        ' The start date comes from the evaluated virtual cm_contract field rather than a raw
        ' column, so the record's own formatting is used.
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetEvaluatedString(DataNode.QualifyVirtual("cm_contract", "start_date")).ToString()) & "</td>")
        sb.Append("</tr>")

        ' Add contract ID
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Contract Id") & "</td>")
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetRawValue("contract_id").ToString()) & "</td>")
        sb.Append("</tr>")

        ' Add Status
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLargeLabel("Status") & "</td>")
        sb.Append("<td>" & FormatLargeValue(Me.Record.GetDecodedString("status_type_id")) & "</td>")
        sb.Append("</tr>")

        ' Add Summary
        sb.Append("<tr style=""vertical-align: top;"">")
        sb.Append("<td>" & FormatLabel("Summary") & "</td>")
        ' Summary uses the 9pt label/value helpers instead of the 11pt ones used by the header
        ' rows above.
        sb.Append("<td>" & FormatSmallValue(Record.GetText("summary")) & "</td>")
        sb.Append("</tr>")

        ' Add Text Values
        Dim textTypes As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), EntityList)
        Dim textRow As DataNode
        ' Text rows are emitted in ascending sort_order of the virtual cm_contract_text field, one
        ' table row per entry, labelled by the decoded text type.
        For Each row As DataFieldBase In textTypes.GetSortedBy(DataNode.QualifyVirtual("cm_contract_text", "sort_order"), True)
            textRow = row.GetRecord()
            Dim link As String = TextProperty.EscapeHtml(textRow.GetText("text_value"))
            Dim hasLink As Boolean = False
            If link.Length > 7 Then
                If Left(link, 7).ToLower() = "http://" Then
                    hasLink = True
                End If
            End If
            sb.Append("<tr style=""vertical-align: top;"">")
            sb.Append("<td>" & FormatLabel(textRow.GetDecodedString("text_type_id")) & "</td>")
            sb.Append("<td>")
            If hasLink Then
                ' The escaped text goes into href; the visible text is escaped by FormatSmallValue
                ' first and only then has CRLF replaced with <BR>, so the inserted tags are not
                ' themselves escaped.
                sb.Append("<a href=""" & link & """>" & Replace(FormatSmallValue(textRow.GetText("text_value")), vbCrLf, "<BR>") & "</A>")
            Else
                ' Non-link rows display GetSourceTag() of the text row rather than text_value,
                ' with the same CRLF-to-<BR> conversion.
                sb.Append(Replace(FormatSmallValue(textRow.GetSourceTag()), vbCrLf, "<BR>"))
            End If
            sb.Append("</td>")
            sb.Append("</tr>")
        Next

        ' Add party roles
        Dim parties As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
        Dim partyRow As DataNode
        For Each row As DataFieldBase In parties.GetSortedBy(DataNode.QualifyVirtual("cm_contract_role", "sort_order"), True)
            partyRow = row.GetRecord()
            sb.Append("<tr style=""vertical-align: top;"">")
            sb.Append("<td>" & FormatLabel(partyRow.GetDecodedString("role_type_id")) & "</td>")
            ' Each role is shown as "ref (ns)" from the decoded role_ref and role_ns values.
            sb.Append("<td>" & FormatSmallValue(partyRow.GetDecodedString("role_ref") & " (" & partyRow.GetDecodedString("role_ns") & ")") & "</td>")
            sb.Append("</tr>")
        Next

        ' Add Schedule
        Dim contracts As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("RelatedContracts")), EntityList)
        Dim schedules As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
        Dim scheduleRow As DataNode
        Dim oneRow As DataFieldBase
        Dim scheduleMeets As ScheduleWorkflow

        ' Build list of existing schedules
        Dim scheduleList As String = ""
        ' Joins every schedule's sched_type_id, including type 1, in the list's enumeration order
        ' rather than sort_order; for types 1, 3 and 5 the result is "1,3,5".
        For Each oneRow In schedules
            If scheduleList = "" Then
                scheduleList = oneRow.GetRecord().GetRawValue("sched_type_id").ToString()
            Else
                scheduleList = scheduleList & "," & oneRow.GetRecord().GetRawValue("sched_type_id").ToString()
            End If
        Next

        ' Ensures the type-1 display and the hidden id list are written once, inside the first
        ' non-type-1 row only.
        Dim DisplayMeets As Boolean = True
        For Each row As DataFieldBase In schedules.GetSortedBy(DataNode.QualifyVirtual("wf_schedule", "sort_order"), True)
            scheduleRow = row.GetRecord()
            ' Type-1 schedules never get a row of their own; if every schedule is type 1, neither
            ' the meet display nor the hidden list input is written.
            If CInt(scheduleRow.GetRawValue("sched_type_id")) <> 1 Then
                scheduleMeets = New ScheduleWorkflow("", scheduleRow, Session, Me)
                sb.Append("<tr style=""vertical-align: top;"">")
                sb.Append("<td>")
                If DisplayMeets Then
                    If schedules.ContainsKey("1") Then
                        ' Looks up the entry keyed "1" directly rather than using the loop row, so
                        ' its display appears above the label of whichever other schedule sorts
                        ' first.
                        Dim meetRow As New ScheduleWorkflow("", schedules.GetByKey("1").GetRecord(), Session, Me)
                        sb.Append(meetRow.GetStartOnDisplay(False, GetValueCellStyle()))
                    End If
                    sb.Append("<input type=hidden id=sched_type_id_list value=""" & scheduleList & """ name=sched_type_id_list>")
                    DisplayMeets = False
                End If
                sb.Append(FormatLabel(scheduleRow.GetDecodedString("sched_type_id")))
                sb.Append("</td>")
                sb.Append("<td>" & scheduleMeets.GetStartOnDisplay(True, GetValueCellStyle()) & "</td>")
                sb.Append("</tr>")
            End If
        Next

        sb.Append("</table>")

        ' Add Table
        Dim tmpTable As New Table()

        control.Controls.Add(tmpTable)

        ' Add One Row
        Dim tmpRow As New TableRow()
        tmpTable.Rows.Add(tmpRow)

        ' Add one Cell
        Dim tmpCell As New TableCell()
        tmpRow.Cells.Add(tmpCell)

        ' Add the text content.
        tmpCell.Text = sb.ToString()
        control.Controls.Add(tmpTable)

    End Sub

    Protected Function FormatLargeLabel(ByVal labelText As String) As String
        ' Large labels are 11pt bold, escaped, suffixed with a colon and wrapped in nobr so they
        ' stay on one line.
        Return "<nobr><span style=""font-family: Verdana, Arial, Helvetica; font-size: 11pt; font-weight: bold; background-color: white;"">" & TextProperty.EscapeHtml(labelText) & ":</span></nobr>"
    End Function

    Protected Function FormatLargeValue(ByVal boxText As String) As String
        ' Companion to FormatLargeLabel: escaped 11pt normal-weight text on the value background
        ' colour.
        Return "<span style=""font-family: Verdana, Arial, Helvetica; font-size: 11pt; font-weight: normal; background-color: f1f1f1;"">" & TextProperty.EscapeHtml(boxText) & "</span>"
    End Function

    Protected Function FormatSectionHeader(ByVal boxText As String) As String
        Return "<p style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: bold; color: white; background-color: #005884;"">" & TextProperty.EscapeHtml(boxText) & "</p>"
    End Function

    ''' <summary>
    ''' showBackground only controls whether the escaped text is wrapped in nobr; both branches use
    ''' NoteBackground as the colour.
    ''' </summary>
    Protected Function FormatNote(ByVal showBackground As Boolean, ByVal boxText As String) As String

        If (showBackground) Then
            Return "<p style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: normal; background-color: " + NoteBackground + ";""><nobr>" + TextProperty.EscapeHtml(boxText) + "</nobr></p>"
        Else
            Return "<p style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: normal; background-color: " + NoteBackground + ";"">" + TextProperty.EscapeHtml(boxText) + "</p>"
        End If
    End Function

    Protected Function FormatLabel(ByVal labelText As String) As String
        Return "<span style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: bold; background-color: white;"">" & TextProperty.EscapeHtml(labelText) & ":</span>"
    End Function

    Protected Function FormatSmallValue(ByVal boxText As String) As String
        Return "<span style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: normal; background-color: f1f1f1;"">" & TextProperty.EscapeHtml(boxText) & "</span>"
    End Function

    ''' <summary>
    ''' Returns a complete style attribute (name and quoted value), not bare CSS declarations,
    ''' because it is passed into GetStartOnDisplay to style schedule value cells.
    ''' </summary>
    Protected Function GetValueCellStyle() As String
        Return "style=""font-family: Verdana, Arial, Helvetica; font-size: 9pt; font-weight: normal; background-color: f1f1f1;"""
    End Function

    Protected Overrides Sub AddExtraFunctions(ByVal cellControl As TableCell)
        ' Add Table
        Dim tmpTable As New Table()
        cellControl.Controls.Add(tmpTable)
        ' Add One Row
        Dim tmpRow As New TableRow()
        tmpTable.Rows.Add(tmpRow)
        Dim tmpCell As TableCell
        ' Load Views
        Dim oneButton As New ScreenFunctionButton("View", "View this contract", "view", "0")
        tmpCell = New TableCell
        tmpCell.CssClass = "screenfunctioncell"
        tmpRow.Cells.Add(tmpCell)
        tmpCell.Controls.Add(oneButton)
        ' The button is enabled only when Session.Options.controlVisible allows the key
        ' "<qualified record name>/locks/View" for the record's business unit; Edit below uses the
        ' same pattern with "/locks/Edit".
        oneButton.Enabled = Session.Options.controlVisible(DataNode.QualifyName(Record.GetName2()) + "/locks/View", "", Record.GetBusUnitId())
        Dim editButton As New ScreenFunctionButton("Edit", "Edit this contract", "edit", "0")
        tmpCell = New TableCell
        tmpCell.CssClass = "screenfunctioncell"
        tmpRow.Cells.Add(tmpCell)
        tmpCell.Controls.Add(editButton)
        editButton.Enabled = Session.Options.controlVisible(DataNode.QualifyName(Record.GetName2()) + "/locks/Edit", "", Record.GetBusUnitId())
        tmpCell = New TableCell
        tmpCell.CssClass = "screenfunctioncell"
        tmpRow.Cells.Add(tmpCell)
        ' The Reports button is never disabled here, unlike View and Edit.
        tmpCell.Controls.Add(New ScreenFunctionButton("Reports", "View contract reports", "reports", "0"))
    End Sub

    ''' <summary>
    ''' The command strings "view", "edit" and "reports" match the third constructor argument of the
    ''' buttons in AddExtraFunctions; any other command is ignored.
    ''' </summary>
    Protected Overrides Sub HandleOtherAction(ByVal requestBrowserType As HttpRequest, ByVal responseBrowserType As HttpResponse, ByVal command As String, ByVal commandArgument As String, ByVal formGuidString As String)
        Dim currentFunction As String = command
        If currentFunction = "view" Then
            Dim newParent As ScreenBase
            ' When this panel is nested, the edit page is parented to the containing screen rather
            ' than to this panel, so returning from it goes to the outer screen.
            If (Me.IsNested()) Then
                newParent = Parent
            Else
                newParent = Me
            End If
            Dim newContractRow As New ContractEditPage(Record, Session, newParent, ScreenMode.DisplayOnly)
            Session.SetTemplate(newContractRow)
        ElseIf currentFunction = "edit" Then
            Dim newParent As ScreenBase
            If (IsNested()) Then
                newParent = Parent
            Else
                newParent = Me
            End If
            Dim newContractRow As New ContractEditPage(Record, Session, newParent, ScreenMode.Edit)
            Session.SetTemplate(newContractRow)
        ElseIf currentFunction = "reports" Then
            ' Reports is always parented to this panel, regardless of nesting.
            Session.SetTemplate(New ContractReports(Record, Me, Session))
        End If
    End Sub
End Class

''' <summary>
''' Class to retrieve counter party contacts from the table.
''' </summary>
NotInheritable Class ContactsField
    Inherits CachedFieldBase
    Private _activeOnly As Boolean

    Public Sub New(ByVal activeOnly As Boolean)
        ' The field is registered under the virtual name cm_contract/counterparty_contacts, the
        ' same name used for the property returned by CreateField.
        MyBase.New(DataNode.QualifyVirtual("cm_contract", "counterparty_contacts"), False)
        _activeOnly = activeOnly
    End Sub

    Protected Overrides Function GetCacheKey(ByVal row As DataNode) As String
        Return Nothing
    End Function

    ''' <summary>
    ''' A row with other_party_id loads contacts from the table; a row without one works from an
    ''' in-memory "new_contacts" list instead.
    ''' </summary>
    Protected Overrides Function CreateField(ByVal row As DataNode) As EntityField
        Dim rowSet As EntityList
        If row.HasNamedValue("other_party_id") Then
            Dim contactsCollection As New ContactTable(row.Owner, EntityList.QualifyListName("contacts"))
            ' Contacts are always limited to the other party's organisation first; the next filter
            ' narrows them further.
            contactsCollection.FilterByOrganisation(CInt(row.GetRawValue("other_party_id")))
            If row.HasNamedValue("contract_id") Then
                ' With a contract_id, contacts are filtered by their role on that contract,
                ' passing the active-only flag; without one, the active filter is applied only
                ' when _activeOnly is True.
                contactsCollection.FilterByContractRole(CInt(row.GetRawValue("contract_id")), _activeOnly)
            Else
                If _activeOnly Then
                    contactsCollection.FilterByActive(_activeOnly)
                End If
            End If
            contactsCollection.Load()
            rowSet = contactsCollection
        Else
            ' A row without other_party_id reuses its existing new_contacts list if present;
            ' otherwise it creates an empty one and attaches it as a child, so later calls on the
            ' same row return the same list.
            If row.HasValue(DataNode.QualifyVirtual("cm_contract", "new_contacts")) Then
                rowSet = CType(row.GetItemValue(DataNode.QualifyVirtual("cm_contract", "new_contacts")), EntityList)
            Else
                Dim newRowSet As New ContactTable(row.Owner, EntityList.QualifyListName("new_contacts"))
                Dim newProperty As New XmlBackedProperty(newRowSet._xmlNamespace, CType(newRowSet, EntityList))
                row.AddChild(newProperty)
                rowSet = newRowSet
            End If
        End If
        ' Both branches are wrapped under the counterparty_contacts name, so callers see one field
        ' whichever source was used.
        Return New XmlBackedProperty(DataNode.QualifyVirtual("cm_contract", "counterparty_contacts"), rowSet)
    End Function
End Class

''' <summary>
''' Class to create a single line entry for a value
''' </summary>
NotInheritable Class ContractValueCell
    Inherits EditField

    Protected _columnWidth As Integer
    Public ShowWidth As Boolean

    Public Sub New(ByVal labelText As String, ByVal screenID As String, ByVal entityNode As DataNode, ByVal showBackground As Boolean, ByVal setWidth As Integer, ByVal runContext As SessionContext, ByVal parentScreen As ScreenBase)
        MyBase.New(labelText, screenID, entityNode, showBackground, runContext, parentScreen)
        _columnWidth = setWidth
        ' Width and no-wrap output are on by default; set ShowWidth to False before rendering to
        ' omit both.
        ShowWidth = True
    End Sub

    Public Overrides Sub ApplyStyle(ByVal control As WebControl)
        Dim oneLiteral As New Literal()
        Dim oneColumnString As String
        Dim oneColumnDatavalue As String
        ' A missing value becomes an empty string, which renders as &nbsp; so the div keeps its
        ' height.
        If Entity.HasValue(Me.ColumnName) Then
            oneColumnDatavalue = Entity.GetEvaluatedString(Me.ColumnName)
        Else
            oneColumnDatavalue = ""
        End If
        oneColumnString = TextProperty.EscapeHtml(oneColumnDatavalue)
        Dim hasLink As Boolean = False
        Dim oneLink As String = ""
        If oneColumnString.Length > 7 Then
            If Left(oneColumnString, 7).ToLower() = "http://" Then
                hasLink = True
                oneLink = oneColumnString
            ElseIf Left(oneColumnString, 4).ToLower() = "www." Then
                hasLink = True
                oneLink = "http://" & oneColumnString
            End If
        End If
        Dim cellWidth As String
        Dim nobrBegin As String
        Dim nobrEnd As String
        If ShowWidth Then
            ' The width comes from GetWidth() and is written as a width attribute inside the div
            ' tag; the same flag adds nobr so the value does not wrap.
            cellWidth = " width=""" & GetWidth().ToString() & """;"
            nobrBegin = "<nobr>"
            nobrEnd = "</nobr>"
        Else
            cellWidth = ""
            nobrBegin = ""
            nobrEnd = ""
        End If
        If hasLink Then
            oneLiteral.Text = "<div class=" + NotAllowedValueKey + cellWidth + "><a href=""" + oneLink + """>" + oneLink + "</a></div>"
        Else
            If String.IsNullOrEmpty(oneColumnString) Then
                oneLiteral.Text = "<div class=" + NotAllowedValueKey + cellWidth + ">&nbsp;</div>"
            Else
                oneLiteral.Text = "<div class=" + NotAllowedValueKey + cellWidth + ">" + nobrBegin + oneColumnString + nobrEnd + "</div>"
            End If
        End If
        control.Controls.Add(oneLiteral)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal cellControl As WebControl)
        ' Edit mode draws the same static HTML as display mode, so this cell never produces an
        ' input control.
        Me.ApplyStyle(cellControl)
    End Sub

    ''' <summary>
    ''' With no input rendered there is nothing to read back, so posted form data for this field is
    ''' ignored.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal requestBrowserType As HttpRequest)

    End Sub
End Class
