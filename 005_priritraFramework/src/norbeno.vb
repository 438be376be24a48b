' Groups small framework classes: data-field and list bindings for contract-type tables, a
' user-group record with a switchable key, a file-streaming renderer, a duplicate-value validator
' that counts matching rows over OleDb, a document-type field taken from a filename, numeric
' display resolvers, a check-box edit field, and two screens. The check-box field is a two-step
' pair: its editor renders a hidden "_safety" marker, and posted input is applied only when that
' marker comes back. The workflow screen keeps one display view in a field. The view is built in
' each constructor and rebuilt after a run or refresh, so content rendering always finds it set.
#Region "Imported Namespaces"
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.ServiceModel
#End Region

#Region "Contract and Category"

''' <summary>
''' Binds the cm_contract_type_bu table. The reader constructor fills from a fetched row and the
''' other starts empty. The two factory overrides follow the same split, wrapping records in
''' ContractTypeBusinessUnit2 on this object's connection.
''' </summary>
Friend NotInheritable Class ContractTypeBusinessUnit
    Inherits DataFieldBase
    Public Sub New(ByVal persistSet As DbConnectionSettings, ByVal dataReader As IDataReader)
        MyBase.New(persistSet, "cm_contract_type_bu", dataReader)
    End Sub
    Public Sub New(ByVal persistSet As DbConnectionSettings)
        MyBase.New(persistSet, "cm_contract_type_bu")
    End Sub
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ContractTypeBusinessUnit2(Me.Connection)
    End Function
    Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
        Return New ContractTypeBusinessUnit2(Me.Connection, dataReader)
    End Function
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("cm_contract_type_bu", "bus_unit_id")
    End Function
End Class

''' <summary>
''' List of cm_contract_type_status rows ordered by sortingOrder, created with LoadMode.None.
''' Filters are added to _queryBuilder before the list is loaded.
''' </summary>
Friend NotInheritable Class ContractTypeStatus2
    Inherits EntityList
    Public Sub New(ByVal persistSet As DbConnectionSettings, ByVal relationship As String)
        MyBase.New(persistSet, relationship, "cm_contract_type_status", "sortingOrder", LoadMode.None)
    End Sub
    ''' <summary>
    ''' Same as the two-argument constructor, but also limits the list to rows whose
    ''' contract_type_id equals keyvalue.
    ''' </summary>
    Public Sub New(ByVal persistSet As DbConnectionSettings, ByVal relationship As String, ByVal keyvalue As Int32)
        MyBase.New(persistSet, relationship, "cm_contract_type_status", "sortingOrder", LoadMode.None)
        Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", keyvalue))
    End Sub
    ''' <summary>
    ''' Adds a selectionOption &lt;&gt; "N" condition to the pending query. It affects only queries
    ''' built from this builder after the call, and calling it twice adds the condition twice.
    ''' </summary>
    Public Sub RequireSelectionOption()
        Me._queryBuilder.AddCondition("selectionOption", CompareOperator.NotEqualTo, New TextProperty("dummy", "N"))
    End Sub
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ContractTypeStatusEntity(Me._database)
    End Function
    Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
        Return New ContractTypeStatusEntity(Me._database, dataReader)
    End Function
    ''' <summary>
    ''' The copy is built through the two-argument constructor with _xmlNamespace as its
    ''' relationship. For example, a list filtered by keyvalue 7 yields a copy with no
    ''' contract_type_id condition and no selectionOption condition.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New ContractTypeStatus2(Me._database, Me._xmlNamespace)
    End Function
    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("cm_contract_type_status", "status_type_id")
    End Function
    ''' <summary>
    ''' Gives every loaded entity a selectionOption value, defaulting to "N" when the record lacks
    ''' that named value. Code reading the flag later therefore never meets a missing entry.
    ''' </summary>
    Protected Overrides Sub OnEntityLoaded(ByVal fdc As DataFieldBase)
        If Not fdc.GetRecord().HasNamedValue("selectionOption") Then fdc.GetRecord().SetValue("selectionOption", "N")
    End Sub
End Class

#End Region

#Region "Document Management"

''' <summary>
''' Streams a file from disk to the HTTP response. Subclasses supply only the path through
''' GetFilePath.
''' </summary>
Friend MustInherit Class FileDownload
    Inherits ExportRenderer

    Public MustOverride Function GetFilePath() As String

    Public Sub New(ByVal name As String, ByVal context As SessionContext)
        MyBase.New(name, context)
    End Sub

    Public Overrides Sub Render(ByVal response As System.Web.HttpResponse, ByVal fileName As String)
        ' The MIME type comes from the fileName argument, not from the path on disk. A download
        ' name and a stored path with different extensions therefore follow the download name.
        response.ContentType = Me.GetMimeType(fileName)
        ' GetFilePath is called twice, once for the length and once for the write. Both calls must
        ' return the same path, or Content-Length will not match the bytes sent.
        Dim info As New System.IO.FileInfo(GetFilePath())
        ' FileInfo.Length throws FileNotFoundException when the path does not exist, so a missing
        ' file fails before any header is added.
        Dim length As Long = info.Length
        response.AppendHeader("Content-Length", length.ToString())
        response.WriteFile(GetFilePath())
        response.Flush()
        ' Close ends the response, so nothing can be written to it after Render returns.
        response.Close()
    End Sub
End Class

''' <summary>
''' Checks that the combination of the listed fields is not already stored. It does this inside the
''' CanDelete override, holding the field names in Values. On a duplicate it adds an entry to
''' errors, using the message from GetDeleteMessage, and returns False.
''' </summary>
Friend NotInheritable Class UniqueValueValidator
    Inherits SqlEntityBase

    Public Sub New(ByVal fieldDefs As DataNode, ByVal fieldNames As String())
        MyBase.New(fieldDefs)
        Me.Values = New ArrayList(fieldNames)
    End Sub

    Public Overrides Function CanDelete(ByVal fieldDefs As DataNode, ByVal errors As ItemCollection, ByVal MySqlCn As System.Data.OleDb.OleDbConnection, ByVal MySqlTrn As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim ok As Boolean = True
        ' Despite its name, this flag records whether a WHERE keyword has already been emitted, so
        ' later conditions are joined with AND.
        Dim earlierVersions As Boolean = False
        ' Stays True only when every listed field has a value and no string value is empty. Any
        ' blank or missing field skips the database check and returns True.
        Dim firstVersion As Boolean = True
        Dim fieldName As String
        Dim columnName As String

        For Each fieldName In Me.Values
            If fieldDefs.HasValue(fieldName) Then
                ' Only string values are tested for emptiness; a non-string value counts as
                ' present.
                If TypeOf fieldDefs.GetItemValue(fieldName) Is String Then
                    If fieldDefs.GetItemValue(fieldName).ToString().Length = 0 Then
                        firstVersion = False
                    End If
                End If
            Else
                firstVersion = False
            End If
        Next

        If firstVersion Then

            Dim sql As New Text.StringBuilder(300)
            Dim parameterValues As New ArrayList()
            ' Example: Values {"t#code","t#region"} give SELECT COUNT(*) FROM <table> WHERE code =
            ' ? AND region = ?. The column is the last token of each field name.
            sql.Append("SELECT COUNT(*) FROM " & fieldDefs.GetName2())
            For Each fieldName In Me.Values
                columnName = DataNode.GetLastToken(fieldName)

                If earlierVersions Then
                    sql.Append(" AND")
                Else
                    sql.Append(" WHERE")
                    earlierVersions = True
                End If

                sql.Append(" " & columnName & " = ?")
                ' Parameter values are added in the same order as the ? markers are appended.
                ' OleDb binds parameters by position, so the two orders must stay in step.
                parameterValues.Add(GetParameterValue(fieldName, fieldDefs))

            Next
            ' For effective-dated records, rows matching every key part of this record are
            ' excluded. This keeps the record's own stored rows from counting as duplicates.
            If fieldDefs.State = RecordState.EffectiveDated Then
                If earlierVersions Then
                    sql.Append(" AND NOT (")
                Else
                    ' Reached when Values is empty. The query then becomes WHERE NOT (...). With
                    ' an empty Values list and no effective dating, the count covers the whole
                    ' table, so any stored row fails the check.
                    sql.Append(" WHERE NOT (")
                    earlierVersions = True
                End If
                Dim firstKeyPart As Boolean = True
                ' Each path part is used directly as a column name and mapped back to its
                ' qualified field name so its value can be read from fieldDefs.
                For Each columnName In fieldDefs.GetPathParts()
                    fieldName = fieldDefs.GetQualifiedName(columnName)

                    If Not firstKeyPart Then sql.Append(" AND")
                    firstKeyPart = False
                    sql.Append(" " & columnName & " = ?")
                    parameterValues.Add(GetParameterValue(fieldName, fieldDefs))

                Next

                sql.Append(")")
            End If

            Dim earlierVersionChecker As New OleDb.OleDbCommand
            earlierVersionChecker.Connection = MySqlCn
            earlierVersionChecker.Transaction = MySqlTrn

            earlierVersionChecker.CommandText = sql.ToString
            For Each parameterValue As Object In parameterValues
                ' The "?" name is ignored by OleDb, which matches parameters only by position.
                earlierVersionChecker.Parameters.AddWithValue("?", parameterValue)
            Next

            Dim reader As OleDb.OleDbDataReader = earlierVersionChecker.ExecuteReader
            If reader.Read Then
                ' Any count above zero means another row already holds the same values.
                If CInt(reader.GetValue(0)) > 0 Then
                    ok = False
                End If
            End If
            reader.Close()

            If Not ok Then

                AddEntry(errors)
            End If
        End If
        Return ok

    End Function

    Public Overrides Function GetDeleteMessage() As String
        Return "This value is already in use with another record"
    End Function

    ''' <summary>
    ''' Missing or Nothing values become DBNull.Value, so the parameter is sent as SQL NULL. Under
    ''' standard SQL, "column = NULL" matches no row, so a null key part excludes nothing.
    ''' </summary>
    Private Shared Function GetParameterValue(ByVal fieldName As String, ByVal fieldDefs As DataNode) As Object
        If fieldDefs.HasValue(fieldName) Then
            Dim value As Object = fieldDefs.GetItemValue(fieldName)
            If value IsNot Nothing Then Return value
        End If
        Return DBNull.Value
    End Function

End Class

''' <summary>
''' Supplies the doc_document#doctype value from the extension of the record's filename.
''' </summary>
Friend NotInheritable Class DocumentTypeField
    Inherits CachedFieldBase
    Public Sub New()
        MyBase.New(DataNode.QualifyWithHash("doc_document", "doctype"), False)
    End Sub

    ''' <summary>
    ''' The key ignores fieldDefs and is the field name alone.
    ''' </summary>
    Protected Overrides Function GetCacheKey(ByVal fieldDefs As DataNode) As String
        Return Me.FieldName
    End Function
    Protected Overrides Function CreateField(ByVal fieldDefs As DataNode) As EntityField

        Dim filename As String = fieldDefs.GetText("filename")
        ' Split always returns at least one element. "report.final.pdf" gives "pdf", "readme" with
        ' no dot gives "readme", and "file." gives "".
        Dim filenameParts As String() = filename.Split(".".ToCharArray())
        If filenameParts.Length > 0 Then
            Return New TextProperty(FieldName, filenameParts.GetValue(filenameParts.Length - 1).ToString())
        Else
            Return New TextProperty(FieldName, "")
        End If
    End Function

End Class

#End Region

#Region "Security"

''' <summary>
''' sec_user_group record whose key column depends on IsUserGroupKey.
''' </summary>
Friend Class UserGroup3
    Inherits DataFieldBase

    ''' <summary>
    ''' Public and writable after construction. GetKeyName reads it on every call, so changing it
    ''' switches both the key name and the value GetKeyValue returns.
    ''' </summary>
    Public IsUserGroupKey As Boolean = False

    Public Sub New(ByVal persistSet As DbConnectionSettings, ByVal dataReader As IDataReader, ByVal userGroupKey As Boolean)
        MyBase.New(persistSet, "sec_user_group", dataReader)
        Me.IsUserGroupKey = userGroupKey
    End Sub
    Public Sub New(ByVal persistSet As DbConnectionSettings, ByVal userGroupKey As Boolean)
        MyBase.New(persistSet, "sec_user_group")
        Me.IsUserGroupKey = userGroupKey
    End Sub
    ''' <summary>
    ''' Reads the record's value under the current key name and calls ToString on it, so the value
    ''' must be present.
    ''' </summary>
    Public Overrides Function GetKeyValue() As String
        Return Me.Record.GetItemValue(Me.GetKeyName()).ToString()
    End Function
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New UserGroup(Me.Connection)
    End Function
    Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
        Return New UserGroup(Me.Connection, dataReader)
    End Function
    Public Overrides Function GetKeyName() As String
        If Me.IsUserGroupKey Then
            Return DataNode.QualifyVirtual("sec_user_group", "user_group_id")
        Else
            Return DataNode.QualifyWithHash("sec_user_group", "sec_group_id")
        End If
    End Function
End Class

#End Region

#Region "Viewing Environment Settings"

''' <summary>
''' Read-only diagnostic screen listing the culture, formatting and configuration settings in effect
''' for the request.
''' </summary>
Friend NotInheritable Class EnvironmentSettingsScreen
    Inherits ScreenBase
    Public Sub New(ByVal parent As ScreenBase, ByVal context As SessionContext)
        MyBase.New(parent, context)
    End Sub

    ''' <summary>
    ''' Adds a spacer row. An empty caption and value make addRowToTable fill both cells with
    ''' &amp;nbsp;.
    ''' </summary>
    Private Sub formatTableWithBlankRow(ByVal table As WebControls.Table)
        addRowToTable(table, "", "")
    End Sub

    Private Sub addRowToTable(ByVal table As WebControls.Table, ByVal caption As String, ByVal value As String)
        Dim tablerow As New WebControls.TableRow
        table.Rows.Add(tablerow)

        Dim cell As New WebControls.TableCell
        tablerow.Cells.Add(cell)
        ' Empty captions and values render as &nbsp; so blank cells keep their height. A missing
        ' AppSettings entry is Nothing, which VB compares equal to "", so it also shows as a blank
        ' cell.
        If caption = "" Then
            cell.Text = "&nbsp;"
        Else
            cell.CssClass = "editfieldtitle"
            cell.Text = caption
        End If

        cell = New WebControls.TableCell
        tablerow.Cells.Add(cell)
        If value = "" Then
            cell.Text = "&nbsp;"
        Else
            cell.CssClass = "editnotallowedfieldvalue"
            cell.Text = value
        End If
    End Sub

    ''' <summary>
    ''' Builds a caption cell and a value cell holding a link that opens url in a new window.
    ''' Caption, value and url are placed into the HTML as given.
    ''' </summary>
    Private Sub addFileReferenceRowToTable(ByVal table As WebControls.Table, ByVal caption As String, ByVal value As String, ByVal url As String)
        Dim tablerow As New WebControls.TableRow
        table.Rows.Add(tablerow)

        Dim cell As New WebControls.TableCell
        tablerow.Cells.Add(cell)
        cell.CssClass = "editfieldtitle"
        cell.Text = caption

        cell = New WebControls.TableCell
        tablerow.Cells.Add(cell)
        cell.CssClass = "editnotallowedfieldvalue"
        cell.Text = "<a href=""" & url & """ target=""_blank"">" & value & "</a>"
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal contentcontainer As WebControls.WebControl)
        Dim table As New WebControls.Table
        contentcontainer.Controls.Add(table)
        ' This first row has no cells and only separates the table's top edge from the content.
        Dim blankRow As New WebControls.TableRow
        table.Rows.Add(blankRow)

        ' The culture source is appended in parentheses only when the renderer reports one;
        ' otherwise only the display name appears.
        addRowToTable(table, "Current Culture", Threading.Thread.CurrentThread.CurrentCulture.DisplayName & If(String.IsNullOrEmpty(Me.Session.Renderer.CultureSource), "", " (" & Me.Session.Renderer.CultureSource & ")"))
        addRowToTable(table, "Current UI Culture", Threading.Thread.CurrentThread.CurrentUICulture.DisplayName & If(String.IsNullOrEmpty(Me.Session.Renderer.UICultureSource), "", " (" & Me.Session.Renderer.UICultureSource & ")"))
        formatTableWithBlankRow(table)

        ' A fixed sample value shows the current culture's currency format. Under en-US, "C" gives
        ' $12,345.68, rounded to two places.
        Dim cultureFormatter As Decimal = 12345.678D
        addRowToTable(table, "Currency Formatted Value", cultureFormatter.ToString("C"))

        ' Both dates use DateTime.Now formatted by the thread's current culture.
        addRowToTable(table, "Short Date", System.DateTime.Now.ToShortDateString())
        addRowToTable(table, "Long Date", System.DateTime.Now.ToLongDateString())
        formatTableWithBlankRow(table)

        addRowToTable(table, "Server Supported Cultures (English Only)", String.Join(",", Me.Session.Policy.GetEnglishCultures()))
        ' Columns is shown as the browser's preferred culture list, comma-joined.
        addRowToTable(table, "Browser Preferred Cultures", String.Join(",", Me.Session.Columns))
        formatTableWithBlankRow(table)

        addRowToTable(table, "Override Culture", System.Configuration.ConfigurationManager.AppSettings("OverrideCulture"))
        addRowToTable(table, "Override UI Culture", System.Configuration.ConfigurationManager.AppSettings("OverrideUICulture"))
        ' Only the exact string "Y" displays Yes; a missing entry, "y" or any other value displays
        ' No.
        addRowToTable(table, "Apply Custom Culture Settings", If(System.Configuration.ConfigurationManager.AppSettings("ApplyCustomCultureSettings") = "Y", "Yes", "No"))
        formatTableWithBlankRow(table)

        ' A return button is offered only when the screen was opened from a parent screen.
        If IsNested() Then
            Dim row As New WebControls.TableRow
            table.Rows.Add(row)
            Dim cell As New WebControls.TableCell
            row.Cells.Add(cell)

            cell.Controls.Add(New ReturnToPreviousItem(ReturnToPreviousItem.ReturnButtonKind.Button))
        End If
    End Sub
    ''' <summary>
    ''' Only the "return" action is handled; other actions leave the screen as it is.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal nextuIAction As String, ByVal value As String, ByVal value2 As String)
        If nextuIAction = "return" Then
            NavigateBack()
        End If
    End Sub
    Public Overrides Function GetScreenTitle() As String
        Return "Environment Settings"
    End Function
End Class

#End Region

#Region "Restricted Numeric Entry Fields"

''' <summary>
''' Formats a decimal field for display using a subclass-supplied format string. A null or
''' unparsable value gives "".
''' </summary>
Friend MustInherit Class NumericField
    Inherits ValueResolver
    Public MustOverride Function GetFormat() As String

    Protected Sub New(ByVal fieldName As String)
        MyBase.New(fieldName)
    End Sub
    ''' <summary>
    ''' Uses GetFormat unchanged, and an empty format falls back to plain ToString. Example: format
    ''' "$#,##0" with 1234.7 gives "$1,235" under en-US.
    ''' </summary>
    Public Overrides Function ResolveCore(ByVal fielddefs As DataNode) As String
        Dim dataValue As Nullable(Of Decimal) = fieldDefs.ParseNullableDecimal(Me.Label)
        If dataValue IsNot Nothing Then
            Dim formatstring As String = GetFormat()
            If String.IsNullOrEmpty(formatstring) Then
                Return dataValue.Value.ToString()
            Else
                Return dataValue.Value.ToString(formatstring)
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Keeps only digits, '.' and '#'. "$#,##0" becomes "###0", and a format with none of these
    ''' characters becomes "".
    ''' </summary>
    Public Shared Function StripNonNumeric(ByVal x As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(x, "[^0-9.#]", "")
    End Function
    ''' <summary>
    ''' Like StripNonNumeric but also keeps ASCII letters, so a standard specifier such as "C2"
    ''' passes through unchanged.
    ''' </summary>
    Public Shared Function StripNonAlphanumeric(ByVal x As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(x, "[^0-9a-zA-Z.#]", "")
    End Function
    ''' <summary>
    ''' Same as ResolveCore but strips the format first, which drops group separators and symbols.
    ''' Example: format "$#,##0" with 1234.7 gives "1235". An empty stripped format falls back to
    ''' plain ToString.
    ''' </summary>
    Public Overrides Function Resolve(ByVal fieldDefs As DataNode) As String
        Dim dataValue As Nullable(Of Decimal) = fieldDefs.ParseNullableDecimal(Me.Label)

        If dataValue IsNot Nothing Then
            Dim formatstring As String = StripNonNumeric(GetFormat())
            If String.IsNullOrEmpty(formatstring) Then
                Return dataValue.Value.ToString()
            Else
                Return dataValue.Value.ToString(formatstring)
            End If
        End If
        Return ""
    End Function
End Class

#End Region

#Region "Corresponds to Html Check Box Tag"

''' <summary>
''' Check-box editor storing "Y" or "N". An unchecked box is absent from a form post, just like a
''' box that was never rendered, so a hidden marker tells the two cases apart.
''' </summary>
Friend NotInheritable Class SafetyCheckField
    Inherits EditField

    ''' <summary>
    ''' Text shown beside the box; it is separate from the field caption passed to the base class.
    ''' </summary>
    Protected LabelText As String
    Public AutoPostBack As Boolean = False

    'Used in creating a check box field. Caption separate from field title
    Public Sub New(ByVal fieldcaption As String, ByVal fieldtitle As String, ByVal fieldname As String, ByVal defs As DataNode, ByVal iseditable As Boolean, ByVal context As SessionContext, ByVal screen As ScreenBase)
        MyBase.New(fieldcaption, fieldname, defs, iseditable, context, screen)
        Me.LabelText = fieldtitle
    End Sub

    ''' <summary>
    ''' Without the marker the stored value is left untouched, so a post from a form that lacked
    ''' this box cannot clear it.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
        Dim value As String = request.Form(BuildControlId())
        'determine whether ensuing hidden field has been included
        If request.Form(BuildControlId() & "_safety") = "Y" Then
            Dim newvalue As String = "N"  'when checkbox deselected on action, value = "".
            ' Only the posted value "on" sets "Y"; an empty or absent value sets "N".
            If value = "on" Then newvalue = "Y"
            Entity.SetItemValue(ColumnName, newvalue)
        End If
    End Sub
    ''' <summary>
    ''' The viewing path renders YES/NO text instead of a control.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal control As WebControls.WebControl)
        RenderCheckField(control, True)
    End Sub
    Protected Overrides Sub RenderEditor(ByVal control As WebControls.WebControl)
        RenderCheckField(control, False)
    End Sub
    Protected Sub RenderCheckField(ByVal control As WebControls.WebControl, ByVal forViewing As Boolean)

        ' Only a stored value of exactly "Y" counts as checked; missing or any other value shows
        ' as unchecked.
        Dim selected As Boolean = (Entity.HasValue(Me.ColumnName) AndAlso Entity.GetItemValue(Me.ColumnName).ToString = "Y")

        Dim table As New WebControls.Table
        Dim row As New WebControls.TableRow
        Dim cell As New WebControls.TableCell
        control.Controls.Add(table)
        table.Rows.Add(row)
        row.Cells.Add(cell)
        If forViewing Then
            If selected Then
                cell.Text = "YES"
            Else
                cell.Text = "NO"
            End If
            If LabelText.Length > 0 Then
                cell.Text &= " - " & LabelText
            End If
        Else
            Dim checkbox As New WebControls.CheckBox
            checkbox.CssClass = EditField.ValueKey
            checkbox.Text = "<nobr>" & LabelText & "</nobr>"
            checkbox.Checked = selected
            checkbox.Enabled = Not forViewing
            AssignControlId(checkbox, ColumnName)

            If AutoPostBack Then
                ' Clicking triggers a postback whose event target is "autopostback_" followed by
                ' the checkbox id.
                Dim javascript As String = "__doPostBack('autopostback_" & checkbox.ID & "');"
                checkbox.Attributes("onclick") = javascript
            End If
            cell.Controls.Add(checkbox)

            'Hidden field indicating that this value was on the form
            Dim hiddenfield As New WebControls.HiddenField
            hiddenfield.ID = "edit_" & ColumnName & "_safety"
            hiddenfield.Value = "Y"
            cell.Controls.Add(hiddenfield)
        End If
    End Sub
End Class

#End Region

#Region "Workflow"
''' <summary>
''' Lets a user run reminder processing for today and view a thirty-day processing summary. Each
''' button posts an action string that ProcessEvent dispatches.
''' </summary>
Friend NotInheritable Class WorkflowProcessingScreen
    Inherits ScreenBase
    Private _nbrTasks As Integer = 0

    Private displayfield As ProcessListView

    Private currentNumberOfEvents As DataNode

    Public Sub New(ByVal context As SessionContext)
        MyBase.New(context)
        CheckWorkflowLock()
        createDisplayfields()

    End Sub

    Public Sub New(ByVal parent As ScreenBase, ByVal context As SessionContext)
        MyBase.New(parent, context)
        CheckWorkflowLock()
        createDisplayfields()

    End Sub

    ''' <summary>
    ''' Access is denied unless the session options make the wf_process ".../locks/Edit" control
    ''' visible. Both constructors run this check before building the display.
    ''' </summary>
    Private Sub CheckWorkflowLock()
        'Place the lock on the workflow definition to avoid edits happening while this screen is executing.
        If Not Me.Session.Options.controlVisible(DataNode.QualifyName("wf_process") & "/locks/Edit", "", 0) Then
            DenyAccess()
        End If
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal functionarea As WebControls.WebControl)
        Dim table As New WebControls.Table
        Dim row As WebControls.TableRow
        Dim cell As WebControls.TableCell

        functionarea.Controls.Add(table)

        'run button

        row = New WebControls.TableRow
        table.Rows.Add(row)
        cell = New WebControls.TableCell
        cell.CssClass = "screenfunctioncell"
        row.Cells.Add(cell)
        ' The "run", "refresh" and "return" action strings must match the cases handled in
        ' ProcessEvent.
        Dim RunButton As New ScreenFunctionButton("Run Process", "Run processing for the current date", "run", "0")
        cell.Controls.Add(RunButton)

        'Refresh button

        cell = New WebControls.TableCell
        cell.CssClass = "screenfunctioncell"
        row.Cells.Add(cell)
        Dim RefreshButton As New ScreenFunctionButton("Refresh Display", "Refresh the current display of processing status", "refresh", "0")
        cell.Controls.Add(RefreshButton)

        'Exit Button
        cell = New WebControls.TableCell
        cell.CssClass = "screenfunctioncell"
        row.Cells.Add(cell)
        Dim ReturnButton As New ScreenFunctionButton("Exit", "Return to the previous screen", "return", "0")
        cell.Controls.Add(ReturnButton)


        ' displayfield is set in every constructor and rebuilt by run and refresh, so it is never
        ' Nothing here.
        Me.displayfield.StyleControl(functionarea)
    End Sub

    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal nextuIAction As String, ByVal value As String, ByVal value2 As String)


        Dim newAction As String = nextuIAction

        Select Case newAction
            Case "run"
                CallRunProcessing()
            Case "return"
                NavigateBack()
            Case "showevents"
                ' CInt throws on a non-numeric value. The event listing screen gets this screen as
                ' its parent, so it can navigate back here.
                Dim screen As New EventListingScreen(CInt(value), Me, Me.Session)
                Me.Session.SetTemplate(screen)
            Case "refresh"
                createDisplayfields()
                ' Rebuilding the display reloads the process list, so the summary reflects rows
                ' added since the last load.
                Me._nbrTasks = Me._nbrTasks + 1

        End Select
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Workflow Processing"
    End Function

    ''' <summary>
    ''' Runs today's reminders, then rebuilds the display so the summary includes the new results.
    ''' </summary>
    Private Sub CallRunProcessing()
        Dim foo As New ReminderProcessor(Me.Session.Policy)
        foo.RunForToday()
        Me.createDisplayfields()
    End Sub

    ''' <summary>
    ''' Loads process records for a window from thirty days before today to one day after, stores
    ''' them under the qualified "ProcessList" name in a fresh container, and wraps that container
    ''' in a new view. The previous view is replaced each time.
    ''' </summary>
    Private Sub createDisplayfields()
        Me.currentNumberOfEvents = New ObjectDefinition(Me.Session.GetCurrentConnection(), "nothing")
        Dim persist As DbConnectionSettings = Me.Session.GetCurrentConnection()
        Dim currentnumberofentriesRelationship As String = EntityList.QualifyListName("ProcessList")

        Dim filter As ProcessRecord = New ProcessRecord(persist, currentnumberofentriesRelationship, Today.AddDays(-30), Today.AddDays(1))
        filter.Load()
        'add process list
        currentNumberOfEvents.SetItemValue(EntityList.QualifyListName("ProcessList"), filter)

        'Create Stats block
        displayfield = New ProcessListView("Processing summary for the last 30 days", currentNumberOfEvents, Me.Session, Me)

        ' The summary table is sized to 95% of its container's width.
        displayfield.TableWidth = New WebControls.Unit(95, System.Web.UI.WebControls.UnitType.Percentage)


    End Sub

    ''' <summary>
    ''' The screen works without a selected record.
    ''' </summary>
    Protected Overrides Function RequireSelection() As Boolean
        Return False
    End Function

End Class
#End Region
