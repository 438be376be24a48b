' Holds a decimal column value for an entity, reading it from XML and writing it to OLE DB as a
' positional Decimal parameter. Cloning for another entity round-trips through ToXmlNode and the
' XML constructor. IsDirty always reports a change.
Imports System.Data.OleDb
Imports System.Xml

Friend NotInheritable Class DecimalField
    Inherits EntityField

    Public Sub New(ByVal strPrefix As String, ByVal decInitialValue As System.Nullable(Of Decimal))
        MyBase.New(strPrefix, decInitialValue)
    End Sub

    Public Sub New(ByVal bd As DbConnectionSettings, ByVal xmlData As XmlNode)
        MyBase.New(bd, xmlData)
    End Sub

    ''' <summary>
    ''' Populates the dataField from an XML node
    ''' </summary>
    Public Overrides Sub LoadFromXml(ByVal bd As DbConnectionSettings, ByVal xmlData As XmlNode)
        ' The field name is taken from the node's namespace URI, and CDec throws if the inner text
        ' is not a number.
        Me.FieldName = xmlData.NamespaceURI
        Me.SetValue(CDec(xmlData.InnerText))
    End Sub

    Public Overrides Function CloneForParent(ByVal entity As DataNode) As EntityField
        Return New DecimalField(entity.Owner, Me.ToXmlNode())
    End Function

    Public Overrides Function IsDirty() As Boolean
        Return True
    End Function

    Public Overrides Function CreateParameter() As OleDbParameter
        Dim val As Decimal

        ' The parameter is named after the last token of the qualified field name and declared
        ' with size 24.
        Dim result As New OleDbParameter(DataNode.GetLastToken(Me.FieldName), OleDbType.Decimal, 24)
        ' Nothing, or text that does not parse such as "abc", is sent as DBNull with size 0; a
        ' Decimal passes through unchanged, and parsable text such as "12.5" is converted.
        If GetValue() Is Nothing Then
            result.Size = 0
            result.Value = DBNull.Value
        Else
            If TypeOf GetValue() Is Decimal Then
                result.Value = GetValue()
            ElseIf Decimal.TryParse(GetValue().ToString(), val) Then
                result.Value = val
            Else
                result.Size = 0
                result.Value = DBNull.Value
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Retrieves the parameter placeholder to use in the parameterized SQL statement for this datafield
    ''' </summary>
    Public Overrides Function BuildValueText(ByVal entity As DataNode) As String
        ' OLE DB parameters are positional, so this "?" has to line up with the order in which
        ' CreateParameter results are added.
        Return "?"
    End Function
End Class
