' Base for a named setting scoped to one application id and one user id, whose value is stored in
' app_user_setting rows. GetValue reads the matching row through UserSettingList and falls back to
' DefaultValue when there is no single row with a value. SaveValue runs LoadOrCreateSetting to
' update or create the row, then writes it through a DataPersister. DefaultValue, Kind and the
' numeric bounds are not set by the constructor, and ValidateNumber checks the bounds only when
' Kind is Numeric.
Partial Friend MustInherit Class ConfigurableSetting

    Protected DefaultValue As String
    ''' <summary>
    ''' A Nothing bound means no limit on that side.
    ''' </summary>
    Protected StepValue As System.Nullable(Of Decimal)
    Protected MinimumValue As System.Nullable(Of Decimal)
    Protected MaximumValue As System.Nullable(Of Decimal)
    ''' <summary>
    ''' DecimalPlaces only shapes how the bounds appear in messages; it does not restrict the value
    ''' being checked.
    ''' </summary>
    Protected DecimalPlaces As Integer = 0
    Protected Options As List(Of KeyValuePair(Of String, String))
    Protected Database As DbConnectionSettings
    Protected AppId As Integer
    Protected UserId As Integer
    Protected SettingCode As String
    Protected SettingDescription As String
    Public Kind As SettingKind

    Protected Sub New(ByVal dmd As DbConnectionSettings, ByVal app_id As Integer, ByVal usr_id As Integer, ByVal settings_code As String, ByVal settings_descr As String)
        Database = dmd
        AppId = app_id
        UserId = usr_id
        SettingCode = settings_code
        SettingDescription = settings_descr
    End Sub

    Public Function GetValue() As String
        ' Nothing covers both cases: no single matching row, and a row without setting_value.
        Dim setting_value As String = LoadStoredValue(Database, AppId, UserId, SettingCode)
        If setting_value Is Nothing Then
            Return DefaultValue
        End If
        Return setting_value
    End Function

    Public Sub SaveValue(ByVal setting_value As String)
        StoreValue(Database, AppId, UserId, SettingCode, setting_value)
    End Sub

    Public Function GetDefault() As String
        Return DefaultValue
    End Function

    Public Function ValidateNumber(ByVal setting_value As String, ByRef message As String) As Boolean
        Dim valid As Boolean = True
        Dim number As Decimal

        If Kind = SettingKind.Numeric Then
            ' Parsing follows the current culture. For a non-Numeric Kind the method returns True
            ' without looking at the value, and message is only written on failure.
            If Decimal.TryParse(setting_value, number) Then
                ' With both bounds the range is inclusive: a minimum of 1 and a maximum of 10
                ' accept 1 and 10 but reject 10.5.
                If MinimumValue.HasValue And MaximumValue.HasValue Then
                    If MinimumValue.Value > number Or MaximumValue.Value < number Then
                        message = "Value must be between " & MinimumValue.Value.ToString(GetNumberFormat()) & " and " & MaximumValue.Value.ToString(GetNumberFormat())
                        valid = False
                    End If
                ElseIf MinimumValue.HasValue Then
                    If MinimumValue.Value > number Then
                        message = "Value must not be less than " & MinimumValue.Value.ToString(GetNumberFormat())
                        valid = False
                    End If
                ElseIf MaximumValue.HasValue Then
                    If MaximumValue.Value < number Then
                        message = "Value must not be more than " & MaximumValue.Value.ToString(GetNumberFormat())
                        valid = False
                    End If
                End If
            Else
                message = "Must be a valid number"
                valid = False
            End If
        End If

        Return valid
    End Function

    Private Function GetNumberFormat() As String
        Return New NumericFormatField2("", 20, DecimalPlaces, False).GetFormat()
    End Function

    Protected Function LoadStoredValue(ByVal dmd As DbConnectionSettings, ByVal app_id As Integer, ByVal usr_id As Integer, ByVal settings_code As String) As String
        Dim xa_settings As UserSettingList
        Dim xu_setting As UserSettingRecord2

        ' The list always filters on app id and user id. The code filter has to be added before
        ' Load for it to apply.
        xa_settings = New UserSettingList(dmd, EntityList.QualifyListName("SettingValues"), app_id, usr_id)
        xa_settings.FilterBySettingCode(settings_code)
        xa_settings.Load()

        ' Zero rows and several rows both count as no stored value, so duplicate rows make
        ' GetValue return the default.
        If xa_settings.Count = 1 Then
            xu_setting = CType(xa_settings(0), UserSettingRecord2)
            If xu_setting.GetRecord().HasNamedValue("setting_value") Then
                ' The stored raw value is returned as its ToString text.
                Return xu_setting.GetRecord().GetRawValue("setting_value").ToString
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    Protected Sub StoreValue(ByVal dmd As DbConnectionSettings, ByVal app_id As Integer, ByVal usr_id As Integer, ByVal settings_code As String, ByVal setting_value As String)

        Dim persister As New DataPersister(dmd, True, usr_id)
        ' The record from LoadOrCreateSetting already carries the new value, so this step only
        ' queues it and saves it.
        persister.AddEntry(LoadOrCreateSetting(dmd, app_id, usr_id, settings_code, setting_value))
        persister.SaveChanges()

    End Sub

    ''' <summary>
    ''' Returns either the existing record or a new one, with setting_value overwritten in both
    ''' cases. Nothing is saved here; the caller must persist the record.
    ''' </summary>
    Public Shared Function LoadOrCreateSetting(ByVal dmd As DbConnectionSettings, ByVal app As Integer, ByVal usr As Integer, ByVal cod As String, ByVal val As String) As DataNode
        Dim s As UserSettingList = New UserSettingList(dmd, EntityList.QualifyListName("UserSettings"), app, usr)
        Dim u As DataFieldBase
        Dim x As DataNode
        s.FilterBySettingCode(cod)
        s.Load()

        ' With more than one match a new record is built rather than either existing one being
        ' updated.
        If s.Count = 1 Then
            u = CType(s(0), DataFieldBase)
            x = u.GetRecord()
        Else
            'there is no such setting in the database so create a new one
            x = New UserSettingRecord(dmd)
            x.SetValue("app_id", app)
            x.SetValue("user_id", usr)
            x.SetValue("setting_code", cod)
        End If

        x.SetValue("setting_value", val)
        Return x
    End Function

    Public Function GetSettingCode() As String
        Return SettingCode
    End Function

    Public Function GetSettingDescription() As String
        Return SettingDescription
    End Function

End Class
