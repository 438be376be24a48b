' Collection of app_user_setting rows that creates UserSettingRecord items, either empty or from a
' reader.
Imports System.Data.OleDb

Friend NotInheritable Class UserSettingRecord2
    Inherits DataFieldBase

    Public Sub New(ByVal obj As DbConnectionSettings)
        MyBase.New(obj, "app_user_setting")
    End Sub

    Public Sub New(ByVal obj As DbConnectionSettings, ByVal aReader As OleDbDataReader)
        MyBase.New(obj, "app_user_setting", aReader)
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New UserSettingRecord(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal aReader As IDataReader) As DataNode
        Return New UserSettingRecord(Me.Connection, aReader)
    End Function

    ''' <summary>
    ''' Items are keyed by the hash-qualified setting_code column, so lookups go by setting code.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("app_user_setting", "setting_code")
    End Function

End Class
