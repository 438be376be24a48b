' An edit field that lays out labelled items in a single table. The table holds an optional
' heading row and one body cell, and the body cell contains one nested table per group. Each
' nested table has an optional label row above a value row. Callers add items with the Add
' methods; the first add opens a group if none exists, and StartNewGroup begins the next nested
' table. RenderTable serves both ApplyStyle and RenderEditor, with nested edit fields styled or
' shown depending on which one called it.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class GroupedDetailBox
    Inherits EditField

    Private _heading As String
    Private _groups As List(Of List(Of DetailItem))
    Private _currentGroup As List(Of DetailItem)
    ''' <summary>
    ''' Public switch: when False, the heading row is left out.
    ''' </summary>
    Public _showHeading As Boolean = True
    ''' <summary>
    ''' Public switch: when False, label rows are left out and only the value cells are rendered.
    ''' </summary>
    Public _showGroupRows As Boolean = True

    Public Sub New(ByVal heading As String, ByVal record As DataNode, ByVal editable As Boolean, ByVal session As SessionContext, ByVal parentScreen As ScreenBase)
        ' A fresh GUID serves as the column key, which gives each box a distinct control id when
        ' the table is assigned its id.
        MyBase.New(heading, Guid.NewGuid().ToString(), record, editable, session, parentScreen)
        Initialize(heading)
    End Sub

    Private Sub Initialize(ByVal heading As String)
        _heading = heading
        _groups = New List(Of List(Of DetailItem))()
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
    End Sub

    Public Overrides Sub ApplyStyle(ByVal container As WebControl)
        RenderTable(container, True)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal container As WebControl)
        RenderTable(container, False)
    End Sub

    Private Sub RenderTable(ByVal container As WebControl, ByVal styleOnly As Boolean)
        Dim boxTable As New Table()
        boxTable.Width = New Unit(100.0, UnitType.Percentage)
        AssignControlId(boxTable, ColumnName)
        container.Controls.Add(boxTable)
        If _showHeading Then
            Dim headingCell As New TableCell()
            headingCell.CssClass = "detailboxheading"
            headingCell.Text = _heading
            Dim headingRow As New TableRow()
            headingRow.Cells.Add(headingCell)
            boxTable.Rows.Add(headingRow)
        End If
        Dim bodyRow As New TableRow()
        Dim bodyCell As New TableCell()
        bodyRow.Cells.Add(bodyCell)
        boxTable.Rows.Add(bodyRow)
        For Each group As List(Of DetailItem) In _groups
            Dim groupTable As New Table()
            bodyCell.Controls.Add(groupTable)
            ' When label rows are off, this stays Nothing. Every use below is guarded by the same
            ' flag.
            Dim labelRow As TableRow = Nothing
            If _showGroupRows Then
                labelRow = New TableRow()
                groupTable.Rows.Add(labelRow)
            End If
            Dim valueRow As New TableRow()
            groupTable.Rows.Add(valueRow)
            For Each item As DetailItem In group
                If _showGroupRows Then
                    Dim labelCell As New TableCell()
                    ' Text items carry no label, so their label cell is empty.
                    labelCell.Text = item._label
                    labelRow.Cells.Add(labelCell)
                End If
                Dim valueCell As New TableCell()
                ' Edit fields are checked first, then plain web controls. Anything else, including
                ' text items whose control is Nothing, shows its stored text.
                If TypeOf item._control Is EditField Then
                    Dim field As EditField = CType(item._control, EditField)
                    If styleOnly Then
                        field.StyleControl(valueCell)
                    Else
                        field.ShowEditor(valueCell)
                    End If
                ElseIf TypeOf item._control Is WebControl Then
                    Dim itemControl As WebControl = CType(item._control, WebControl)
                    valueCell.Controls.Add(itemControl)
                Else
                    valueCell.Text = item._text
                End If
                valueRow.Cells.Add(valueCell)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each call appends a new group even if the current one is empty, so repeated calls render
    ''' empty nested tables.
    ''' </summary>
    Public Sub StartNewGroup()
        _currentGroup = New List(Of DetailItem)()
        _groups.Add(_currentGroup)
    End Sub

    Public Sub AddControlItem(ByVal label As String, ByVal field As EditField)
        If _currentGroup Is Nothing Then
            StartNewGroup()
        End If
        Dim item As New DetailItem()
        item._control = field
        item._label = label
        _currentGroup.Add(item)
    End Sub

    Public Sub AddWebControlItem(ByVal label As String, ByVal itemControl As WebControl)
        If _currentGroup Is Nothing Then
            StartNewGroup()
        End If
        Dim item As New DetailItem()
        item._control = itemControl
        item._label = label
        _currentGroup.Add(item)
    End Sub

    Public Sub AddTextItem(ByVal text As String)
        If _currentGroup Is Nothing Then
            StartNewGroup()
        End If
        Dim item As New DetailItem()
        item._control = Nothing
        item._text = text
        _currentGroup.Add(item)
    End Sub

    ''' <summary>
    ''' One entry in a group: a control, or plain text when the control is Nothing, plus an optional
    ''' label.
    ''' </summary>
    Private NotInheritable Class DetailItem
        Public _control As Object
        Public _label As String
        Public _text As String
    End Class

End Class
