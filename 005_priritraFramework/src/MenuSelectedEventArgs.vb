''' <summary>
''' Event data carrying the chosen menu item kind and an accompanying label string, both taken from
''' the only constructor.
''' </summary>
Friend NotInheritable Class MenuSelectedEventArgs
    Inherits EventArgs

    Public SelectedMenu As MenuItemKind = MenuItemKind.subMenu

    Public SelectedLabel As String

    Public Sub New(ByVal a_enuMenuType As MenuItemKind, ByVal a_strMenuExtra As String)
        SelectedMenu = a_enuMenuType
        SelectedLabel = a_strMenuExtra
    End Sub

End Class
