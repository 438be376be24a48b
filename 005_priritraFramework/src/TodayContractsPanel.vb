' Screen that stacks three picklists, an ActionItem, a MyContractsScreen and a
' GroupContractsScreen, in one borderless table. Both constructors store the item kind and then
' build the list, so the order of _items is the display order. Rendering adds rows only for
' visible picklists, and postback events go to the picklist whose control id matches the target.
Imports System.Web.UI

Friend NotInheritable Class TodayContractsPanel
    Inherits ScreenBase

    ''' <summary>
    ''' Holds PicklistBase items only; both rendering and event routing cast each entry to
    ''' PicklistBase.
    ''' </summary>
    Protected _items As New Collection
    Protected _itemKind As UserRecord2

    Public Sub New(ByVal context As SessionContext, ByVal itemKind As UserRecord2)
        MyBase.New(context)
        _itemKind = itemKind
        CreateContent()
    End Sub

    Public Sub New(ByVal container As ScreenBase, ByVal context As SessionContext, ByVal itemKind As UserRecord2)
        MyBase.New(container, context)
        _itemKind = itemKind
        CreateContent()
    End Sub

    Private Sub CreateContent()
        AddContent(New ActionItem(Session, Me))
        AddContent(New MyContractsScreen(Session, Me))
        AddContent(New GroupContractsScreen(Session, Me))
    End Sub

    Private Sub AddContent(ByVal item As PicklistBase)
        _items.Add(item)
    End Sub

    ''' <summary>
    ''' Each visible picklist takes three rows: a title row whose tooltip is the text returned by
    ''' AddExtraControls, a row with one cell the picklist builds into, and a spacer row holding a
    ''' non-breaking space.
    ''' </summary>
    Protected Overrides Sub AddScreenContent(ByVal container As System.Web.UI.WebControls.WebControl)
        Dim groups As New Web.UI.WebControls.Table
        Dim breakRow As New WebControls.Unit(0)

        groups.BorderWidth = breakRow
        container.Controls.Add(groups)

        For Each groupItem As PicklistBase In _items

            If groupItem.IsVisible() Then
                Dim cellGroup As New WebControls.TableRow
                groups.Rows.Add(cellGroup)
                Dim cellTitle As New WebControls.TableCell
                cellTitle.Text = groupItem.GetEntityName()

                cellTitle.ToolTip = groupItem.AddExtraControls()
                cellGroup.Cells.Add(cellTitle)

                Dim rowObject As New WebControls.TableRow
                groups.Rows.Add(rowObject)
                Dim cellObject As New WebControls.TableCell
                rowObject.Cells.Add(cellObject)

                groupItem.BuildControl(cellObject)

                Dim cellBreak As New WebControls.TableRow
                groups.Rows.Add(cellBreak)
                Dim spacingCell As New WebControls.TableCell
                spacingCell.Text = "&nbsp;"
                cellBreak.Cells.Add(spacingCell)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Every picklist whose control id equals the target gets the event; with no match the event is
    ''' dropped.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal targetId As String, ByVal eventName As String, ByVal eventArgument As String)
        For Each groupItem As PicklistBase In _items
            If groupItem.GetControlId() = targetId Then
                groupItem.HandleRequest(request, response, targetId, eventName, eventArgument)
            End If
        Next
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "My Contracts Today"
    End Function

    Protected Overrides Function MakeControlNamed() As Boolean
        Return False
    End Function

    Protected Overrides Function ShowScreenCounter() As Boolean
        Return False
    End Function
End Class
