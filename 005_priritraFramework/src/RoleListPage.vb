' An edit screen listing every role type in a priority list ordered by escalation_order, where the
' user sets the default notification order for reminders. GetRoleTypes loads the role types once
' and caches them on the record, so the list control and ExecuteLoad share the same repository.
' ExecuteLoad saves that repository through the persister. Deleting and reports are switched off.
Imports System.Web

Friend NotInheritable Class RoleListPage
    Inherits EditScreen

    Protected _roleTypes As EntityList

    Public Sub New(ByVal record As DataNode, ByVal session As SessionContext, ByVal parentScreen As ScreenBase, ByVal mode As ScreenMode)
        MyBase.New(record, session, parentScreen, mode)
    End Sub

    ''' <summary>
    ''' Detail actions posted to this screen are ignored.
    ''' </summary>
    Protected Overrides Sub ProcessDetailAction(ByVal request As HttpRequest, ByVal action As String, ByVal key As String, ByVal value As String)
    End Sub

    Public Overrides Sub InitializeScreen()
        Dim label As String = ""
        Dim listName As String = EntityList.QualifyListName("AllRoleTypes")
        Dim roleDefinition As ObjectDefinition = Record
        Dim roleTypes As RoleTypeRepository = GetRoleTypes()
        Dim orderColumn As String = DataNode.QualifyWithHash("cm_role_type", "escalation_order")
        Dim priorityList As New PriorityListControl(label, listName, roleDefinition, roleTypes, orderColumn, True, Session, Me)
        priorityList.ControlId = "Roles"
        AddField(priorityList)
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Choose the default notification order for reminders"
    End Function

    ''' <summary>
    ''' A list already stored on the record is reused, otherwise it is loaded from the current
    ''' connection and stored. Either way it is cast to RoleTypeRepository, so any list stored under
    ''' that name must be of that type.
    ''' </summary>
    Protected Function GetRoleTypes() As RoleTypeRepository
        If Record.HasValue(EntityList.QualifyListName("AllRoleTypes")) Then
            _roleTypes = CType(Record.GetItemValue(EntityList.QualifyListName("AllRoleTypes")), EntityList)
        Else
            _roleTypes = New RoleTypeRepository(Session.GetCurrentConnection(), EntityList.QualifyListName("AllRoleTypes"))
            _roleTypes.Load()
            Record.SetItemValue(EntityList.QualifyListName("AllRoleTypes"), _roleTypes)
        End If
        Return CType(_roleTypes, RoleTypeRepository)
    End Function

    ''' <summary>
    ''' Loading on this screen saves the cached role types, which is how a changed order is written
    ''' back.
    ''' </summary>
    Protected Overrides Sub ExecuteLoad(ByVal persister As DataPersister, ByVal reload As Boolean)
        persister.SaveAll(GetRoleTypes(), False)
    End Sub

    Public Overrides Function IsDeleteAllowed() As Boolean
        Return False
    End Function

    Public Overrides Function HasReports() As Boolean
        Return False
    End Function

End Class
