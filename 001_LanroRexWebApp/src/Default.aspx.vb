' Code-behind for the main page: the framework's ContractManagerPublic builds the page during
' PreInit into the supplied title, panel, script, HTML, division, style and submit-protection
' controls. The session is released through the same type during culture initialization, and the
' first load points the maincss link at the current skin's stylesheet.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI

Partial Public Class _Default
    Inherits System.Web.UI.Page

    Protected Overrides Sub InitializeCulture()
        priritra.Framework.ContractManager.ContractManagerPublic.ReleaseSession(Session)
        MyBase.InitializeCulture()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            maincss.Attributes.Add("href", GetCssPath)
        End If

    End Sub

    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

        priritra.Framework.ContractManager.ContractManagerPublic.RenderPage(titletag, Session, Page, Request, Response, Application, mainPanel, webappscripts, webappmischtml, webappmiscdivisions, webappcustomstyles, submitProtectContainer)

    End Sub

    Protected ReadOnly Property GetCssPath() As String
        Get
            ' For a skin named Blue this yields skins/Blue/Styles.css, a path relative to the
            ' page.
            Return "skins/" & priritra.Framework.WebAppManager.WebAppSkin.SkinName & "/Styles.css"
        End Get
    End Property

End Class
