Friend NotInheritable Class DateTimeValue
    Inherits EntityField

    Public Sub New(ByVal a As String, ByVal b As DateTime)
        MyBase.New(a, b)
    End Sub

    ''' <summary>
    ''' Constructor to establish a DateTime object and load from the nascent XML document provided
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Xml.XmlNode)
        MyBase.New(a, b)
    End Sub

    Public Overrides Sub LoadFromXml(ByVal a As DbConnectionSettings, ByVal b As Xml.XmlNode)
        ' The field name comes from the node's namespace URI.
        Me.FieldName = b.NamespaceURI
        ' CDate parses using the current culture and throws InvalidCastException on empty or
        ' unparsable text.
        Me.SetValue(CDate(b.InnerText))
    End Sub

    ''' <summary>
    ''' Returns a copy of the implementing object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CloneForParent(ByVal a As DataNode) As EntityField
        ' The copy is made through an XML round trip, so it passes through LoadFromXml and CDate
        ' again.
        Return New DateTimeValue(a.Owner, Me.ToXmlNode())
    End Function

    ''' <summary>
    ''' Internal function used to create a string of date number values which is sortable from the date provided
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatCompactDate(ByVal a As DateTime) As String
        ' Zero padding keeps string order equal to date order. For example, year 987, month 3, day
        ' 5 gives "09870305".
        Dim cja As String = a.Year.ToString.PadLeft(4, "0"c)
        Dim cjb As String = a.Month.ToString.PadLeft(2, "0"c)
        Dim cjc As String = a.Day.ToString.PadLeft(2, "0"c)
        Dim cjr As String = cja & cjb & cjc
        Return cjr
    End Function

    Public Overrides Function GetValueText() As String
        Dim dt As Object = Me.GetValue()
        ' A missing value formats as an empty string.
        If dt Is Nothing Then Return ""
        Return FormatShortDate(CDate(dt))
    End Function

    ''' <summary>
    ''' Returns the date in short date format.
    ''' </summary>
    Public Shared Function FormatShortDate(ByVal a As DateTime) As String
        ' The output follows the current culture, so it varies between servers and is not meant
        ' for storage.
        Return a.ToShortDateString()
    End Function

    ''' <summary>
    ''' Returns the formatted SQL string value.
    ''' </summary>
    ''' <param name="parent">The parent namespace object.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function BuildValueText(ByVal parent As DataNode) As String
        Dim rx As DateTime
        Dim res As String
        If Me.GetValue() Is Nothing Then
            res = "null"
        Else
            If TypeOf (Me.GetValue()) Is Date Then
                rx = CDate(Me.GetValue())
            End If
            If parent.Owner.Provider = DbConnectionSettings.ProviderKind.Access Then
                ' Access literal in month/day/year order with no padding: month 3, day 5 gives
                ' "#3/5/yyyy#". The time part is dropped.
                res = "#" & rx.Month & "/" & rx.Day & "/" & rx.Year & "#"
            Else
                ' CONVERT style 112 expects yyyymmdd. Month and day are padded but the year is
                ' not, so the year must have four digits. The time part is dropped.
                res = "CONVERT(datetime,'" & rx.Year & rx.Month.ToString.PadLeft(2, "0"c) & rx.Day.ToString.PadLeft(2, "0"c) & "',112)"
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns the current date.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCurrentTime() As DateTime
        ' Returns the server's local time, not UTC.
        Return DateTime.Now
    End Function
End Class
