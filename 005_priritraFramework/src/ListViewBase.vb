' Renders a list-valued field of a record as nested HTML tables, with one row per item, plus
' heading rows and a row of editors for a new item. Derived classes supply the items' field groups
' through BuildGroup. GetGroup caches those groups by filter key, and LoadPostedValue,
' GetChildFields and OnMatchesDefinition later walk every cached group. ExecuteCommand with "ADD"
' runs InitializeState, which sets RecordContext and switches RenderEditor into edit layout. Any
' other command argument goes to OnRefresh.
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Base for list fields that render a record list as a table. Columns, _groupCache and _groupList
''' are created by the constructor.
''' </summary>
Friend MustInherit Class ListViewBase
    Inherits EditField
    ''' <summary>
    ''' Optional width for the outer "detailbox" table; it is applied only when HasValue is true.
    ''' </summary>
    Public TableWidth As Unit?
    Protected Columns As Microsoft.VisualBasic.Collection
    Protected _visibleColumnCount As Integer
    Protected _hiddenColumnCount As Integer
    Protected _showDetails As Boolean
    Protected _showHeader As Boolean
    Public _isEditMode As Boolean
    Public _allowDelete As Boolean
    Public NewButtonText As String
    Public NewButtonToolTip As String
    Public NewButtonWidth As Unit
    Public DeleteLabel As String
    Public DeleteCommand As String
    Public _isReadOnly As Boolean
    Protected _isInitialized As Boolean
    Protected RecordContext As DataNode
    ''' <summary>
    ''' Maps a filter key (an item key, "NEW" or "NONE") to the field collection built for it.
    ''' </summary>
    Protected _groupCache As Hashtable
    ''' <summary>
    ''' Holds the same collections as _groupCache in the order they were built; posted values, child
    ''' fields and definition matching all read from it.
    ''' </summary>
    Protected _groupList As ArrayList
    Public _showSelector As Boolean

    Protected MustOverride Sub OnDataBound()
    Protected MustOverride Function GetFirstContent() As DataNode
    Protected MustOverride Sub OnRefresh()
    ''' <summary>
    ''' Builds the editable fields for record t under the given filter key; GetGroup calls it only
    ''' on a cache miss.
    ''' </summary>
    Protected MustOverride Function BuildGroup(ByVal t As DataNode, ByVal filter As String) As Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' The list is the value stored under listName on record; showDetails lays each item out in
    ''' its own cells.
    ''' </summary>
    Protected Sub New(ByVal label As String, ByVal listName As String, ByVal record As DataNode, ByVal isEditable As Boolean, ByVal showDetails As Boolean, ByVal context As SessionContext, ByVal scripts As ScreenBase)
        ' Only the base constructor runs before the collections below are created, so the
        ' collections are never Nothing once construction finishes.
        MyBase.New(label, listName, record, isEditable, context, scripts)
        _showDetails = showDetails
        Columns = New Microsoft.VisualBasic.Collection
        _groupCache = New Hashtable
        _groupList = New ArrayList
    End Sub

    Public Overrides Sub ApplyStyle(ByVal tc As WebControls.WebControl)
        Dim divh As WebControls.WebControl
        Dim t As WebControls.Table
        divh = BuildContainer(tc)
        t = New Table
        Dim ww As New Unit(100, UnitType.Percentage)
        divh.Width = ww
        divh.Controls.Add(t)

        Dim r As WebControls.TableRow
        ' The heading row is skipped only when the list is in edit mode, initialized and showing
        ' details all at once. Passing Nothing as the first row means no new-item button cell is
        ' built, and the headings go into r.
        If Me._isEditMode = False Or Me._isInitialized = False Or Me._showDetails = False Then
            r = New WebControls.TableRow : t.Rows.Add(r)
            AddSummaryCells(Nothing, r, True)
        End If
        ' Each item is laid out with IsNew True, so the delete column is left out and the columns
        ' use their _showInEdit flag.
        For Each f As DataFieldBase In GetItems()
            r = New WebControls.TableRow : t.Rows.Add(r)
            AddItemRow(r, f, True)
        Next
    End Sub

    Protected Overrides Sub RenderEditor(ByVal tc As WebControls.WebControl)
        Dim divh As WebControls.WebControl
        Dim t As WebControls.Table
        divh = BuildContainer(tc)
        t = New Table
        Dim ww As New Unit(100, UnitType.Percentage)
        t.Width = ww
        divh.Controls.Add(t)

        Dim r As WebControls.TableRow
        ' Edit layout starts only after InitializeState has set _isInitialized. It adds optional
        ' heading rows, then a row of editors for a new item built from RecordContext.
        If Me._isEditMode = True And Me._isInitialized = True Then
            If Me._showHeader = True Then
                Dim r2 As WebControls.TableRow
                Dim r3 As WebControls.TableRow
                r2 = New WebControls.TableRow : t.Rows.Add(r2)
                r3 = New WebControls.TableRow : t.Rows.Add(r3)
                AddSummaryCells(r2, r3, False)
            End If

            r = New WebControls.TableRow : t.Rows.Add(r)
            AddHeaderCells(r)

        End If

        ' Uses the same test as ApplyStyle. When headers are on in edit mode but details are off,
        ' heading rows are added twice.
        If Me._isEditMode = False Or Me._isInitialized = False Or Me._showDetails = False Then

            Dim r2 As WebControls.TableRow
            Dim r3 As WebControls.TableRow
            r2 = New WebControls.TableRow : t.Rows.Add(r2)
            r3 = New WebControls.TableRow : t.Rows.Add(r3)
            AddSummaryCells(r2, r3, False)
        End If

        For Each f As DataFieldBase In GetItems()
            r = New WebControls.TableRow : t.Rows.Add(r)
            AddItemRow(r, f, False)
        Next

    End Sub

    ''' <summary>
    ''' Adds a "detailbox" table with one row and one two-column cell to tc, and returns that cell
    ''' as the host for the list's own table.
    ''' </summary>
    Private Function BuildContainer(ByVal tc As System.Web.UI.WebControls.WebControl) As System.Web.UI.WebControls.WebControl
        Dim t As Table
        Dim divh As ControlCollection
        t = New Table

        divh = tc.Controls
        divh.Add(t)

        t.CssClass = "detailbox"
        If Me.TableWidth.HasValue Then
            t.Width = Me.TableWidth.Value
        End If

        Dim r As WebControls.TableRow
        Dim c As WebControls.TableCell

        r = New WebControls.TableRow
        c = New WebControls.TableCell : c.ColumnSpan = 2
        t.Rows.Add(r)
        r.Cells.Add(c)
        Return c

    End Function
    ''' <summary>
    ''' Reads the list stored on the owning entity under this field's column name.
    ''' </summary>
    Public Function GetSourceRecord() As EntityList

        Return Me.Entity.GetObject(Me.ColumnName)

    End Function
    Public Sub SaveSourceRecord(ByVal r As EntityList)
        Me.Entity.SetItemValue(Me.ColumnName, r)
    End Sub

    Public Sub ExecuteCommand(ByVal eventtype As String, ByVal commandargument As String)
        ' "ADD" starts edit mode; every other argument, including Nothing, reloads through
        ' OnRefresh.
        Select Case commandargument
            Case "ADD"
                InitializeState()
            Case Else
                ReloadData()
        End Select

    End Sub


    Public Overridable Function GetItems() As System.Collections.IEnumerable
        Return Me.GetSourceRecord()

    End Function
    ''' <summary>
    ''' RecordContext is set before OnDataBound, so the override can already read the first content
    ''' record.
    ''' </summary>
    Public Sub InitializeState()
        Me._isInitialized = True
        Me.RecordContext = Me.GetFirstContent()
        OnDataBound()
    End Sub
    Protected Overridable Sub AddHeaderCells(ByVal r As System.Web.UI.WebControls.TableRow)
        Dim c As Microsoft.VisualBasic.Collection
        ' Uses the "NEW" group. Because GetGroup caches by key only, later calls reuse whatever
        ' was built first for "NEW".
        c = GetGroup(Me.RecordContext, "NEW")

        ' With _showHeader each editor gets its own cell in the row; otherwise the editors stack
        ' in a nested one-column table inside a single cell.
        If Me._showHeader Then
            For Each fg As EditField In c
                Dim gg As New WebControls.TableCell
                fg.ShowEditor(gg)
                r.Cells.Add(gg)
            Next
        Else
            Dim mce As New WebControls.TableCell
            r.Cells.Add(mce)
            Dim t As New WebControls.Table
            mce.Controls.Add(t)
            For Each fg As EditField In c
                Dim rr As New WebControls.TableRow
                t.Rows.Add(rr)
                Dim gg As New WebControls.TableCell
                fg.ShowEditor(gg)
                rr.Cells.Add(gg)
            Next
        End If
    End Sub

    Protected Overridable Sub AddItemRow(ByVal r As System.Web.UI.WebControls.TableRow, ByVal dr As DataFieldBase, ByVal IsNew As Boolean)
        Dim enabled As Boolean
        Dim FieldsToIterate As Microsoft.VisualBasic.Collection
        ' The item's key value is its cache key, so each item keeps its own field group across
        ' renders and postbacks.
        FieldsToIterate = GetGroup(dr.GetRecord(), dr.GetKeyValue())
        r.Style.Add("vertical-align", "top")

        For Each f As EditField In FieldsToIterate
            ' Suffixing control ids with the key keeps posted names distinct between rows that
            ' share field definitions.
            f.SetIdSuffix(dr.GetKeyValue())
            If f.Context Is Nothing Then
                f.Context = Me.Context
            End If
            If f.Scripts Is Nothing Then
                f.Scripts = Me.Scripts
            End If
        Next
        If Me._showDetails Then
            If Me._showSelector Then
                Dim mce As New WebControls.TableCell
                Dim hi As New HelpIconControl("", dr.GetRecord(), Me.Context, Me.Scripts)
                hi.StyleControl(mce)
                r.Cells.Add(mce)
            End If
            ' New items get no delete link. The link's command key is ColumnName_DELETE_key, for
            ' example "Lines_DELETE_7" for column "Lines" and key 7.
            If Me._allowDelete And Not IsNew Then
                Dim mce As New WebControls.TableCell
                r.Cells.Add(mce)
                Dim fe As New ActionLink("detailfield", Me.DeleteLabel, Me.DeleteCommand, Me.ColumnName & "_DELETE_" & dr.GetKeyValue())
                fe.SetConfirmPrompt("Do you really want to delete this item?")
                mce.Controls.Add(fe)
            End If

            For Each col As ColumnDefinition In Me.Columns
                ' Every distinct ColumnKind value is covered, because ViewRecord and EditRecord
                ' share values with CheckBox and ComboBox. Each kind other than UnEnabledOnNew
                ' asks the session options about this item's record.
                Select Case col.Kind
                    Case ColumnKind.UnEnabledOnNew
                        enabled = True
                    Case ColumnKind.NoType
                        enabled = Me.Context.Options.CheckDelete(dr.GetRecord())
                    Case ColumnKind.ComboBox
                        enabled = Me.Context.Options.CheckUpdate(dr.GetRecord())
                    Case ColumnKind.CheckBox
                        enabled = Me.Context.Options.CheckSelect(dr.GetRecord())
                End Select
                ' And binds tighter than Or here: new items use _showInEdit and existing items use
                ' _showInDetail.
                If IsNew And col._showInEdit Or Not IsNew And col._showInDetail Then
                    Dim mce As New WebControls.TableCell
                    r.Cells.Add(mce)
                    Dim fe As New ActionLink("detailfield", col.HeaderText, col.DataField, Me.ColumnName & "_" & col.ControlKey & "_" & dr.GetKeyValue())
                    fe.Enabled = enabled
                    mce.Controls.Add(fe)
                End If
            Next

            For Each c As EditField In FieldsToIterate
                Dim mce As New WebControls.TableCell
                ' This reads as IsNew Or (record changed And field not visible). Those cells get
                ' StyleControl; all other cells get an editor.
                If IsNew Or Not (dr.GetRecord().State = RecordState.Unchanged) And Not c.IsVisible Then
                    c.StyleControl(mce)
                Else
                    c.ShowEditor(mce)
                End If
                r.Cells.Add(mce)
            Next
        Else
            ' Without details, each item becomes one cell holding a nested table with one styled
            ' field per row.
            Dim mc As New WebControls.TableCell
            r.Cells.Add(mc)
            Dim t As New WebControls.Table
            mc.Controls.Add(t)
            For Each c As EditField In FieldsToIterate
                Dim rr As New WebControls.TableRow
                t.Rows.Add(rr)
                Dim mce As New WebControls.TableCell
                c.StyleControl(mce)
                rr.Cells.Add(mce)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills row2 with column headings and, when row1 is given, row1 with a cell for the new-item
    ''' button. The counter i sizes that button cell's ColumnSpan.
    ''' </summary>
    Protected Overridable Sub AddSummaryCells(ByVal row1 As System.Web.UI.WebControls.TableRow, ByVal row2 As System.Web.UI.WebControls.TableRow, ByVal isnew As Boolean)

        Dim tc As WebControls.TableCell = Nothing
        Dim i As Integer = 1
        Dim tc3 As WebControls.TableCell = Nothing
        Dim f As ColumnDefinition
        Dim fh As EditField = Nothing

        Dim mi As Boolean = (Not row1 Is Nothing)
        Dim ii As Boolean
        Dim i2 As Boolean
        Dim i3 As Boolean
        i2 = Me._isEditMode
        ii = Me._showSelector
        i3 = (Not isnew)

        ' This parses as row1 present And (selector shown Or (existing items And edit mode)).
        If mi And (ii Or i3 And i2) Then
            tc = New WebControls.TableCell

            If Not isnew And Me._isEditMode Then
                ' The button's command key is ColumnName_NEW; the button is added only for
                ' existing items in edit mode.
                Dim me1 As New ScreenFunctionButton(Me.NewButtonText, Me.NewButtonToolTip, "detailfield", Me.ColumnName & "_NEW")
                me1.Width = Me.NewButtonWidth
                me1.ToolTip = Me.NewButtonToolTip
                tc.Controls.Add(me1)
            End If
            row1.Cells.Add(tc)
        End If
        If Me._allowDelete And Not isnew Then
            tc3 = New WebControls.TableCell
            tc3.CssClass = TitleKey
            tc3.Text = Me.DeleteLabel
            row2.Cells.Add(tc3)
            ' i starts at 1 and counts the delete heading, column headings and field labels, but
            ' not the selector cell. With delete on, two shown columns and three fields,
            ' ColumnSpan becomes 1+1+2+3 = 7.
            i = i + 1
        End If
        If Me._showSelector Then
            tc3 = New WebControls.TableCell
            tc3.Text = ""
            row2.Cells.Add(tc3)
        End If

        For Each f In Me.Columns
            If isnew And f._showInEdit Or Not isnew And f._showInDetail Then
                tc3 = New WebControls.TableCell
                tc3.CssClass = TitleKey
                tc3.Text = f.HeaderText
                row2.Cells.Add(tc3)
                i = i + 1
            End If
        Next
        ' Labels come from the "NONE" group of the first content record. An empty label becomes a
        ' non-breaking space so the cell still renders.
        For Each fh In Me.GetGroup(Me.GetFirstContent(), "NONE")
            tc3 = New WebControls.TableCell
            tc3.CssClass = TitleKey
            tc3.Text = fh.GetLabel()
            If tc3.Text = "" Then
                tc3.Text = "&nbsp;"
            End If
            row2.Cells.Add(tc3)
            i = i + 1
        Next
        If tc IsNot Nothing Then
            tc.ColumnSpan = i
        End If
    End Sub

    Public Sub ReloadData()

        OnRefresh()

    End Sub

    Protected Function GetGroup(ByVal t As DataNode, ByVal filter As String) As Microsoft.VisualBasic.Collection
        ' A hit returns the cached group even when t differs from the record used to build it.
        If Me._groupCache.ContainsKey(filter) Then
            Return Me._groupCache.Item(filter)
        Else
            Dim c As Microsoft.VisualBasic.Collection
            c = Me.BuildGroup(t, filter)

            ' A group built for a Nothing record is returned but not cached. It is rebuilt on
            ' every call and never reaches _groupList, so it gets no posted values.
            If t IsNot Nothing Then
                Me._groupList.Add(c)
                Me._groupCache.Add(filter, c)
            End If

            Return c
        End If
    End Function

    Public Overrides Sub LoadPostedValue(ByVal r As System.Web.HttpRequest)

        ' Only groups already built through GetGroup with a record receive posted values. The
        ' groups must therefore be rebuilt before this runs on a postback.
        For Each mc As Microsoft.VisualBasic.Collection In Me._groupList
            For Each f As EditField In mc
                f.LoadPostedValue(r)
            Next
        Next

    End Sub

    Protected Overrides Function GetChildFields() As Microsoft.VisualBasic.Collection
        Dim mmc As New Microsoft.VisualBasic.Collection
        ' Flattens every cached group into one new collection in build order. A field is added
        ' once for each group that holds it.
        For Each col As Microsoft.VisualBasic.Collection In Me._groupList
            For Each mf As EditField In col
                mmc.Add(mf)
            Next
        Next

        Return mmc

    End Function

    Public Overrides Sub RegisterClientScripts(ByVal c As ScreenBase)
        ' Scripts are registered only for the "NONE" group of the first content record, not for
        ' per-item groups.
        For Each mf As EditField In Me.GetGroup(Me.GetFirstContent(), "NONE")
            mf.RegisterClientScripts(c)
        Next
    End Sub

    Public Sub AddColumn(ByVal f As ColumnDefinition)
        Me.Columns.Add(f)
    End Sub

    Protected Overrides Function OnMatchesDefinition(ByVal p As QueryParameters) As Boolean
        Dim matches As Boolean
        ' Matches on this field's own column name first, then returns True at the first child
        ' field that matches.
        matches = (p.Label = Me.ColumnName)
        If Not matches Then
            For Each col As Microsoft.VisualBasic.Collection In Me._groupList
                For Each f As EditField In col
                    If f.MatchesDefinition(p) Then
                        matches = True
                        Return matches
                    End If
                Next
            Next
        End If
        Return matches
    End Function

    ''' <summary>
    ''' Describes an action-link column: its heading, the command it sends (DataField), the key used
    ''' in the link's control id, and when it is shown.
    ''' </summary>
    Friend NotInheritable Class ColumnDefinition
        Public HeaderText As String
        Public DataField As String
        Public ControlKey As String
        Public _showInDetail As Boolean
        Public _showInEdit As Boolean
        Public Kind As ColumnKind
        Public Sub New(ByVal ncaption As String, ByVal ndatabind As String, ByVal nvalidation As String, ByVal busnew As Boolean, ByVal busedit As Boolean, ByVal ntypeont As ColumnKind)
            HeaderText = ncaption
            DataField = ndatabind
            ControlKey = nvalidation
            ' The fourth argument sets _showInDetail (existing items) and the fifth sets
            ' _showInEdit (new items).
            _showInDetail = busnew
            _showInEdit = busedit
            Kind = ntypeont
        End Sub
    End Class
    ''' <summary>
    ''' Column kind decides which session option check enables the column's link in AddItemRow.
    ''' </summary>
    Friend Enum ColumnKind
        NoType
        CheckBox
        ComboBox
        UnEnabledOnNew
        ''' <summary>
        ''' These are aliases, so ViewRecord behaves exactly like CheckBox and EditRecord like
        ''' ComboBox.
        ''' </summary>
        ViewRecord = CheckBox
        EditRecord = ComboBox
    End Enum
End Class
