' Class used to work with Customised Menus
Friend NotInheritable Class MenuItem2

    ' Record containing the menu item
    Protected _menuRecord As MenuItemRecord

    ' The set of items in this sub menu in the hierarchy
    Protected _children() As MenuItem2

    ' Expansion state of the item when it is manipulated
    Public Enum ExpansionState
        ''' <summary>
        ''' No member has the value 0. A root item never sets _expansionState, so it keeps 0 and
        ''' ToggleExpanded leaves it unchanged.
        ''' </summary>
        Hidden = 2
        Shown = 1
        padding = 3
    End Enum

    ' Current state
    Public _expansionState As ExpansionState

    ' Parent item, of this item, if it is a submenu
    Protected _parent As MenuItem2

    ' Is this item a submenu header?
    Protected _isRoot As Boolean

    ' Reference to the relevant connection
    Protected _context As DbConnectionSettings

    ' Reference to the menu caption
    Protected _caption As String

    ' Constructor for a top level menu
    Public Sub New(ByVal caption As String, ByVal context As DbConnectionSettings)

        ' Root items have no _menuRecord. The accessors that read it, such as GetActionRef,
        ' GetMenuKey and GetDescription, apply only to submenu items.
        _isRoot = True
        _context = context
        _caption = caption

    End Sub

    ' Constructor for a submenu
    Public Sub New(ByVal record As MenuItemRecord)

        Me._isRoot = False
        Me._menuRecord = record
        Me._expansionState = ExpansionState.Shown
        Me._context = Me._menuRecord.Owner
        ' GetChildren converts the caption with CInt as the menu id, so a submenu's action_ref
        ' must be numeric.
        Me._caption = record.GetActionRef()
    End Sub

    ' Construct for a submenu that is not top level
    Public Sub New(ByVal record As MenuItemRecord, ByVal parent As MenuItem2)

        Me._isRoot = False
        Me._menuRecord = record
        Me._expansionState = ExpansionState.Shown
        Me._parent = parent
        Me._context = Me._menuRecord.Owner
        Me._caption = record.GetActionRef()
    End Sub

    ' Return the type of this item
    Public Function GetActionType() As MenuItemKind
        Try
            If Me._isRoot = True Then

                GetActionType = MenuItemKind.subMenu
            Else

                ' A non-numeric action_type_id makes CInt throw InvalidCastException, which
                ' returns invalid.
                GetActionType = CType(CInt(Me._menuRecord.GetRawValue("action_type_id")), MenuItemKind)

            End If
        Catch ex As InvalidCastException

            GetActionType = MenuItemKind.invalid

        End Try
    End Function

    ' Return the target of the menu item
    Public Function GetActionRef() As String
        Try
            GetActionRef = _menuRecord.GetText("action_ref")
        Catch ex As InvalidCastException
            GetActionRef = ""
        End Try
    End Function

    ' Is this item a standard action
    Public Function IsStandardAction() As Boolean

        IsStandardAction = CInt(Me._menuRecord.GetRawValue("action_type_id")) = 1

    End Function

    ' Return descriptive reference for the item
    Public Function GetMenuKey() As String
        ' For example, menu_id "12" and menu_item_no "3" give "12i3".
        GetMenuKey = _menuRecord.GetText("menu_id") & _
        "i" & _menuRecord.GetText("menu_item_no")
    End Function

    ' Return the descriptive text of the menu item
    Public Function GetDescription() As String
        GetDescription = _menuRecord.GetRawValue("menu_item_descr").ToString

    End Function

    ' Return the set of menu items in a submenu
    Public Function GetChildren() As MenuItem2()

        ' Children are loaded once and cached. Later database changes are not picked up by this
        ' item.
        If Me._children Is Nothing Then

            If Me.GetActionType = MenuItemKind.subMenu Then

                ' Get the items in this sub menu

                Dim dami As New AppMenuItems(Me._context, EntityList.QualifyListName("MenuItems"), CInt(Me._caption))

                dami.Load()

                Dim dpc As AppMenuItem
                Dim lMenus As New ArrayList(dami.Count)

                Dim nchild As MenuItem2

                ' Build the set of menu items in this sub menu
                For Each dpc In dami
                    nchild = New MenuItem2(CType(dpc.GetRecord(), MenuItemRecord), Me)
                    ' Loading stops at the first returnToPrevious item, which is left out along
                    ' with every item after it.
                    If nchild.GetActionType = MenuItemKind.returnToPrevious Then Exit For
                    lMenus.Add(nchild)
                Next

                Me._children = CType(lMenus.ToArray(GetType(MenuItem2)), MenuItem2())

            Else

                ' Non-submenu items cache an empty array, so the database is never queried for
                ' them.
                Me._children = New MenuItem2(-1) {}

            End If

        End If
        GetChildren = Me._children

    End Function

    ' Return the security Namespace for the item
    Public Function GetLockNamespace() As String
        GetLockNamespace = Me._menuRecord.GetText("lock_ns")

    End Function

    ' Change the state of this item
    Public Sub ToggleExpanded()
        Select Case Me._expansionState
            Case ExpansionState.Shown

                ' Hidden siblings are shown before this item is hidden. At most one child of a
                ' parent is Hidden at any time.
                If Not (Me._parent Is Nothing) Then

                    ' Show all the hidden menus in this submenu
                    Dim mitem As MenuItem2
                    For Each mitem In Me._parent.GetChildren
                        If mitem._expansionState = ExpansionState.Hidden Then mitem._expansionState = ExpansionState.Shown
                    Next
                End If

                Me._expansionState = ExpansionState.Hidden

            Case ExpansionState.Hidden

                Me._expansionState = ExpansionState.Shown

        End Select
    End Sub

    Public Function GetRecord() As MenuItemRecord
        GetRecord = _menuRecord

    End Function

End Class
