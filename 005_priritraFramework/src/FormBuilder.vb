''' <summary>
''' Supports data-entry forms with five pieces: a length validator, a cached lookup from a numeric
''' key to a text-type tag, a schedule field that renders an Edit button, a property whose value is
''' an entity list kept as XML, and a base for validation rules that post error messages. The
''' validator's CanDelete stores the measured length in a field, and GetDeleteMessage reads that
''' field back. CanDelete must therefore run before the message is built, or the message reports
''' zero or a stale length.
''' </summary>
Friend NotInheritable Class MaxLengthValidator
    Inherits SqlEntityBase

    Protected _maxLength As Integer
    ''' <summary>
    ''' Holds the length measured by the latest CanDelete that found a value; a later call on an
    ''' empty field leaves it unchanged.
    ''' </summary>
    Protected _currentLength As Integer = 0

    Public Sub New(ByVal node As DataNode, ByVal controlName As String, ByVal iLength As Integer)
        MyBase.New(node)
        ' The control name is kept as the only element of Values, which CanDelete reads back as
        ' Values(0).
        Values = New ArrayList(1)
        Values.Add(controlName)
        _maxLength = iLength
    End Sub

    ''' <summary>
    ''' Compares the string in the field against the max length to determine if it is valid
    ''' </summary>
    Public Overrides Function CanDelete(ByVal node As DataNode, ByVal entries As ItemCollection, ByVal cn As System.Data.OleDb.OleDbConnection, ByVal trans As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim bValid As Boolean = True

        ' A missing value always passes. With a limit of 10, text of 12 characters fails and the
        ' message reports 12 and 10. Exactly 10 characters passes, because the test is strictly
        ' greater.
        If node.HasValue(Values(0).ToString()) Then
            _currentLength = node.GetStringOrEmpty(Values(0).ToString()).Length

            If _currentLength > _maxLength Then
                bValid = False
            End If
        End If

        'If not valid, add the error message
        If Not bValid Then
            AddEntry(entries)
        End If

        Return bValid
    End Function

    Public Overrides Function GetDeleteMessage() As String
        ' Dim sMsg(4) makes five elements, indices 0 to 4, which are joined in order.
        Dim sMsg(4) As String

        sMsg(0) = "The length of this field is currently "
        sMsg(1) = _currentLength.ToString()
        sMsg(2) = " characters. Please edit it so that it does not exceed "
        sMsg(3) = _maxLength.ToString()
        sMsg(4) = " characters."

        Return (String.Concat(sMsg))
    End Function

End Class

Friend NotInheritable Class TextTypeLookup
    Inherits CachedLookup

    Protected _fieldName As String

    Public Sub New(ByVal tableName As String, ByVal fieldName As String)
        ' The cache key is the table and field names combined by QualifyWithHash, and the field
        ' name is also kept for the query.
        MyBase.New(DataNode.QualifyWithHash(tableName, fieldName))
        _fieldName = fieldName
    End Sub

    Protected Overrides Function ResolveValue(ByVal value As Object, ByVal node As DataNode) As String
        Dim return_value As String = ""
        Dim lf_it As IDataReader
        Dim LsFact As New QueryBuilder(node.Owner)

        ' Looks up cm_text_type by the numeric value. CInt throws on values that cannot convert,
        ' and when no row is found the result stays an empty string.
        lf_it = LsFact.ReadByNumber("cm_text_type", _fieldName, CInt(value))
        If (lf_it.Read()) Then

            Dim tempLongString As New UserDefinedTextField(node.Owner, lf_it)
            return_value = tempLongString.GetSourceTag()
        End If
        lf_it.Close()
        Return return_value
    End Function
End Class


Friend NotInheritable Class ScheduleEditorField
    Inherits EditField

    Public Sub New(ByVal node As DataNode, ByVal session As SessionContext, ByVal parentScreen As ScreenBase)
        MyBase.New("", "none", node, True, session, parentScreen)
    End Sub

    Private Sub SetCurrentCaptureGroupFieldValue(ByVal SchedType As String, ByVal request As System.Web.HttpRequest)
        ' The form key is built from the type and the entity's sched_type_id. For example, type
        ' "start" with id 3 reads the form value sched_start_3.
        Entity.SetValue(SchedType, request.Form("sched_" & SchedType & "_" & Entity.GetRawValue("sched_type_id").ToString()))
    End Sub

    ''' <summary>
    ''' Left empty, so a postback does not load any value into the entity through this field.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal control As System.Web.UI.WebControls.WebControl)
        Dim litControl As System.Web.UI.WebControls.Literal
        Dim sbControl As New System.Text.StringBuilder(200)

        sbControl.Append("<INPUT type=button id=""")
        sbControl.Append("editSched_")
        sbControl.Append(Entity.GetPath())
        sbControl.Append(""" class=""actionbutton""")
        sbControl.Append(" value=""Edit""")
        sbControl.Append(" title=""Edit the schedule and reminder details""")
        sbControl.Append(" onclick=""openDateEditorWindow('")
        sbControl.Append(Entity.GetRawValue("sched_type_id").ToString())
        sbControl.Append("','STANDARD")
        ' The third argument to openDateEditorWindow is Y when the culture puts the day first and
        ' N otherwise. The second argument is always STANDARD.
        If CultureSelector.UsesDayFirstFormat() Then
            sbControl.Append("','Y")
        Else
            sbControl.Append("','N")
        End If
        sbControl.Append("');""")

        litControl = New System.Web.UI.WebControls.Literal
        litControl.Text = sbControl.ToString()

        control.Controls.Add(litControl)
    End Sub

    Public Overrides Sub RegisterClientScripts(ByVal bldr As ScreenBase)
        RegisterHoverScript(bldr)
        ' The rendered button calls openDateEditorWindow, so this script file is registered
        ' alongside the hover script.
        bldr.AddScriptFile("WorkflowFunctions.js")
    End Sub

    Public Overrides Function GetLabel() As String
        Dim js As String = ""

        Return js
    End Function

    Public Overrides Sub ApplyStyle(ByVal control As System.Web.UI.WebControls.WebControl)

    End Sub

End Class

Friend NotInheritable Class XmlBackedProperty
    Inherits EntityField


    Public Sub New(ByVal name As String, ByVal list As EntityList)
        MyBase.New(name, list)
        ' Links the list's schema back to this property, the same link LoadFromXml sets.
        list._schema = Me
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal node As System.Xml.XmlNode)
        MyBase.New(settings, node)
    End Sub

    Public Overrides Sub LoadFromXml(ByVal settings As DbConnectionSettings, ByVal node As System.Xml.XmlNode)

        Dim list As EntityList

        list = New XmlListEntity(settings, node)
        list._schema = Me
        SetValue(list)

        'Set the field name from the namespace of the node
        FieldName = node.NamespaceURI
    End Sub

    Public Overrides Function ToXmlNode() As System.Xml.XmlNode
        Dim node As System.Xml.XmlNode = Nothing
        Dim xDoc As New System.Xml.XmlDocument

        ' Returns Nothing unless the value is an EntityList; otherwise the node is built in a new,
        ' empty document.
        If TypeOf (Me.GetValue()) Is EntityList Then
            node = Me.AppendXmlTo(xDoc)
        Else
            node = Nothing
        End If
        Return node

    End Function

    Public Overrides Function AppendXmlTo(ByVal xDoc As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim node As System.Xml.XmlNode

        If TypeOf (Me.GetValue()) Is EntityList Then
            Dim list As EntityList = CType(Me.GetValue(), EntityList)
            node = list.ToXml(xDoc)

            'Record the type of this property
            Dim attType As System.Xml.XmlAttribute

            attType = node.OwnerDocument.CreateAttribute("DMPropertyType")
            ' Stamps the runtime type name of this property onto the list's root node.
            attType.InnerText = Me.GetType.ToString
            node.Attributes.Append(attType)
        Else
            node = Nothing
        End If
        Return node

    End Function

    Public Overrides Function CloneForParent(ByVal parentNode As DataNode) As EntityField

        Dim EDP As EntityField
        Dim cd, tempcd As EntityList

        cd = CType(Me.GetValue(), EntityList)

        ' The clone wraps a copy of the list, so two parents do not share one list. CType throws
        ' here if the value is not an EntityList, whereas the XML methods return Nothing in that
        ' case.
        tempcd = cd.Copy()

        EDP = New XmlBackedProperty(Me.FieldName, tempcd)
        Return EDP

    End Function

    Public Overrides Function BuildValueText(ByVal node As DataNode) As String
        ' Wraps the text as an SQL string literal and doubles single quotes, so O'Neil becomes
        ' 'O''Neil'.
        Return "'" + Me.ToString().Replace("'", "''") + "'"
    End Function

End Class

Friend MustInherit Class ValidationRule

    Public _isFlagged As Boolean = False

    Public MustOverride Function Validate(ByVal entries As ItemCollection, ByVal cn As System.Data.OleDb.OleDbConnection, ByVal trans As System.Data.OleDb.OleDbTransaction) As Boolean
    Public MustOverride Function GetMessage() As String

    Protected Sub AddMessage(ByVal entries As ItemCollection)
        ' Each entry is an error-kind message whose Key holds the text from GetMessage.
        Dim msg As New QueryParameters(MessageKind.Error, ColumnInfo.None, ColumnType.Text)

        msg.Key = GetMessage()
        entries.Add(msg)
    End Sub

End Class
