''' <summary>
''' Web Site page shown while IIS is not installed: the site can be chosen only after the IIS Web
''' Server step.
''' </summary>
Public Class TaskWebsiteCtl_NoIIS

End Class
