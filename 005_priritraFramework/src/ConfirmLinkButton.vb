''' <summary>
''' Link button that posts back using its own ID through __doPostBack.
''' </summary>
Friend NotInheritable Class ConfirmLinkButton
    Inherits System.Web.UI.WebControls.LinkButton


    Public Sub New(ByVal text As String, ByVal toolTip As String, ByVal key As String)
        MyBase.New()
        ' The default type is "select", so the ID becomes "select_" plus the key. IDs must be
        ' unique on the page.
        InitializeButton("select", text, toolTip, key)
    End Sub
    Public Sub New(ByVal buttonType As String, ByVal text As String, ByVal toolTip As String, ByVal key As String)
        MyBase.New()
        InitializeButton(buttonType, text, toolTip, key)
    End Sub
    ''' <summary>
    ''' Add javascript "onclick" attribute with confirm statement and __dopostback action.
    ''' </summary>
    ''' <param name="prompt">The prompt to be dispalyed within the javascript confirm() method</param>
    ''' <remarks></remarks>
    Public Sub SetConfirmMessage(ByVal prompt As String)
        ' Replaces the onclick set in InitializeButton, so the postback runs only after the user
        ' confirms. The prompt is encoded for the single-quoted script string.
        Me.Attributes.Add("onclick", "if (confirm('" & System.Web.HttpUtility.JavaScriptStringEncode(prompt) & "')) {__doPostBack('" & Me.ID & "')}; return (false);")
    End Sub

    ''' <summary>
    ''' Sets the style, text, tooltip, id and postback action of the button
    ''' </summary>
    ''' <param name="buttonType">Type of button e.g. submit or update</param>
    ''' <param name="text">The text to be shown on the button</param>
    ''' <param name="toolTip">A tooltip for the hover-over</param>
    ''' <param name="key">The linked entity key </param>
    ''' <remarks></remarks>
    Private Sub InitializeButton(ByVal buttonType As String, ByVal text As String, ByVal toolTip As String, ByVal key As String)
        Me.CssClass = "actionbutton"
        Me.Text = text
        Me.ToolTip = toolTip
        Me.ID = buttonType & "_" & key
        ' Returning false stops the link's own navigation, so only __doPostBack runs.
        Me.Attributes.Add("onclick", "__doPostBack('" & Me.ID & "'); return (false);")
        Me.EnableViewState = False

    End Sub
    Public Sub Disable()
        Me.Attributes.Add("disabled", "True")
    End Sub
End Class
