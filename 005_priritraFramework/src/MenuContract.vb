''' <summary>
''' Provides a Menu along with its list of menu items.
''' </summary>
Friend NotInheritable Class MenuContract
	Inherits DataNode

	Protected _isLoaded As Boolean = True

	''' <summary>
	''' Create a Menu
	''' </summary>
	''' <param name="cb"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal cb As DbConnectionSettings)
		MyBase.New(cb)
		' A new menu starts as Added. Flagging the MenuItems name defers building the item list to
		' OnFlagProcessed.
		State = RecordState.Added
		FlagName(EntityList.QualifyListName("MenuItems"))
	End Sub

	''' <summary>
	''' Create a Menu
	''' </summary>
	''' <param name="cb"></param>
	''' <param name="dataReader"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal cb As DbConnectionSettings, ByVal dataReader As IDataReader)
		MyBase.New(cb)
		State = RecordState.Unchanged
		' Fields are loaded before flagging so menu_id is available when the item list is built.
		LoadFromReader(dataReader)
		FlagName(EntityList.QualifyListName("MenuItems"))
	End Sub

	Public Overrides Function GetKind() As String
		Return "Menu"
	End Function

	''' <summary>
	''' Add a new menu item list to this Menu
	''' </summary>
	''' <remarks></remarks>
	Protected Sub AddMenuItem()
		' menu_id must be present when the flag is processed; CInt throws if it is DBNull.
		Me.StoreMenuItems(New AppMenuItems(Me.Owner, EntityList.QualifyListName("MenuItems"), CInt(Me.GetRawValue("menu_id"))))
		' The list is loaded as soon as it is stored.
		GetMenuItems().Load()
	End Sub

	''' <summary>
	''' Access the current list of menu items
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetMenuItems() As AppMenuItems
		' Returns Nothing until AddMenuItem has run. Throws InvalidCastException if a different
		' type is stored under this name.
		Return DirectCast(Me.GetItemValue(EntityList.QualifyListName("MenuItems")), AppMenuItems)
	End Function

	''' <summary>
	''' Access the current list of menu items
	''' </summary>
	''' <param name="item"></param>
	''' <remarks></remarks>
	Public Sub StoreMenuItems(ByVal item As AppMenuItems)
		Me.SetItemValue(EntityList.QualifyListName("MenuItems"), item)
	End Sub

	Protected Overrides Function GetItemName() As String
		Return "app_menu"
	End Function

	Public Overrides Function GetSourceTag() As String
		Return Me.GetRawValue("menu_title").ToString
	End Function

	Public Overrides Function GetPathParts() As String()
		Dim ret(0) As String
		ret(0) = "menu_id"
		Return ret
	End Function

	Public Overrides Function GetPathSegments() As String()
		' An empty array, not Nothing.
		Dim ret(-1) As String
		Return ret
	End Function

	Public Overrides Sub OnFlagProcessed(ByVal fieldName As String)
		' Other flagged names are ignored.
		If fieldName <> EntityList.QualifyListName("MenuItems") Then Exit Sub
		' Unflagging first means a later processing pass does not build the list again.
		Me.UnflagName(EntityList.QualifyListName("MenuItems"))
		AddMenuItem()
	End Sub

End Class
