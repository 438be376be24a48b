''' <summary>
''' A screen with no content, no event handling and an empty title whose working part is
''' MarkInactive. MarkInactive denies access through DenyAccess2, which calls DenyAccess. It then
''' records a fixed inactive-user note in AccessDeniedDetail and hides the main menu, so the denial
''' is already in force before the detail and menu flag are set.
''' </summary>
Friend NotInheritable Class InactiveUserScreen
    Inherits ScreenBase

    Public Sub New(ByVal a_objPortal As SessionContext)
        MyBase.New(a_objPortal)
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal a_objTitleControl As System.Web.UI.WebControls.WebControl)
        Return
    End Sub

    Protected Overrides Sub ProcessEvent(ByVal a_objRequest As System.Web.HttpRequest, ByVal a_objResponse As System.Web.HttpResponse, ByVal a_strAccessMethod As String, ByVal a_strAttributes As String, ByVal a_strAppPath As String)
        Return
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return ""
    End Function

    Public Sub DenyAccess2()
        DenyAccess()
    End Sub


    Public Sub MarkInactive()
        DenyAccess2()
        AccessDeniedDetail = "; User is inactive;"
        ShowMainMenu = False
    End Sub

End Class
