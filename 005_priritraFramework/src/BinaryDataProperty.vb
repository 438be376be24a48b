' Field type holding a byte array, which is carried in XML as Base64 text and sent to the database
' as a VarBinary parameter. ToXmlNode and AppendXmlTo emit the same element: it is named by the
' last token of FieldName, placed in the FieldName namespace and tagged with a DMPropertyType
' attribute holding the class name. LoadFromXml reads that element back, and CloneForParent copies
' a value by round-tripping it through ToXmlNode.
Imports System.Xml
Imports System.Data.OleDb

Friend NotInheritable Class BinaryDataProperty
    Inherits EntityField

    Public Sub New(ByVal name As String, ByVal value As Object)
        MyBase.New(name, value)
    End Sub
    Public Sub New(ByVal PO As DbConnectionSettings, ByVal node As XmlNode)
        MyBase.New(PO, node)
    End Sub

    Public Overrides Sub LoadFromXml(ByVal PO As DbConnectionSettings, ByVal node As XmlNode)
        ' The full field name comes back from the namespace URI, because the element's local name
        ' holds only its last token.
        FieldName = node.NamespaceURI
        ' Empty text decodes to a zero-length array, not Nothing. So a Nothing value becomes an
        ' empty array after a round trip through XML.
        SetValue(Convert.FromBase64String(node.InnerText))
    End Sub

    Public Overrides Function CloneForParent(ByVal parent As DataNode) As EntityField
        ' The clone is built with the new parent's Owner settings.
        Return New BinaryDataProperty(parent.Owner, ToXmlNode())
    End Function

    Public Overrides Function ToXmlNode() As XmlNode
        Dim m_domDoc As XmlDocument = New XmlDocument()

        'create a new a node
        Dim m_node As XmlNode = m_domDoc.AppendChild(m_domDoc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))

        ' Requires the value to be a Byte array or Nothing; Nothing is written as empty text.
        m_node.InnerText = If(GetValue() Is Nothing, String.Empty, Convert.ToBase64String(CType(GetValue(), Byte())))

        'now add the type as an attribute
        Dim typ_attr As XmlAttribute = m_domDoc.CreateAttribute("DMPropertyType")
        typ_attr.InnerText = Me.GetType.ToString
        m_node.Attributes.Append(typ_attr)

        'return the node
        Return m_node
    End Function

    Public Overrides Function AppendXmlTo(ByVal node As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim doc As XmlDocument = node.OwnerDocument

        'create a new a node
        Dim m_node As XmlNode = node.AppendChild(doc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))

        ' The encoding is the same as in ToXmlNode, but the element goes into the caller's
        ' document instead of a fresh one. CType throws if the value is neither Nothing nor a Byte
        ' array.
        m_node.InnerText = If(GetValue() Is Nothing, String.Empty, Convert.ToBase64String(CType(GetValue(), Byte())))

        'now add the type as an attribute
        Dim typ_attr As XmlAttribute = node.OwnerDocument.CreateAttribute("DMPropertyType")
        typ_attr.InnerText = Me.GetType.ToString
        m_node.Attributes.Append(typ_attr)

        'return the node
        Return m_node
    End Function

    Public Overrides Function CreateParameter() As System.Data.OleDb.OleDbParameter
        ' The parameter is named by the last token of FieldName only.
        Dim oledb_param As OleDbParameter = New OleDbParameter(DataNode.GetLastToken(FieldName), OleDbType.VarBinary)

        ' Any array passes through, with Size set to its element count. Nothing or a non-array
        ' value is sent as DBNull with size 0.
        If TypeOf GetValue() Is Array Then
            Dim myarray As Array = CType(GetValue(), Array)
            oledb_param.Size = myarray.Length
            oledb_param.Value = myarray
        Else
            oledb_param.Size = 0
            oledb_param.Value = DBNull.Value
        End If

        Return oledb_param
    End Function

    Public Overrides Function IsDirty() As Boolean
        ' Reports a change on every call, whether or not the bytes differ.
        Return True
    End Function

    Public Overrides Function BuildValueText(ByVal cont As DataNode) As String
        ' The value is never rendered as text; only the '?' marker is returned.
        Return "?"
    End Function
End Class
