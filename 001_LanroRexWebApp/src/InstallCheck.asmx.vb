' ASMX service with two probe methods: one multiplies two integers, and the other returns the
' licence service's answer about loading the "CEG3" configuration.
Imports System.Web.Services

<WebService(Namespace:="http://lanrorex.com/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.ComponentModel.ToolboxItem(False)> _
Public Class InstallCheck
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    Public Function IntMultiply(ByVal x As Integer, ByVal y As Integer) As Integer
        ' With VB's default integer checks, a product beyond Integer range, such as 65536 * 65536,
        ' throws OverflowException.
        Return x * y
    End Function

    <WebMethod()> _
    Public Function CanAccessConfig() As Boolean
        Return priritra.Framework.LicenceService.CanLoadConfigFile("CEG3")
    End Function
End Class
