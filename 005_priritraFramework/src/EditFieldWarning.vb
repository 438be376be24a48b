' Renders a read-only warning in place of an editor, wrapped in an HTML-escaped span. The text is
' either the entity's default name or the decoded text of a given column. Posted form values are
' ignored, so this field never changes the entity.
Imports System.Web.UI.WebControls

Friend NotInheritable Class EditFieldWarning
    Inherits EditField

    Protected Position As Integer
    Private mblnUseDefaultName As Boolean

    Public Sub New(ByVal strTitle As String, ByVal entity As DataNode, ByVal context As SessionContext, ByVal screen As ScreenBase)
        ' Without a column name the field binds to the entity's virtual warning column and shows
        ' the default name.
        MyBase.New(strTitle, DataNode.QualifyVirtual(entity.GetName2(), "warning"), entity, False, context, screen)
        Me.mblnUseDefaultName = True
    End Sub

    Public Sub New(ByVal strTitle As String, ByVal strColumnName As String, ByVal entity As DataNode, ByVal context As SessionContext, ByVal screen As ScreenBase)
        MyBase.New(strTitle, strColumnName, entity, False, context, screen)
        Me.mblnUseDefaultName = False
    End Sub

    Public Overrides Sub ApplyStyle(ByVal ctrl As WebControl)
        Dim litWarning As New Literal()
        Dim strText As String
        If Me.mblnUseDefaultName Then
            strText = Me.Entity.GetDefaultName()
        ElseIf Me.Entity.HasValue(Me.ColumnName) Then
            strText = Me.Entity.GetDecodedString(Me.ColumnName)
        Else
            strText = ""
        End If
        ' Escaping keeps markup inside the message from being rendered as HTML.
        litWarning.Text = "<span class=""editfieldwarning"">" + TextProperty.EscapeHtml(strText) + "</span>"
        ctrl.Controls.Add(litWarning)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal ctrl As WebControl)
        Me.ApplyStyle(ctrl)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
    End Sub
End Class
