' Provides the shared rendering for picklist screens: subclasses name the control and entity, give
' a row order through Compare, and call RenderPicklist with their column definitions.
' RenderPicklist builds an HTML table with an optional options-link row, a header row, and one
' striped row per record that passes the session-option filter. A whole row is highlighted by a
' record alert flag, and a single cell by a past date. When GetKeyField returns a field name, each
' row posts back a select event carrying that field's value.
Option Strict On

Imports System.Web.UI.WebControls

''' -----------------------------------------------------------------------------
''' Class	: PicklistBase specifying column definitions
''' 
''' -----------------------------------------------------------------------------
Friend MustInherit Class PicklistBase
  Implements System.Collections.IComparer

#Region "Private Variable Declarations"

  ''' <summary>
  ''' When True, RenderPicklist puts an options link above the headings; it is False unless a
  ''' subclass sets it.
  ''' </summary>
  Protected IncludeOptions As Boolean = False
  Protected Permissions As SessionContext
  Protected Context As ScreenBase

#End Region

  ''' <summary>
  ''' Shared field; a record holding this value is converted with CBool, and True marks every cell
  ''' of its row as an alert.
  ''' </summary>
  Public Shared AlertFlagName As String = DataNode.QualifyVirtual("ContractsToday", "Alert")

#Region "Public Functions"

#Region "New"
  Public Sub New(ByVal p_om As SessionContext, ByVal p_objects As ScreenBase)
    Permissions = p_om
    Context = p_objects

  End Sub
#End Region

  Public Overridable Sub HandleRequest(ByVal p_request As System.Web.HttpRequest, ByVal p_response As System.Web.HttpResponse, ByVal p_current_year As String, ByVal p_teams As String, ByVal p_supervision As String)

  End Sub

  ''' <summary>
  ''' An empty result leaves rows without click, hover or postback handlers in RenderPicklist.
  ''' </summary>
  Public Overridable Function GetKeyField() As String
    Return ""
  End Function

#End Region

#Region "Abstract Function Declarations"

  Public MustOverride Function GetControlId() As String
  Public MustOverride Function GetEntityName() As String
  Public MustOverride Function AddExtraControls() As String
  Public MustOverride Sub BuildControl(ByVal p_control As WebControl)
  ''' <summary>
  ''' RenderPicklist passes this instance to GetSortedWith, so this comparison fixes the order of
  ''' the data rows.
  ''' </summary>
  Public MustOverride Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare

#End Region

#Region "Implementation"
  '''<summary>
  ''' Helper to create a standard header on a report/wizard with a table and options button
  '''</summary>
  Protected Sub RenderPicklist(ByVal p_parent_control As WebControl, ByVal p_bor As EntityList, ByVal p_columns As PicklistColumn())

    Dim l_table As New Table
    With l_table
      .CellSpacing = 1
      .CellPadding = 1
    End With
    p_parent_control.Controls.Add(l_table)

    If Me.IncludeOptions Then

      Dim l_tablerow As New TableRow
      l_table.Rows.Add(l_tablerow)

      Dim l_cell As New TableCell
      ' The options cell spans every column, so with three columns it gets ColumnSpan 3 and sits
      ' right-aligned across the table.
      l_cell.ColumnSpan = System.Linq.Enumerable.Count(p_columns)
      l_cell.Style.Add("text-align", "right")
      l_tablerow.Cells.Add(l_cell)

      Dim l_personal_options_link As New ConfirmLinkButton(GetControlId(), "Options", "Specify your personal options for " & GetEntityName(), "OPTIONS")
      l_cell.Controls.Add(l_personal_options_link)

    End If

    'The table headings
    Dim l_heading_row As New TableRow
    l_heading_row.CssClass = "picklistheader"
    l_table.Rows.Add(l_heading_row)

    Dim l_heading_cell As TableCell
    For Each column As PicklistColumn In p_columns
      l_heading_cell = New TableCell
      l_heading_cell.CssClass = "picklistcell"
      l_heading_cell.Style.Add("text-align", column.GetAlignmentStyle())
      l_heading_cell.Text = column.Label
      l_heading_row.Cells.Add(l_heading_cell)
    Next

    ' The stripe class is toggled only after a row is actually added, so rows dropped by the
    ' filter do not break the alternation.
    Dim l_class_row As String = "picklistrow1"

    'The data rows


    For Each l_bo As DataFieldBase In p_bor.GetSortedWith(Me)

      ' Returning True from ShowAllRows applies the session-option filter. Returning False shows
      ' every row. Or does not short-circuit, so CheckSelect is still called for every row.
      If Not ShowAllRows() Or Permissions.Options.CheckSelect(l_bo.GetRecord()) Then

        Dim bln_alert As Boolean = False
        If l_bo.GetRecord().HasValue(AlertFlagName) Then
          bln_alert = CBool(l_bo.GetRecord().GetItemValue(AlertFlagName))
        End If

        Dim l_row As New TableRow
        l_row.CssClass = l_class_row
        l_table.Rows.Add(l_row)


        For Each l_column As PicklistColumn In p_columns
          Dim l_cell As New TableCell
          l_row.Cells.Add(l_cell)

          ' For key field "id" with value 42 and control id "jobs", a click posts back
          ' "jobs_select_42"; mouse-out restores this row's own stripe class, captured before the
          ' toggle below.
          If GetKeyField() <> "" Then
            l_row.Style.Add("cursor", "hand")
            l_row.Attributes.Add("onmouseover", "this.className='picklistrowhilite';")
            l_row.Attributes.Add("onmouseout", "this.className='" & l_class_row & "';")
            l_row.Attributes.Add("onclick", "__doPostBack('" & System.Web.HttpUtility.JavaScriptStringEncode(GetControlId() & "_select_" & l_bo.GetRecord().GetStringOrEmpty(GetKeyField())) & "')")
          End If


          If bln_alert Then
            l_cell.CssClass = "picklistcellalert"
          Else
            l_cell.CssClass = "picklistcell"
          End If

          l_cell.Style.Add("text-align", l_column.GetAlignmentStyle())
          ' The evaluated text is HTML-encoded, so markup in field values shows as text.
          l_cell.Text = System.Web.HttpUtility.HtmlEncode(l_bo.GetRecord().GetEvaluatedString(l_column.FieldName))

          Dim l_is_date_rel As Boolean = False
          ' A column counts as a date if its item is a DateTimeValue, or a cached field whose
          ' resolved field is one.
          If TypeOf l_bo.GetRecord().FindItem(l_column.FieldName, False) Is DateTimeValue Then
            l_is_date_rel = True
          ElseIf TypeOf l_bo.GetRecord().FindItem(l_column.FieldName, False) Is CachedFieldBase Then
            Dim l_pkref As CachedFieldBase = CType(l_bo.GetRecord().FindItem(l_column.FieldName, False), CachedFieldBase)
            l_is_date_rel = TypeOf l_pkref.GetCachedField(l_bo.GetRecord()) Is DateTimeValue
          End If

          If l_is_date_rel Then
            Dim l_obj_date As Object = l_bo.GetRecord().GetItemValue(l_column.FieldName)
            If TypeOf l_obj_date Is Date Then
              Dim l_date As Date = CDate(l_obj_date)
              ' Today is midnight, so a date from yesterday 23:00 is flagged but one from today
              ' 08:00 is not; non-Date values are never flagged.
              If l_date < Today Then
                l_cell.CssClass = "picklistcellalert"
              End If
            End If
          End If
        Next

        If l_class_row = "picklistrow1" Then
          l_class_row = "picklistrow2"
        Else
          l_class_row = "picklistrow1"
        End If

      End If

    Next

  End Sub

  ''' <summary>
  ''' Overridable method allows subclasses to specify whether the rows are filtered by the session options.
  ''' </summary>
  Public Overridable Function ShowAllRows() As Boolean
    ' The default True makes RenderPicklist keep only rows accepted by the session options.
    Return True
  End Function


  ''' <summary>
  ''' Overridable method allows subclasses to specify whether the item is shown
  ''' </summary>
  Public Overridable Function IsVisible() As Boolean
    Return True
  End Function
#End Region

#Region "Private Classes"

  Friend NotInheritable Class PicklistColumn

    Public Label As String ' header name
    Public FieldName As String ' relationship name
    Public Alignment As ColumnAlignment ' alignment

    Public Sub New(ByVal p_hdr As String, ByVal p_rel As String, ByVal p_align As ColumnAlignment)
      Me.Label = p_hdr
      Me.FieldName = p_rel
      Me.Alignment = p_align
    End Sub

    ''' <summary>
    ''' Values outside the enum fall back to "left", the same as LEFT.
    ''' </summary>
    Public Function GetAlignmentStyle() As String
      Dim l_alignment As String
      Select Case Me.Alignment
        Case ColumnAlignment.CENTRE
          l_alignment = "center"
        Case ColumnAlignment.LEFT
          l_alignment = "left"
        Case ColumnAlignment.RIGHT
          l_alignment = "right"
        Case Else
          l_alignment = "left"
      End Select
      Return l_alignment
    End Function

    Public Enum ColumnAlignment
      LEFT = 0
      CENTRE = 1
      RIGHT = 2
    End Enum

  End Class


#End Region


End Class
