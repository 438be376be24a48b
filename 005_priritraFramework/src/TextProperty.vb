' Holds a single string value and converts it to and from XML and a quoted query literal.
' LoadFromXml reads the field name from the node's namespace URI and the value from its inner
' text. ToXmlNode and AppendXmlTo write the reverse: an element named by the last token of the
' field name, in a namespace equal to the full field name, with a DMPropertyType attribute holding
' the runtime type name. CloneForParent copies by serialising to a standalone node and building a
' new instance from it with the parent's owner settings.
#Region "Standard Property"
Friend NotInheritable Class TextProperty
    Inherits EntityField

    Public Sub New(ByVal xmlName As String, ByVal Value As String)
        MyBase.New(xmlName, CObj(Value))
    End Sub
    Public Sub New(ByVal pSettings As DbConnectionSettings, ByVal xmlNode As System.Xml.XmlNode)
        MyBase.New(pSettings, xmlNode)
    End Sub

    Public Overrides Sub LoadFromXml(ByVal pSettings As DbConnectionSettings, ByVal xmlNode As System.Xml.XmlNode)
        ' The name comes from the namespace URI, not the local name, because the writers put the
        ' full FieldName there and only its last token in the element name.
        FieldName = xmlNode.NamespaceURI
        SetValue(xmlNode.InnerText)
    End Sub
    Public Overrides Function CloneForParent(ByVal parent As DataNode) As EntityField
        Return New TextProperty(parent.Owner, ToXmlNode())
    End Function
    Public Overrides Function ToXmlNode() As System.Xml.XmlNode
        Dim xmlDoc As New System.Xml.XmlDocument
        ' The element is appended to a throwaway document, so the returned node belongs to that
        ' document rather than to any caller's document.
        Dim DMPropertyNode As System.Xml.XmlNode = xmlDoc.AppendChild(xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))
        DMPropertyNode.InnerText = CStr(GetValue())
        ' Store the data type (ToString) of the DMProperty.
        Dim idTypeAttribute As System.Xml.XmlAttribute = xmlDoc.CreateAttribute("DMPropertyType")
        idTypeAttribute.InnerText = Me.GetType.ToString
        DMPropertyNode.Attributes.Append(idTypeAttribute)
        Return DMPropertyNode
    End Function
    Public Overrides Function AppendXmlTo(ByVal ParentNode As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim xmlDoc As System.Xml.XmlDocument = ParentNode.OwnerDocument
        Dim DMPropertyNode As System.Xml.XmlNode = ParentNode.AppendChild(xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))
        DMPropertyNode.InnerText = CStr(GetValue())
        ' Store the data type (ToString) of the DMProperty.
        Dim idTypeAttribute As System.Xml.XmlAttribute = ParentNode.OwnerDocument.CreateAttribute("DMPropertyType")
        idTypeAttribute.InnerText = Me.GetType.ToString
        DMPropertyNode.Attributes.Append(idTypeAttribute)
        Return DMPropertyNode
    End Function

    Public Shared Function EscapeXml(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        ' "&" is replaced first so the entities added by the later replacements are not escaped
        ' again; for example "<" becomes "&lt;", not "&amp;lt;".
        Return Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
    End Function
    Public Shared Function EscapeHtml(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        ' Unlike EscapeXml, single quotes are left as they are, and each CR LF pair becomes a line
        ' break; a lone LF is not converted.
        Return Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace(vbNewLine, "<br/>")
    End Function
    Public Overrides Function BuildValueText(ByVal parent As DataNode) As String
        If GetValue() Is Nothing Then Return "null"
        ' Embedded single quotes are doubled inside the quotes; for example O'Neil becomes
        ' 'O''Neil'.
        Return "'" & GetValue().ToString.Replace("'", "''") & "'"
    End Function
End Class
#End Region
