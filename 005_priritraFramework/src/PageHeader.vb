''' <summary>
''' Holds the web controls that make up a page header and builds the page title text. The
''' constructor does not map its arguments by position: the top literal becomes Caption, the bottom
''' literal becomes Subtitle, the page-title literal becomes Action and the page-icon literal
''' becomes Help. The HtmlTitle arrives separately through SetTitleControl and must be set before
''' SetTitlePart or SetSubtitlePart, because each of these writes the title through UpdateTitle. A
''' part that is unset (Nothing) compares equal to "" in Visual Basic, so it counts as empty. For
''' example, "Sales" and "Orders" give "Sales - Orders", "Sales" alone gives "Sales", and two empty
''' parts give a fixed default application title.
''' </summary>
Friend NotInheritable Class PageHeader

    Protected _titleControl As System.Web.UI.HtmlControls.HtmlTitle
    Protected _headerContainer As System.Web.UI.WebControls.WebControl
    Protected _breadcrumbLiteral As System.Web.UI.WebControls.Literal
    Protected _subtitleLiteral As System.Web.UI.WebControls.Literal
    Protected _actionLiteral As System.Web.UI.WebControls.Literal
    Protected _helpLiteral As System.Web.UI.WebControls.Literal
    Protected _titlePart As String
    Protected _subtitlePart As String

    Public Sub New(ByVal a_objTitleControl As System.Web.UI.WebControls.WebControl, ByVal a_objLiteralTop As System.Web.UI.WebControls.Literal, ByVal a_objLiteralBottom As System.Web.UI.WebControls.Literal, ByVal a_objLiteralPageTitle As System.Web.UI.WebControls.Literal, ByVal a_objLiteralPageIcon As System.Web.UI.WebControls.Literal)

        _headerContainer = a_objTitleControl
        _breadcrumbLiteral = a_objLiteralTop
        _subtitleLiteral = a_objLiteralBottom
        _helpLiteral = a_objLiteralPageIcon
        _actionLiteral = a_objLiteralPageTitle

    End Sub

    Public Function Container() As System.Web.UI.WebControls.WebControl
        Return _headerContainer
    End Function

    Public Function Caption() As System.Web.UI.WebControls.Literal
        Return _breadcrumbLiteral
    End Function

    Public Function Action() As System.Web.UI.WebControls.Literal
        Return _actionLiteral
    End Function

    Public Function Help() As System.Web.UI.WebControls.Literal
        Return _helpLiteral
    End Function

    Public Function Subtitle() As System.Web.UI.WebControls.Literal
        Return _subtitleLiteral
    End Function

    Public Sub SetTitleControl(ByVal a_objHtmlTitle As System.Web.UI.HtmlControls.HtmlTitle)
        _titleControl = a_objHtmlTitle
    End Sub


    Public Sub SetTitlePart(ByVal a_strAppTitle As String)
        _titlePart = a_strAppTitle
        UpdateTitle()
    End Sub

    Public Sub SetSubtitlePart(ByVal a_strPageTitle As String)
        _subtitlePart = a_strPageTitle
        UpdateTitle()
    End Sub

    Private Sub UpdateTitle()
        ' Sets the title of the Application/Page

        If _subtitlePart <> "" And _titlePart <> "" Then
            _titleControl.Text = _titlePart & " - " & _subtitlePart
        Else
            If _titlePart <> "" Then
                _titleControl.Text = _titlePart
            ElseIf _subtitlePart <> "" Then
                _titleControl.Text = _subtitlePart
            Else
                _titleControl.Text = "priritra Web Application"
            End If
        End If

    End Sub

End Class
