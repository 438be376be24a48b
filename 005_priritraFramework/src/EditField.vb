' Serves as the abstract base for one labelled edit field on a web screen, bound to a column of a
' DataNode. Subclasses supply three steps: rendering the editor, styling a control and reading the
' posted value. The public wrappers route to these steps, some directly and some through
' overridable hooks. The base also builds control ids of the form edit_<name>[_suffix], flattens
' nested child fields, emits hover script and label markup, matches query parameters against its
' column and collects client attributes.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Friend MustInherit Class EditField
    Implements IEditFieldHost

    ''' <summary>
    ''' These are shared CSS class names written into generated spans. Because they are public,
    ''' non-readonly shared fields, assigning one changes it for every field.
    ''' </summary>
    Public Shared TitleKey As String = "editfieldtitle"
    Public Shared ValueKey As String = "editfieldvalue"
    Public Shared NotAllowedValueKey As String = "editnotallowedfieldvalue"

    Public Label As String
    Public ColumnName As String
    Public Formatter As FieldFormatter
    Public Entity As DataNode
    Public IsEditable As Boolean = True
    Public IsVisible As Boolean = True
    Public Context As SessionContext
    Public Scripts As ScreenBase
    Protected IsActive As Boolean = True
    ''' <summary>
    ''' Ids get a suffix only when this is non-empty, which keeps ids apart when two fields share
    ''' one column.
    ''' </summary>
    Protected IdSuffix As String = ""

    Private m_ClientAttributes As New List(Of ClientAttribute)

    'Width of the whole field including the header.
    Private _width As Unit? = New Unit(400, UnitType.Pixel)

    Protected MustOverride Sub RenderEditor(ByVal p0 As WebControl)
    Public MustOverride Sub ApplyStyle(ByVal p0 As WebControl)
    Public MustOverride Sub LoadPostedValue(ByVal p0 As HttpRequest)

    Public Sub New(ByVal aLabel As String, ByVal aColumnName As String, ByVal aEntity As DataNode,
                   ByVal aIsEditable As Boolean, ByVal aContext As SessionContext, ByVal aScripts As ScreenBase)
        Label = aLabel
        ColumnName = aColumnName
        Entity = aEntity
        IsEditable = aIsEditable
        Context = aContext
        Scripts = aScripts
    End Sub

#Region " Width functions "

    ''' <summary>
    '''   The width of the field
    ''' </summary>
    Public Function GetWidth() As Unit
        ' After ResetWidth, this returns a fresh 400 pixel Unit, so the reported width matches the
        ' initial one.
        If Not _width.HasValue Then
            Return New Unit(400, UnitType.Pixel)
        End If
        Return _width.Value
    End Function

    ''' <summary>
    '''   The width of the field
    ''' </summary>
    Public Sub SetWidth(ByVal aWidth As Unit)
        _width = aWidth
    End Sub

    Public Function IsWidthUnset() As Boolean
        Return Not _width.HasValue
    End Function

    Public Sub ResetWidth()
        _width = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' RenderEditorControl, ShowEditor and OnRenderEditor each call RenderEditor directly, so
    ''' overriding OnRenderEditor changes neither of the other two.
    ''' </summary>
    Public Sub RenderEditorControl(ByVal aControl As WebControl)
        RenderEditor(aControl)
    End Sub

    Protected Overridable Sub OnRenderEditor(ByVal aControl As WebControl)
        RenderEditor(aControl)
    End Sub

    Public Sub ShowEditor(ByVal aControl As WebControl)
        RenderEditor(aControl)
    End Sub

    ''' <summary>
    ''' DecorateControl, AttachControl and BindControl pass through overridable hooks that default
    ''' to ApplyStyle. StyleControl calls ApplyStyle directly and skips any such override.
    ''' </summary>
    Public Sub DecorateControl(ByVal aControl As WebControl)
        OnDecorateControl(aControl)
    End Sub

    Protected Overridable Sub OnDecorateControl(ByVal aControl As WebControl)
        ApplyStyle(aControl)
    End Sub

    Public Sub AttachControl(ByVal aControl As WebControl)
        OnAttachControl(aControl)
    End Sub

    Protected Overridable Sub OnAttachControl(ByVal aControl As WebControl)
        ApplyStyle(aControl)
    End Sub

    Public Sub StyleControl(ByVal aControl As WebControl)
        ApplyStyle(aControl)
    End Sub

    Public Sub BindControl(ByVal aControl As WebControl, ByVal aEntity As DataNode)
        OnBindControl(aControl, aEntity)
    End Sub

    ''' <summary>
    ''' The default ignores aEntity and only styles the control.
    ''' </summary>
    Public Overridable Sub OnBindControl(ByVal aControl As WebControl, ByVal aEntity As DataNode)
        ApplyStyle(aControl)
    End Sub

    Public Overridable Sub AddLabelControl(ByVal aControl As WebControl)
        Dim lbl As New Literal()
        ' Wraps GetLabel() in a span with class TitleKey and a nobr element, so an overridden
        ' GetLabel changes the text shown here.
        lbl.Text = "<span class=" & TitleKey & "><nobr>" & GetLabel() & "</nobr></span>"
        aControl.Controls.Add(lbl)
    End Sub

    Public Function GetActive() As Boolean
        Return IsActive
    End Function

    Public Sub SetActive(ByVal aActive As Boolean)
        IsActive = aActive
    End Sub

    Public Overridable Function GetLabel() As String
        Return Label
    End Function

    Public Sub SetWidthValue(ByVal aWidth As Unit)
        SetWidth(aWidth)
    End Sub

    ''' <summary>
    ''' IdSuffix must not be Nothing, since its Length is read. For example, name "status" with
    ''' suffix "2" gives "edit_status_2", and an empty suffix gives "edit_status".
    ''' </summary>
    Protected Sub AssignControlId(ByVal aControl As WebControl, ByVal name As String)
        aControl.ID = "edit_" & name

        If IdSuffix.Length > 0 Then
            aControl.ID = aControl.ID & "_" & IdSuffix
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as AssignControlId, but uses ColumnName and returns the id instead
    ''' of assigning it.
    ''' </summary>
    Protected Function BuildControlId() As String
        Dim result As String = "edit_" & ColumnName

        If IdSuffix.Length > 0 Then
            result = result & "_" & IdSuffix
        End If

        Return result
    End Function

    ''' <summary>
    ''' Yields the same id as AssignControlId for the same name and suffix.
    ''' </summary>
    Protected Sub AssignUniqueId(ByVal aControl As WebControl, ByVal name As String)
        aControl.ID = "edit_" & name

        If IdSuffix.Length > 0 Then
            aControl.ID = aControl.ID & "_" & IdSuffix
        End If
    End Sub

    Protected Function CreateNotAllowedLiteral(ByVal label As String) As Literal
        Dim lbl As New Literal()
        lbl.Text = "<span class=" & NotAllowedValueKey & "><nobr>" & label & "</nobr></span>"
        Return lbl
    End Function

    Public Sub SetIdSuffix(ByVal aSuffix As String)
        IdSuffix = aSuffix
    End Sub

    ''' <summary>
    ''' Collects descendants depth-first, parent before its children, and leaves out this field
    ''' itself. With no children it returns an empty Collection, not Nothing. Children A (holding
    ''' A1) and B give A, A1, B.
    ''' </summary>
    Public Function GetAllFields() As Collection
        Dim allFields As New Collection()
        Dim childFields As Collection = GetChildFields()

        If childFields IsNot Nothing Then
            For Each childField As EditField In childFields
                AddFieldToField(allFields, childField)
            Next
        End If

        Return allFields
    End Function

    ''' <summary>
    ''' The recursion keeps no visited set, so the child tree has to be acyclic.
    ''' </summary>
    Private Sub AddFieldToField(ByVal newFields As Collection, ByVal childField As EditField)
        newFields.Add(childField)

        'Add children of each child also
        Dim children As Collection = childField.GetChildFields()
        If children IsNot Nothing Then
            For Each child As EditField In children
                AddFieldToField(newFields, child)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returning Nothing here is read by GetAllFields and AddFieldToField as having no children.
    ''' </summary>
    Protected Overridable Function GetChildFields() As Collection
        Return Nothing
    End Function

    Public Sub SetEntity(ByVal aEntity As DataNode)
        Entity = aEntity
    End Sub

    ''' <summary>
    ''' These default to no-ops. Subclasses override them to add script to the screen.
    ''' </summary>
    Public Overridable Sub PrepareScripts(ByVal screen As ScreenBase)
    End Sub

    Public Overridable Sub RegisterClientScripts(ByVal screen As ScreenBase)
    End Sub

    Public Overridable Sub RegisterStartupScripts(ByVal screen As ScreenBase)
    End Sub

    Protected Function GetMouseHandlers() As String
        ' The attribute string calls the four functions that RegisterHoverScript defines, so both
        ' are needed for the handlers to resolve in the browser.
        Return "onMouseOver=""efOver(this);"" onMouseOut=""efOut(this);"" onMouseDown=""efDown(this);"" onMouseUp=""efUp(this);"""
    End Function

    Protected Sub RegisterHoverScript(ByVal jsc As ScreenBase)
        Dim script As New StringBuilder(500)
        script.Append(vbCrLf)
        script.Append("function efOver(myField) {" & vbCrLf)
        script.Append("  if (myField.style) myField.style.borderStyle = ""outset"";" & vbCrLf)
        script.Append("}" & vbCrLf)
        script.Append("function efOut(myField) {" & vbCrLf)
        script.Append("  if (myField.style) myField.style.borderStyle = """";" & vbCrLf)
        script.Append("}" & vbCrLf)
        script.Append("function efDown(myField) {" & vbCrLf)
        script.Append("  if (myField.style) myField.style.borderStyle = ""inset"";" & vbCrLf)
        script.Append("}" & vbCrLf)
        script.Append("function efUp(myField) {" & vbCrLf)
        script.Append("  if (myField.style) myField.style.borderStyle = ""outset"";" & vbCrLf)
        script.Append("}" & vbCrLf)
        script.Append(vbCrLf)
        ' The emitted functions set the border to outset on hover and mouse-up and to inset on
        ' mouse-down, and clear it on mouse-out.
        jsc.AddInlineScript("ClickableEditFieldMovement", script.ToString())
    End Sub

    Public Function MatchesDefinition(ByVal parameters As QueryParameters) As Boolean Implements IEditFieldHost.MatchesDefinition
        Return OnMatchesDefinition(parameters)
    End Function

    Protected Overridable Function OnMatchesDefinition(ByVal parameters As QueryParameters) As Boolean
        ' The result is True only for Filter equal to ColumnType.None and Label equal to
        ' ColumnName. VB's And evaluates both comparisons. For example, Filter None with Label
        ' "status" on column "status" gives True.
        Return parameters.Filter = ColumnType.None And parameters.Label = ColumnName
    End Function

    Public Sub AddClientAttribute(ByVal name As String, ByVal value As String)
        ' Recreates the list if it is Nothing. Duplicate names are kept and appended in call
        ' order.
        If m_ClientAttributes Is Nothing Then
            m_ClientAttributes = New List(Of ClientAttribute)
        End If

        Dim attribute As New ClientAttribute()
        attribute.Name = name
        attribute.Value = value
        m_ClientAttributes.Add(attribute)
    End Sub

    Public Function GetClientAttributes() As ClientAttribute()
        ' ClientAttribute is a structure, so the returned array holds value copies, and editing it
        ' leaves the stored list unchanged.
        Return m_ClientAttributes.ToArray()
    End Function

    Public Structure ClientAttribute
        Public Name As String
        Public Value As String
    End Structure

End Class

''' <summary>
''' Something a message (QueryParameters) can belong to: ItemCollection.Filter keeps the messages it
''' matches.
''' </summary>
Friend Interface IEditFieldHost
    ''' <summary>
    ''' EditField answers this through OnMatchesDefinition, which subclasses can override.
    ''' </summary>
    Function MatchesDefinition(ByVal parameters As QueryParameters) As Boolean
End Interface

''' <summary>
''' Type of EditField.Formatter, which nothing sets or reads.
''' </summary>
Friend Class FieldFormatter
End Class
