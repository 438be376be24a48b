Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Custom data entity UI for contract roles.
''' </summary>
Friend NotInheritable Class ContractRoleField
  Inherits EditField
  Implements IFieldContainer

  Protected Title As String
  Protected Caption As String
  Protected ShowDetails As Boolean
  Protected SourceField As ContractRoleControl
  Protected AssignedField As AssignedRenderer

  ''' <summary>
  ''' Constructor for the data entity UI.
  ''' </summary>
  ''' <param name="sName">UI name for the data entity.</param>
  ''' <param name="cApplication">Data the entity belongs to.</param>
  ''' <param name="bUserSecured">Set true to show the source and assignment UI.</param>
  ''' <param name="bCollapsible">Set false for a non-collapsing UI.</param>
  ''' <param name="cSecCtx">Session context.</param>
  ''' <param name="oRefreshEvent">Screen that holds the entity.</param>
  ''' <param name="tbParent">Parent data.</param>
  Public Sub New(ByVal sName As String, _
                  ByVal cApplication As DataNode, _
                  ByVal bUserSecured As Boolean, _
                  ByVal bCollapsible As Boolean, _
                  ByVal cSecCtx As SessionContext, _
                  ByVal oRefreshEvent As ScreenBase, _
                  ByVal tbParent As DataNode)
    ' The field's own column is role_ref of cm_contract_role; the source and assignee are handled
    ' by the two child fields created below.
    MyBase.New(sName, DataNode.QualifyWithHash("cm_contract_role", "role_ref"), cApplication, bCollapsible, cSecCtx, oRefreshEvent)
    ' ShowDetails decides whether RenderEditor builds the source and assignee rows or only the
    ' read-only role row.
    ShowDetails = bUserSecured

    ' Both child fields are created even when ShowDetails is false, so GetChildren and
    ' LoadPostedValue always see both of them.
    Me.SourceField = New ContractRoleControl("Source", cApplication, bUserSecured, bCollapsible, cSecCtx, oRefreshEvent)
    Me.AssignedField = New AssignedRenderer("Assigned to", cApplication, bUserSecured, bCollapsible, cSecCtx, oRefreshEvent, tbParent)

  End Sub

  ''' <summary>
  ''' Loads the posted values of the contained fields.
  ''' </summary>
  ''' <param name="oRequest">Request.</param>
  Public Overrides Sub LoadPostedValue(ByVal oRequest As HttpRequest)
    ' Posted values are loaded only for the two children; this field loads nothing of its own.
    For Each cEntity As EditField In GetChildren()
      cEntity.LoadPostedValue(oRequest)
    Next
  End Sub

  ''' <summary>
  ''' Sets up the UI.
  ''' </summary>
  ''' <param name="cTextbox">Textbox control.</param>
  Public Overrides Sub ApplyStyle(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    ' ApplyStyle always shows the plain role row, whatever ShowDetails is set to.
    BuildRoleRow(cTextbox)
  End Sub

  ''' <summary>
  ''' Provides the UI.
  ''' </summary>
  ''' <param name="cTextbox">Webcontrol to hold the UI.</param>
  Protected Overrides Sub RenderEditor(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    Dim cUITable As Table
    Dim cRow As TableRow
    Dim cCell As TableCell

    cUITable = New Table
    cTextbox.Controls.Add(cUITable)
    cRow = New TableRow
    cUITable.Rows.Add(cRow)
    cCell = New TableCell
    cRow.Cells.Add(cCell)
    ' One outer cell holds either layout, so the outer table always has exactly one row and one
    ' cell.
    If ShowDetails Then
      BuildSourceRows(cCell)
    Else
      BuildRoleRow(cCell)
    End If
  End Sub


  ''' <summary>
  ''' Displays the role and its reference.
  ''' </summary>
  ''' <param name="cTextbox">Control to which the UI is attached.</param>
  Protected Sub BuildRoleRow(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    Dim cInnerTable As Table
    Dim cDescRow As TableRow
    Dim cDescCell, cDetailsCell As TableCell

    cInnerTable = New Table
    cTextbox.Controls.Add(cInnerTable)

    cDescRow = New TableRow
    cInnerTable.Rows.Add(cDescRow)

    cDescCell = New TableCell
    cDescRow.Cells.Add(cDescCell)
    cDescCell.CssClass = TitleKey
    ' NOBR keeps the role type on one line inside the title cell.
    cDescCell.Text = "<NOBR>" & HttpUtility.HtmlEncode(Entity.GetDecodedString("role_type_id")) & "</NOBR>"

    cDetailsCell = New TableCell
    cDescRow.Cells.Add(cDetailsCell)
    cDetailsCell.CssClass = ValueKey

    ' A reference is shown only when the role has been assigned; otherwise a fixed message takes
    ' its place.
    If IsRoleAssigned() Then
      cDetailsCell.Text = "<NOBR>" & HttpUtility.HtmlEncode(Entity.GetDecodedString("role_ref")) & "</NOBR>"
    Else
      cDetailsCell.Text = "<NOBR>This role has not been assigned</NOBR>"
    End If
  End Sub

  ''' <summary>
  ''' Displays the source and the assignment of the role.
  ''' </summary>
  ''' <param name="cTextbox">Control to which the UI is attached.</param>
  Protected Sub BuildSourceRows(ByVal cTextbox As System.Web.UI.WebControls.WebControl)
    Dim cInnerTable As Table
    Dim cSourceRow, cRMRow As TableRow
    Dim cSourceCell, cRMCell As TableCell

    cInnerTable = New Table
    cTextbox.Controls.Add(cInnerTable)

    cSourceRow = New TableRow
    cInnerTable.Rows.Add(cSourceRow)

    cSourceCell = New TableCell
    cSourceRow.Cells.Add(cSourceCell)
    ' The source control spans two columns, while the assignee row below has a single cell.
    cSourceCell.ColumnSpan = 2
    Me.SourceField.ShowEditor(cSourceCell)

    cRMRow = New TableRow
    cInnerTable.Rows.Add(cRMRow)

    cRMCell = New TableCell
    cRMRow.Cells.Add(cRMCell)
    Me.AssignedField.ShowEditor(cRMCell)
  End Sub

  ''' <summary>checks if the role has been assigned</summary>
  ''' <returns>boolean
  ''' </returns>
  Protected Function IsRoleAssigned() As Boolean
    ' Both role_ns and role_ref must have values; either one alone counts as unassigned. And
    ' evaluates both HasValue calls.
    If Me.Entity.HasValue(DataNode.QualifyWithHash("cm_contract_role", "role_ns")) And _
       Me.Entity.HasValue(DataNode.QualifyWithHash("cm_contract_role", "role_ref")) Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Supplies a Collection of contained fields for the current field.
  ''' </summary>
  ''' <returns>Collection of contained fields.</returns>
  Public Function GetChildren() As System.Collections.IEnumerable Implements IFieldContainer.GetChildren

    ' The collection is rebuilt on every call, and its order, source then assignee, is the order
    ' LoadPostedValue visits them.
    Dim cContainedEntities As New Collection

    cContainedEntities.Add(Me.SourceField)
    cContainedEntities.Add(Me.AssignedField)

    Return cContainedEntities

  End Function

  ''' <summary>Returns the column index that should be highlighted.</summary>
  ''' <returns>Index of the column that should be highlighted. (0=1st column, 1=2nd column, etc...)</returns>
  Public Function GetHighlightColumnIndex() As Integer Implements IFieldContainer.GetHighlightColumnIndex
    ' The index is zero-based, so 2 highlights the third column.
    Const SECTION_COLUMN As Integer = 2
    Return SECTION_COLUMN
  End Function


End Class

''' <summary>
''' An edit field made of other edit fields, each shown as its own column.
''' </summary>
Friend Interface IFieldContainer
  Function GetChildren() As System.Collections.IEnumerable
  Function GetHighlightColumnIndex() As Integer
End Interface
