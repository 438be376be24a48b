''' <summary>
''' An integer-valued EntityField that can be rebuilt from XML. LoadFromXml takes the field name
''' from the node's namespace URI and the value from its inner text. CloneForParent round-trips the
''' field through ToXmlNode and the XML constructor.
''' </summary>
Friend NotInheritable Class XmlFieldValue
  Inherits EntityField

  Public Sub New(ByVal ns As String, ByVal theValue As Integer)
    MyBase.New(ns, CObj(theValue))
  End Sub

  Public Sub New(ByVal p_cmp As DbConnectionSettings, ByVal theNode As Xml.XmlNode)
    MyBase.New(p_cmp, theNode)
  End Sub

  Public Overrides Sub LoadFromXml(ByVal p_cmp As DbConnectionSettings, ByVal theNode As Xml.XmlNode)

    Me.FieldName = theNode.NamespaceURI
    ' CInt throws InvalidCastException if the inner text is not numeric.
    Me.SetValue(CInt(theNode.InnerText))

  End Sub

  Public Overrides Function CloneForParent(ByVal parent As DataNode) As EntityField
    Return New XmlFieldValue(parent.Owner, Me.ToXmlNode)
  End Function

  Public Overrides Function BuildValueText(ByVal parent As DataNode) As String

    ' A value of Nothing is written as the literal text "null".
    If Me.GetValue Is Nothing Then Return "null"

    Return Me.GetValue.ToString

  End Function

End Class
