''' <summary>
''' Looks up a child element's text by key after lower-casing it and removing spaces; with several
''' matches the last wins, and no match returns an empty string.
''' </summary>
Friend Class XmlChildReader

    Protected _node As System.Xml.XmlNode

    Public Sub New(ByVal element As System.Xml.XmlNode)
        _node = element
    End Sub

    Public Function GetChildValue(ByVal a_key As String) As String

        Dim x As System.Xml.XmlNode
        Dim sTarget As String
        sTarget = a_key.ToLower.Replace(" ", "")
        Dim sResult As String = ""

        For Each x In _node.ChildNodes
            If x.Name = sTarget Then sResult = x.InnerText()
        Next x

        Return sResult
    End Function
End Class
