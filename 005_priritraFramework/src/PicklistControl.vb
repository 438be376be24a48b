' Renders a record list as an HTML table of configurable columns. Each column's field kind decides
' whether a cell shows the record's description link, an action link, field text or a field link.
' Rendering reloads the list first when the screen is marked dirty, and adds default Description
' and Action columns if none were defined. It then writes a header row, an optional Reports row
' and New row, and one row per record the user may select. Events other than "reports" are passed
' to the subclass through HandleAction.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Subclasses must implement HandleAction. They may override the link, click-script,
''' table-preparation, top-actions and report-page hooks, whose defaults do nothing or return empty.
''' </summary>
Friend MustInherit Class PicklistControl
    Inherits ScreenBase
    Protected _basePath As String
    ''' <summary>
    ''' In emEdit mode, unnamed command columns show Edit and the New row is allowed; any other mode
    ''' shows Run and no New row.
    ''' </summary>
    Protected _viewMode As ContainerKind
    ''' <summary>
    ''' Not created here. AddScreenContent and Reload use it directly, so it must be assigned before
    ''' either of them runs.
    ''' </summary>
    Protected _records As EntityList
    ''' <summary>
    ''' Column bindings in display order, each keyed by the column count at the time it was added,
    ''' as a string.
    ''' </summary>
    Protected _columns As Collection
    ''' <summary>
    ''' Holds the aliases of hidden columns: IsColumnVisible is true only when an alias is absent
    ''' from this list.
    ''' </summary>
    Protected _selectedKeys As List(Of String)
    Protected _allowAdd As Boolean = True
    ''' <summary>
    ''' When true, a record row is rendered only if Session.Options.CheckSelect accepts that record.
    ''' </summary>
    Protected _restrictToAccess As Boolean = True
    ''' <summary>
    ''' When true, rendered rows alternate between the picklistrow1 and picklistrow2 styles.
    ''' </summary>
    Protected _alternateRows As Boolean = True
    Public Sub New(ByVal pExitMode As ContainerKind, ByVal pPicklistName As String, ByVal pParentPageObject As ScreenBase, ByVal pContainingPanel As SessionContext)
        MyBase.New(pParentPageObject, pContainingPanel)
        _basePath = pPicklistName
        _viewMode = pExitMode
        _columns = New Collection
        _selectedKeys = New List(Of String)
    End Sub
    ''' <summary>
    ''' Builds a new table on every call. The columns must be filled before any row is written,
    ''' because the header, action and record rows all iterate _columns.
    ''' </summary>
    Protected Overrides Sub AddScreenContent(ByVal pContainer As System.Web.UI.WebControls.WebControl)
        If IsDirty Then
            Reload()
            IsDirty = False
        End If

        ' Runs before the table is added to the container, so a subclass can put content above it;
        ' the base version does nothing.
        PrepareTable(pContainer)

        Dim cell As TableCell
        Dim row As TableRow
        Dim cells() As TableCell
        Dim frow As TableRow
        Dim i As Integer
        Dim fld As DataFieldBase
        Dim col As FieldBinding
        Dim t As New Table

        t.CellPadding = 1
        t.CellSpacing = 2

        pContainer.Controls.Add(t)
        t.Controls.Clear()

        ' With no configured columns, falls back to a Description column that links each record
        ' and an Action column that carries Edit or Run.
        If _columns.Count = 0 Then
            AddColumn(FieldKind2.tctAction, "", "")
            AddColumn(FieldKind2.tctCommand, "", "")
        End If

        ' Add column headers
        frow = New TableRow
        frow.Cells.Clear()
        frow.CssClass = "picklistheader"
        ' Sized to Count+1 and filled from index 1, so index 0 stays unused. For example, three
        ' visible columns use indexes 1 to 3.
        ReDim cells(_columns.Count)
        i = 0

        ' The header appears only when something follows it: either a New row or at least one
        ' record.
        If CanAddRecord() Or _records.Count > 0 Then
            For Each col In _columns
                If IsColumnVisible(col.Alias) Then
                    i = i + 1
                    cells(i) = New TableCell
                    cells(i).Text = col.Alias
                    cells(i).CssClass = "picklistheader"
                    frow.Cells.Add(cells(i))
                End If
            Next col


            t.Rows.Add(frow)
        End If

        ' Styling starts at picklistrow1. The Reports row does not flip it, but the New row does
        ' when alternation is on, so the first record then uses picklistrow2.
        Dim c_class As String = "picklistrow1"

        ' The Reports row appears only when a subclass returns true from HasTopActions and there
        ' are records. Its "reports" argument matches the case handled in ProcessEvent.
        If HasTopActions() And _records.Count > 0 Then
            row = New TableRow
            row.CssClass = c_class
            t.Rows.Add(row)

            For Each col In _columns
                If IsColumnVisible(col.Alias) Then
                    cell = New TableCell
                    cell.CssClass = c_class
                    row.Cells.Add(cell)

                    ' Only unnamed command columns get the link; every other cell in this row
                    ' stays empty.
                    If col.Source = FieldKind2.tctCommand And col.Name.Length = 0 Then
                        cell.Controls.Add(New ActionLink("Reports", "View Reports", "reports"))
                    End If
                End If
            Next col

        End If

        If CanAddRecord() Then
            row = New TableRow
            row.CssClass = c_class
            t.Rows.Add(row)

            For Each col In _columns
                If IsColumnVisible(col.Alias) Then
                    cell = New TableCell
                    cell.CssClass = c_class
                    row.Cells.Add(cell)

                    If col.Source = FieldKind2.tctCommand And col.Name.Length = 0 Then
                        cell.Controls.Add(New ActionLink("New", "Create a new record", "NEW"))
                    End If
                End If
            Next col

            If Me._alternateRows Then
                If c_class = "picklistrow1" Then
                    c_class = "picklistrow2"
                Else
                    c_class = "picklistrow1"
                End If
            End If

        End If

        For Each fld In _records
            If Not Me._restrictToAccess Or Session.Options.CheckSelect(fld.GetRecord()) Then
                row = New TableRow
                row.CssClass = c_class
                t.Rows.Add(row)

                For Each col In _columns
                    If IsColumnVisible(col.Alias) Then
                        cell = New TableCell
                        cell.CssClass = c_class
                        row.Cells.Add(cell)

                        Select Case col.Source
                            Case FieldKind2.tctAction
                                Dim row_id, js As String

                                ' Without a URL, the cell shows the record's source tag as plain
                                ' text. With a URL but no script, it becomes a link that opens a
                                ' new window. With both, the script is added as onclick. Because
                                ' the base hooks return empty, the base class shows plain text.
                                row_id = GetLinkUrl(fld)
                                js = GetClickScript(fld)

                                If row_id = "" Then
                                    cell.Text = fld.GetRecord().GetSourceTag()

                                ElseIf js = "" Then
                                    cell.Text = "<a href=""" & row_id & """ target=""_blank"">" & fld.GetRecord().GetSourceTag() & "</a>"

                                Else
                                    cell.Text = "<a href=""" & row_id & """ onclick=""" & js & """ target=""_blank"">" & fld.GetRecord().GetSourceTag() & "</a>"
                                End If

                            Case FieldKind2.tctCommand
                                ' A named command column passes its DisplayName (set by
                                ' AddActionColumn) and the record key. An unnamed one becomes Edit
                                ' in edit mode, disabled when CheckUpdate rejects the record, and
                                ' Run in any other mode.
                                If col.Name.Length > 0 Then
                                    cell.Controls.Add(New ActionLink(col.Name, col.DisplayName, "", fld.GetKeyValue()))
                                Else
                                    If Me._viewMode = ContainerKind.emEdit Then
                                        Dim t1 As New ActionLink("Edit", "Click to edit this record", fld.GetKeyValue())

                                        If Not Session.Options.CheckUpdate(fld.GetRecord()) Then
                                            t1.Disable()
                                        End If

                                        cell.Controls.Add(t1)
                                    Else

                                        cell.Controls.Add(New ActionLink("Run", "Click to use this option", fld.GetKeyValue()))
                                    End If
                                End If

                            Case FieldKind2.tctString
                                cell.Text = fld.GetRecord().GetDecodedString(col.Name)

                            Case FieldKind2.tctIdString
                                cell.Text = fld.GetRecord().GetStringValue(col.Name)
                            Case FieldKind2.tctLink
                                Dim link As String
                                ' Uses the column name as the link text, and leaves the cell empty
                                ' when GetFieldLink returns nothing, which is what the base hook
                                ' does.
                                link = GetFieldLink(fld, col.Name)
                                If Not String.IsNullOrEmpty(link) Then
                                    cell.Text = "<a href=""" & link & """ target=""_blank"">" & col.Name & "</a>"
                                End If
                        End Select
                    End If
                Next col

                ' Styling flips only for rows that were rendered, so records skipped by
                ' CheckSelect do not break the alternation.
                If Me._alternateRows Then

                    If c_class = "picklistrow1" Then
                        c_class = "picklistrow2"
                    Else
                        c_class = "picklistrow1"
                    End If
                End If

            End If

        Next fld

    End Sub

    ''' <summary>
    ''' These hooks return empty strings by default, which makes description cells plain text and
    ''' link cells empty until a subclass overrides them.
    ''' </summary>
    Protected Overridable Function GetClickScript(ByVal fld As DataFieldBase) As String
        Return ""
    End Function
    Protected Overridable Function GetLinkUrl(ByVal fld As DataFieldBase) As String
        Return ""
    End Function
    Protected Overridable Function GetFieldLink(ByVal fld As DataFieldBase, ByVal fieldname As String) As String
        Return ""
    End Function

    Protected Overrides Sub SetFullWidth(ByVal pContainer As System.Web.UI.WebControls.WebControl)

    End Sub


    ''' <summary>
    ''' A "reports" event switches the session template to the current report page, but only when
    ''' GetCurrentProcess returns one. Every other event goes to HandleAction, which does not
    ''' receive the response.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal co As System.Web.HttpRequest, ByVal ro As System.Web.HttpResponse, ByVal pKey As String, ByVal pValue As String, ByVal pId As String)
        Select Case pValue
            Case "reports"
                Dim mgr As ReportPage = GetCurrentProcess()
                If Not mgr Is Nothing Then
                    Session.SetTemplate(mgr)
                End If

            Case Else
                HandleAction(co, pKey, pValue, pId)

        End Select
    End Sub

    Protected MustOverride Sub HandleAction(ByVal co As System.Web.HttpRequest, ByVal pKey As String, ByVal pValue As String, ByVal pId As String)

    ''' <summary>
    ''' Adding needs all three conditions at once: _allowAdd, edit view mode, and visibility of the
    ''' Add lock under the picklist's base path.
    ''' </summary>
    Protected Function CanAddRecord() As Boolean
        Return Me._allowAdd And Me._viewMode = ContainerKind.emEdit And Session.Options.controlVisible(_basePath & "/locks/Add", "", 0)
    End Function


    ''' <summary>
    ''' AddScreenContent calls this before drawing whenever IsDirty is set, and then clears the
    ''' flag.
    ''' </summary>
    Public Overridable Sub Reload()
        _records.Load()
    End Sub

    Public Overridable Function GetControlType() As String
        ' Me is always a PicklistControl here, so this returns "Picklist" unless a subclass
        ' overrides it.
        If TypeOf Me Is PicklistControl Then
            Return "Picklist"
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' An empty title gets a default based on the column kind: Action for command columns,
    ''' Description for action columns, and Value for everything else.
    ''' </summary>
    Public Sub AddColumn(ByVal pColumnType As FieldKind2, ByVal pFieldName As String, ByVal pTitle As String)
        Dim c As FieldBinding
        If pTitle = "" Then
            Select Case pColumnType
                Case FieldKind2.tctCommand
                    pTitle = "Action"
                Case FieldKind2.tctAction
                    pTitle = "Description"
                Case Else
                    pTitle = "Value"
            End Select
        End If
        c = New FieldBinding(pColumnType, pFieldName, pTitle)
        ' Because the key is the current count, keys run "0", "1", "2" and so on in insertion
        ' order.
        _columns.Add(c, _columns.Count.ToString)
    End Sub

    Public Sub AddActionColumn(ByVal pFieldName As String, ByVal pTitle As String, ByVal pCommand As String)
        ' Unlike AddColumn, this stores the command text in DisplayName, and each record row
        ' passes it to its ActionLink.
        Dim c As New FieldBinding(FieldKind2.tctCommand, pFieldName, pTitle)
        c.DisplayName = pCommand
        _columns.Add(c, _columns.Count.ToString)
    End Sub

    Public Function IsColumnVisible(ByVal pFieldName As String) As Boolean
        Return Not _selectedKeys.Contains(pFieldName)
    End Function

    ''' <summary>
    ''' When pSkip is true, the alias is removed from the hidden list and the column shows again.
    ''' When it is false, the column is hidden. A call that would not change the state does nothing,
    ''' so the list never holds duplicates.
    ''' </summary>
    Public Sub ToggleColumn(ByVal pFieldName As String, ByVal pSkip As Boolean)
        If _selectedKeys.Contains(pFieldName) And pSkip Then
            _selectedKeys.Remove(pFieldName)
        ElseIf Not _selectedKeys.Contains(pFieldName) And Not pSkip Then
            _selectedKeys.Add(pFieldName)
        End If
    End Sub

    Protected Overridable Sub PrepareTable(ByVal pContainer As System.Web.UI.WebControls.WebControl)

    End Sub

    Protected Overrides Function HasFilterer() As Boolean
        Return False
    End Function

    Protected Overrides Function HasToolDeck() As Boolean
        Return False
    End Function

    Public Overridable Function HasTopActions() As Boolean
        Return False
    End Function

    Protected Overridable Function GetCurrentProcess() As ReportPage
        Return Nothing
    End Function
End Class
