' List of app_user_setting rows for one application id and one user id, loaded as
' UserSettingRecord2 entries. The constructor fixes the app and user conditions, and
' FilterBySettingCode can add a code condition before the list is loaded. The two ids are kept so
' that CreateInstance can build a new list with the same scope.
Imports System.Data.OleDb

Friend NotInheritable Class UserSettingList
    Inherits EntityList

    Private usr_set_id As Integer
    Private app_set_id As Integer

    Public Sub New(ByVal dmd As DbConnectionSettings, ByVal criterion As String, ByVal app_id As Integer, ByVal user_id As Integer)
        MyBase.New(dmd, criterion, "app_user_setting")
        app_set_id = app_id
        usr_set_id = user_id

        _queryBuilder.AddCondition("app_id", CompareOperator.Equals, New XmlFieldValue("dummy", app_id))
        _queryBuilder.AddCondition("user_id", CompareOperator.Equals, New XmlFieldValue("dummy", user_id))
    End Sub

    Public Sub FilterBySettingCode(ByVal setting_code As String)
        ' This condition takes effect only if it is added before Load.
        _queryBuilder.AddCondition("setting_code", CompareOperator.Equals, New TextProperty("dummy", setting_code))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New UserSettingRecord2(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal dr As IDataReader) As DataFieldBase
        Return New UserSettingRecord2(_database, CType(dr, OleDbDataReader))
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        ' Entries are keyed by setting_code within app_user_setting.
        Return DataNode.QualifyWithHash("app_user_setting", "setting_code")
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The new list repeats the app and user conditions but not any setting-code filter added
        ' afterwards.
        Return New UserSettingList(_database, _xmlNamespace, app_set_id, usr_set_id)
    End Function
End Class
