''' <summary>
''' Represents one app_menu_item row, either loaded from a reader and marked Existing, or created
''' empty and marked NewRecord. GetActionType converts action_type_id to MenuItemKind and returns
''' invalid when the cast fails. GetActionRef returns empty text when reading action_ref fails with
''' a cast error. IsNavigationAction treats type code 1 as navigation. Records are identified by
''' menu_id together with menu_item_no and have no path segments.
''' </summary>
Friend NotInheritable Class MenuItemRecord
    Inherits DataNode

    Public Sub New(ByVal obj As DbConnectionSettings, ByVal aReader As IDataReader)
        MyBase.New(obj)
        Me.LoadFromReader(aReader)
        State = RecordState.Existing
    End Sub

    Public Sub New(ByVal obj As DbConnectionSettings)
        MyBase.New(obj)
        State = RecordState.NewRecord
    End Sub

    Public Overrides Function GetKind() As String
        Return "Menu Item"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "app_menu_item"
    End Function

    Public Function GetActionType() As MenuItemKind
        Try
            Return CType(CInt(Me.GetRawValue("action_type_id")), MenuItemKind)
        Catch ex As InvalidCastException
            Return MenuItemKind.invalid
        End Try
    End Function

    Public Function GetActionRef() As String
        Try
            Return Me.GetText("action_ref")
        Catch ex As InvalidCastException
            Return ""
        End Try
    End Function

    Public Function IsNavigationAction() As Boolean
        Return CInt(Me.GetRawValue("action_type_id")) = 1
    End Function

    Public Overrides Function GetSourceTag() As String
        Return Me.GetText("menu_item_descr")
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim parts(1) As String
        parts(0) = "menu_id"
        parts(1) = "menu_item_no"
        Return parts
    End Function

    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function

End Class
