''' <summary>
''' Makes styled buttons that post back under an ID built from a command code and a reference,
''' optionally asking for confirmation first. WebAppAction and WebAppActionList carry the same
''' details for building such buttons. Toggling Enabled also toggles a "disabled" CSS class.
''' </summary>
Friend Class ScreenFunctionButton
    Inherits System.Web.UI.WebControls.Button

    Public Sub New(ByVal strName As String, ByVal strTooltip As String, ByVal strCode As String, ByVal strRef As String)
        MyBase.New()
        DoConstruct(strName, strTooltip, strCode, strRef, "")
    End Sub

    Public Sub New(ByVal strName As String, ByVal strTooltip As String, ByVal strCode As String, ByVal strRef As String, ByVal strConfirmationText As String)
        MyBase.New()
        DoConstruct(strName, strTooltip, strCode, strRef, strConfirmationText)
    End Sub

    Public Sub New(ByVal was As priritra.Framework.WebAppAction)
        MyBase.New()
        DoConstruct(was.ActionName, was.ActionTooltip, was.ActionCode, was.ActionRef, was.ActionConfirmationText)
    End Sub

    Private Sub DoConstruct(ByVal strName As String, ByVal strTooltip As String, ByVal strCode As String, ByVal strRef As String, ByVal strConfirmation As String)
        Me.CssClass = "screenfunctionbutton"
        Me.Text = strName
        Me.ToolTip = strTooltip
        ' The postback target is the code and reference joined by "_", so code "save" with
        ' reference "12" gives "save_12".
        Me.ID = strCode + "_" + strRef
        If strConfirmation = "" Then
            ' The click posts back with the button's own ID and returns false, so the browser does
            ' not also submit the form by itself.
            Me.Attributes.Add("onclick", "__doPostBack('" + Me.ID + "'); return (false);")
        Else
            ' The confirmation text is JavaScript-encoded so quotes in it do not end the script
            ' string; cancelling returns false and posts nothing.
            Me.Attributes.Add("onclick", "if (confirm('" + System.Web.HttpUtility.JavaScriptStringEncode(strConfirmation) + "')) {__doPostBack('" + Me.ID + "'); return (false);} else {return false;}")
        End If
        Me.UseSubmitBehavior = True
    End Sub

    Public Overrides Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
            ' Setting Enabled resets the whole CssClass, replacing any class assigned elsewhere.
            If value = True Then
                Me.CssClass = "screenfunctionbutton"
            Else
                Me.CssClass = "screenfunctionbutton disabled"
            End If
        End Set
    End Property
End Class

''' <summary>
''' An extra button of an edit screen (EditScreen.GetExtraActions): caption, tooltip, the command and
''' reference it posts, and a confirmation text ("" asks nothing).
''' </summary>
Friend Class WebAppAction
    Public ActionName As String
    Public ActionTooltip As String
    Public ActionCode As String
    Public ActionRef As String
    Public ActionConfirmationText As String = ""

    Public Sub New(ByVal strName As String, ByVal strTooltip As String, ByVal strCode As String, ByVal strRef As String)
        ActionName = strName
        ActionTooltip = strTooltip
        ActionCode = strCode
        ActionRef = strRef
    End Sub
End Class

Friend Class WebAppActionList
    Inherits System.Collections.Generic.List(Of WebAppAction)

    ''' <summary>
    ''' Shortcut that wraps the four values in a WebAppAction, leaving its confirmation text at the
    ''' default.
    ''' </summary>
    Public Overloads Sub Add(ByVal strName As String, ByVal strTooltip As String, ByVal strCode As String, ByVal strRef As String)
        Add(New WebAppAction(strName, strTooltip, strCode, strRef))
    End Sub
End Class
