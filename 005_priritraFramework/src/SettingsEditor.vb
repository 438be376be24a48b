Imports System.Web.UI.WebControls

Friend Class SettingsEditor
    Inherits ScreenBase

    ''' <summary>
    ''' Validation messages keyed by setting key name; recreated at the start of each ProcessEvent
    ''' so AddScreenContent shows only errors from the current request.
    ''' </summary>
    Private mdicErrors As Dictionary(Of String, String)
    Private monColHeaders As ConfigurableSetting()
    Private msTableName As String
    Private moDatabase As DbConnectionSettings
    Private moSettingsDataObject As DataNode
    Protected _showFooter As Boolean = True
    ''' <summary>
    ''' Editors keyed by setting code, created lazily during rendering and reused afterwards, so
    ''' SaveCurrentValues can load posted values into the editors rendered on the previous request.
    ''' </summary>
    Private moControls As New Dictionary(Of String, EditField)

    Public Sub New(ByVal a_settings() As ConfigurableSetting, ByVal tableName As String, ByVal db As DbConnectionSettings, ByVal p_session As SessionContext, ByVal pa As ScreenBase)
        MyBase.New(pa, p_session)
        monColHeaders = a_settings
        msTableName = tableName
        moSettingsDataObject = New ObjectDefinition(db, "none")
        ' The second button row below the settings appears only when there are more than five
        ' settings.
        _showFooter = a_settings.Count() > 5
        mdicErrors = New Dictionary(Of String, String)
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return msTableName
    End Function

    ''' <summary>
    ''' "update" loads posted values and validates every setting; only if all pass are they saved
    ''' and the screen left, otherwise it stays and renders the collected errors. "restoredefaults"
    ''' changes in-memory values only, with nothing saved until a later update. Unknown commands
    ''' still capture posted values so edits survive the round trip.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal p_request As System.Web.HttpRequest, ByVal p_response As System.Web.HttpResponse, ByVal p_sCommand As String, ByVal p_sSaveMode As String, ByVal p_sPopupId As String)
        mdicErrors = New Dictionary(Of String, String)
        Select Case p_sCommand
            Case "autopostback"
                Me.SaveCurrentValues(p_request)
            Case "return", "cancel"
                NavigateBack()
            Case "update"
                SaveCurrentValues(p_request)
                If ValidateScreen() Then
                    SaveScreen()
                    NavigateBack()
                End If
            Case "restoredefaults"
                RestoreDefaults()
            Case Else
                SaveCurrentValues(p_request)
        End Select
    End Sub

    ''' <summary>
    ''' Checks every setting instead of stopping at the first failure, so all error messages are
    ''' collected for one render.
    ''' </summary>
    Private Function ValidateScreen() As Boolean

        Dim p_oSetting As ConfigurableSetting
        Dim fValidAll As Boolean = True
        For Each p_oSetting In monColHeaders
            If Not ValidateSetting(p_oSetting) Then
                fValidAll = False
            End If
        Next
        Return fValidAll

    End Function

    ''' <summary>
    ''' Validates the current in-memory value, read as an empty string when absent; the second
    ''' argument passed to ValidateNumber is what is stored as this setting's error text when
    ''' validation fails.
    ''' </summary>
    Private Function ValidateSetting(ByVal a_setting As ConfigurableSetting) As Boolean
        Dim p_sString As String = ""
        If a_setting.ValidateNumber(moSettingsDataObject.GetStringOrEmpty(GetSettingKeyName(a_setting)), p_sString) Then
            Return True
        End If
        mdicErrors(GetSettingKeyName(a_setting)) = p_sString
        Return False
    End Function

    ''' <summary>
    ''' Persists each setting's in-memory value through SaveValue, an absent value being saved as an
    ''' empty string; reached only after ValidateScreen passes.
    ''' </summary>
    Private Sub SaveScreen()
        Dim p_oSetting As ConfigurableSetting

        For Each p_oSetting In monColHeaders
            p_oSetting.SaveValue(moSettingsDataObject.GetStringOrEmpty(GetSettingKeyName(p_oSetting)).ToString)
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the in-memory values with each setting's default; the stored settings change only
    ''' when the user then saves.
    ''' </summary>
    Private Sub RestoreDefaults()
        Dim p_oSetting As ConfigurableSetting
        For Each p_oSetting In monColHeaders
            moSettingsDataObject.SetItemValue(GetSettingKeyName(p_oSetting), p_oSetting.GetDefault())
        Next
    End Sub

    ''' <summary>
    ''' Only editors already created by a previous render are in moControls; read-only ones are
    ''' skipped so their values are not replaced from the request.
    ''' </summary>
    Private Sub SaveCurrentValues(ByVal p_request As System.Web.HttpRequest)

        For Each p_oControl As EditField In moControls.Values
            If p_oControl.IsEditable Then
                p_oControl.LoadPostedValue(p_request)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Lays out a table with a top button row, then a label and editor row per setting, each
    ''' followed by a message row when it has an error, and a bottom button row only when
    ''' _showFooter is set.
    ''' </summary>
    Protected Overrides Sub AddScreenContent(ByVal a_control As System.Web.UI.WebControls.WebControl)
        Dim a_table As Table = EditScreen.CreateLayoutTable()
        Dim p_setting As ConfigurableSetting
        Dim p_control As EditField
        Dim p_row As TableRow
        Dim p_cellLabel As TableCell
        Dim p_cell As TableCell
        Dim p_oMessageRow As System.Web.UI.WebControls.TableRow
        Dim p_oMessageLabelCell As System.Web.UI.WebControls.TableCell
        Dim p_oMessageDetailCell As System.Web.UI.WebControls.TableCell
        Dim p_sMessages As Text.StringBuilder

        a_control.Controls.Add(a_table)
        Me.AddButtonRow(a_table, "0")

        For Each p_setting In monColHeaders

            p_row = New TableRow()
            p_row.CssClass = "editrow"
            a_table.Rows.Add(p_row)

            p_cellLabel = New TableCell()
            p_cellLabel.Width = New Unit(200, UnitType.Pixel)
            p_row.Cells.Add(p_cellLabel)
            p_cellLabel.Text = p_setting.GetSettingDescription()

            p_cell = New TableCell()
            p_row.Cells.Add(p_cell)

            ' Seeds the value from the stored setting only when none is present, so posted or
            ' restored values already in the data object survive re-rendering.
            If moSettingsDataObject.HasValue(GetSettingKeyName(p_setting)) = False Then
                moSettingsDataObject.SetItemValue(GetSettingKeyName(p_setting), p_setting.GetValue())
            End If

            ' Non-BOOLEAN settings get no editor, leaving the value cell empty.
            p_control = GetScreenEditControl(p_setting)

            If Not p_control Is Nothing Then
                p_control.ShowEditor(p_cell)
            End If

            If Me.mdicErrors.ContainsKey(GetSettingKeyName(p_setting)) Then

                p_oMessageRow = New TableRow

                p_oMessageDetailCell = New TableCell
                p_oMessageLabelCell = New TableCell
                p_sMessages = New Text.StringBuilder(500)
                p_sMessages.Append(Me.mdicErrors.Item(GetSettingKeyName(p_setting)) & "<BR>")
                p_sMessages.Append("&nbsp;")
                ' The length includes the appended <BR>&nbsp;; under 75 characters the message is
                ' kept on one line with nobr, and longer ones may wrap.
                If p_sMessages.Length < 75 Then
                    p_oMessageDetailCell.Text = "<nobr>" & p_sMessages.ToString & "</nobr>"
                Else
                    p_oMessageDetailCell.Text = p_sMessages.ToString
                End If
                p_oMessageRow.Cells.Add(p_oMessageLabelCell)
                p_oMessageDetailCell.CssClass = "editscreenmessages"
                p_oMessageRow.Cells.Add(p_oMessageDetailCell)
                a_table.Rows.Add(p_oMessageRow)
            End If
        Next

        If _showFooter Then
            Me.AddButtonRow(a_table, "1")
        End If

    End Sub

    ''' <summary>
    ''' Non-BOOLEAN kinds return Nothing without being cached. A BOOLEAN setting gets an
    ''' EditableTextField bound to its virtual key in moSettingsDataObject, cached by setting code
    ''' so later calls return the same editor.
    ''' </summary>
    Private Function GetScreenEditControl(ByVal a_AttribDef As ConfigurableSetting) As EditField

        If moControls.ContainsKey(a_AttribDef.GetSettingCode()) = False Then
            Select Case a_AttribDef.Kind
                Case ConfigurableSetting.SettingKind.BOOLEAN
                    Dim bool As New EditableTextField("", GetSettingKeyName(a_AttribDef), moSettingsDataObject, True, 20, Session, Me)
                    moControls.Add(a_AttribDef.GetSettingCode(), bool)
                    Return bool
                Case Else
                    Return Nothing
            End Select
        Else
            Return Me.moControls.Item(a_AttribDef.GetSettingCode())
        End If

    End Function

    ''' <summary>
    ''' Validation, saving, restoring and rendering all use this virtual key built from "setting"
    ''' and the setting code, so they share one value per setting.
    ''' </summary>
    Private Function GetSettingKeyName(ByVal a_setting As ConfigurableSetting) As String
        Return DataNode.QualifyVirtual("setting", a_setting.GetSettingCode())
    End Function

    ''' <summary>
    ''' a_row tells the top ("0") and bottom ("1") button rows apart; the Save, Cancel and Restore
    ''' Defaults buttons post the commands update, cancel and restoredefaults handled in
    ''' ProcessEvent.
    ''' </summary>
    Protected Sub AddButtonRow(ByVal a_fctn_table As System.Web.UI.WebControls.Table, ByVal a_row As String)
        Dim p_fctn_button As ScreenFunctionButton
        Dim p_fctn_cell As TableCell
        Dim p_fctn_row As TableRow
        Dim p_fctn_table As Table
        Dim p_cell As TableCell
        Dim p_row As New TableRow
        p_cell = New TableCell
        a_fctn_table.Rows.Add(p_row)
        p_row.Cells.Add(p_cell)
        With p_cell
            .ColumnSpan = 2
            .HorizontalAlign = HorizontalAlign.Left
        End With
        p_fctn_table = New Table
        p_cell.Controls.Add(p_fctn_table)

        p_fctn_row = New TableRow

        p_fctn_table.Rows.Add(p_fctn_row)
        p_fctn_cell = New TableCell
        p_fctn_cell.CssClass = "screenfunctioncell"
        p_fctn_row.Cells.Add(p_fctn_cell)

        p_fctn_button = New ScreenFunctionButton("Save", "Save these changes to the database", "update", a_row)
        p_fctn_cell.Controls.Add(p_fctn_button)
        Dim p_fctn_returnbutton As ScreenFunctionButton
        p_fctn_returnbutton = New ScreenFunctionButton("Cancel", _
        "Exit this screen without saving any changes", "cancel", a_row, "")
        p_fctn_cell = New TableCell
        p_fctn_cell.CssClass = "screenfunctioncell"
        p_fctn_row.Cells.Add(p_fctn_cell)
        p_fctn_cell.Controls.Add(p_fctn_returnbutton)

        Dim p_fctn_defaults_button As ScreenFunctionButton
        p_fctn_defaults_button = New ScreenFunctionButton("Restore Defaults", _
        "Restore all settings to their default values", "restoredefaults", a_row, "")
        p_fctn_cell = New TableCell
        p_fctn_cell.CssClass = "screenfunctioncell"
        p_fctn_row.Cells.Add(p_fctn_cell)
        p_fctn_cell.Controls.Add(p_fctn_defaults_button)
    End Sub
End Class
