' A Button shown as an action link that posts back through __doPostBack instead of submitting the
' form, since its onclick handler always returns false. Its ID joins a method name and a record
' ID, so the postback says which action was chosen and for which record. SetConfirmPrompt and
' Disable change the click behaviour after construction.
Imports System.Web.UI.WebControls


Friend NotInheritable Class ActionLink
    Inherits Button
    Public Sub New(ByVal strCaption As String, ByVal strToolTip As String, ByVal recordID As String)
        MyBase.New()
        SetButton("select", strCaption, strToolTip, recordID)
    End Sub

    Public Sub New(ByVal methodName As String, ByVal strCaption As String, ByVal strToolTip As String, ByVal recordID As String)
        MyBase.New()
        SetButton(methodName, strCaption, strToolTip, recordID)
    End Sub

    Public Sub SetConfirmPrompt(ByVal strMsg As String)
        ' Replaces the onclick script set in SetButton. If the user cancels the confirm box, no
        ' postback happens. The message is JavaScript-encoded so quotes in it cannot break the
        ' script.
        Attributes("onclick") = "if (confirm('" + System.Web.HttpUtility.JavaScriptStringEncode(strMsg) + "')) {__doPostBack('" + ID + "')}; return (false);"

    End Sub
    Private Sub SetButton(ByVal methodName As String, ByVal strCaption As String, ByVal strToolTip As String, ByVal recordID As String)


        CssClass = "actionbutton"
        Text = strCaption
        ToolTip = strToolTip
        ' For example, the first constructor with recordID "42" gives the ID "select_42", and that
        ' ID is the postback target.
        ID = methodName + "_" + recordID
        Attributes("onclick") = "__doPostBack('" + ID + "'); return (false);"
        EnableViewState = False


        UseSubmitBehavior = True

    End Sub

    Public Sub Disable()
        Attributes("disabled") = "True"
        CssClass = "actionbutton disabled"
        UseSubmitBehavior = False
    End Sub

End Class
