Namespace WebAppManager

    ''' <summary>
    ''' The web app's skin: the folder under skins/ that holds its style sheet and images, the
    ''' images it shows, and the sites its logos link to.
    ''' </summary>
    Public NotInheritable Class WebAppSkin

        Private Sub New()
        End Sub

        Public Shared Function SkinName() As String
            Return "Default"
        End Function

        ''' <summary>The product logo, in the skin's folder.</summary>
        Public Shared Function GetLogoImage() As String
            Return "logo.gif"
        End Function

        Public Shared Function GetProductHost() As String
            Return "www.product-site.example"
        End Function

        ''' <summary>
        ''' The company logo, in the skin's folder. This skin has none, so no company panel is shown.
        ''' </summary>
        Public Shared Function GetCompanyLogoImage() As String
            Return ""
        End Function

        Public Shared Function GetCompanyLogoText() As String
            Return "priritra"
        End Function

        Public Shared Function GetCompanyHost() As String
            Return "www.priritra.com"
        End Function

        ''' <summary>The company's site, as the reports' company link shows it.</summary>
        Public Shared Function getCompany() As String
            Return GetCompanyHost()
        End Function

    End Class

End Namespace
