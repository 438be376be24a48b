' Report page whose title is the string returned by ContractManagerPublic.RenderReport on every
' load, after the session is released through that type during culture initialization.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI

Partial Public Class Report
    Inherits System.Web.UI.Page

    Protected Overrides Sub InitializeCulture()
        priritra.Framework.ContractManager.ContractManagerPublic.ReleaseSession(Session)
        MyBase.InitializeCulture()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Title = priritra.Framework.ContractManager.ContractManagerPublic.RenderReport(Session, Request, Response)

    End Sub

End Class
