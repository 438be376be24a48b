''' <summary>
''' Link button styled as a main-menu entry, captioned "Resume", with the fixed ID "resume_0".
''' </summary>
Friend NotInheritable Class ResumeButton
    Inherits System.Web.UI.WebControls.LinkButton


    Public Sub New()
        Me.CssClass = "mainmenubutton"
        Me.Text = "Resume"
        Me.ToolTip = "Resume using your application"
        Me.ID = "resume_0"
    End Sub
End Class
