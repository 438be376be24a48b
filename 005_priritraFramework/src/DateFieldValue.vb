' Date Conversions

Imports System.Xml

' Definition of Class DateFieldValue
Friend NotInheritable Class DateFieldValue
    Inherits EntityField


#Region "Constructors"

    ' Constructor New
    Public Sub New(ByVal srcWf As String, ByVal dtVal As Date)

        MyBase.New(srcWf, dtVal)

    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal xn As XmlNode)

        MyBase.New(settings, xn)

    End Sub

#End Region

#Region "Overrides"

    ' Initialise Property
    Public Overrides Sub LoadFromXml(ByVal settings As DbConnectionSettings, ByVal xn As XmlNode)
        ' The field name comes from the node's namespace URI. CDate parses the inner text and
        ' throws InvalidCastException if it is not a date.
        Me.FieldName = xn.NamespaceURI
        Me.SetValue(CDate(xn.InnerText))
    End Sub
    ' Clone for the given parent
    Public Overrides Function CloneForParent(ByVal wfO As DataNode) As EntityField
        ' Copies by serialising to XML and rebuilding with the new parent's Owner settings.
        Return New DateFieldValue(wfO.Owner, Me.ToXmlNode())
    End Function
    ' Convert date value to SQL text
    Public Overrides Function BuildValueText(ByVal oO As DataNode) As String
        Dim dtVal As Date

        ' A missing value becomes the unquoted SQL literal null.
        If Me.GetValue() Is Nothing Then
            Return "null"
        End If
        ' A value that is not a Date leaves dtVal at Date.MinValue.
        If TypeOf (Me.GetValue()) Is Date Then
            dtVal = CDate(Me.GetValue())
        End If

        If oO.Owner.Provider = DbConnectionSettings.ProviderKind.ADOMS Then
            ' Hash-delimited literal with month, day and time parts padded to two digits, so month
            ' 3 and minute 7 become 03 and 07.
            Return String.Concat("#", dtVal.Month.ToString("00"), "/", dtVal.Day.ToString("00"),
              "/", dtVal.Year, " ", dtVal.Hour.ToString("00"), ":", dtVal.Minute.ToString("00"), ":", dtVal.Second.ToString("00"),
              "#")
        ElseIf oO.Owner.Provider = DbConnectionSettings.ProviderKind.ADOSQL Then
            ' No padding here, so month 3 and minute 7 stay as 3 and 7 inside the style-120 text.
            Return String.Concat("CONVERT(datetime,'", dtVal.Year, "-", dtVal.Month, "-", dtVal.Day,
              " ", dtVal.Hour, ":", dtVal.Minute, ":", dtVal.Second, "',120)")
        Else
            ' Any other provider throws.
            Throw New Exception("Unsupported data connection")
        End If
    End Function

#End Region


End Class
