' A base for fields that hand value rendering to a per-record field built by a subclass.
' BuildValueText goes through GetCachedField. GetCachedField asks the subclass for a cache key and
' reuses the field stored under that key, or calls CreateField and stores the result.
Imports System.Xml

Friend MustInherit Class CachedFieldBase
    Inherits EntityField

    Public _cacheEnabled As Boolean = True
    Protected _cache As New Hashtable()

    Protected MustOverride Function CreateField(ByVal record As DataNode) As EntityField
    Protected MustOverride Function GetCacheKey(ByVal record As DataNode) As String

    Public Sub New(ByVal name As String, ByVal cacheEnabled As Boolean)
        MyBase.New(name, New Object())
        _cacheEnabled = cacheEnabled
    End Sub

    Public Function GetCachedField(ByVal record As DataNode) As EntityField
        Dim createNew As Boolean = True
        Dim field As EntityField = Nothing
        If _cacheEnabled Then
            Dim key As String = GetCacheKey(record)
            If _cache.ContainsKey(key) Then
                field = CType(_cache(key), EntityField)
                createNew = False
            End If
        End If
        If createNew Then
            field = CreateField(record)
            If _cacheEnabled Then
                ' Once the cache holds more than 100 entries it is replaced wholesale rather than
                ' trimmed, so it never grows past 101 entries.
                If _cache.Count > 100 Then
                    _cache = New Hashtable()
                End If
                ' GetCacheKey is called a second time here, so it must return the same key for the
                ' same record.
                _cache.Add(GetCacheKey(record), field)
            End If
        End If
        Return field
    End Function

    Public Overrides Sub LoadFromXml(ByVal settings As DbConnectionSettings, ByVal node As XmlNode)
    End Sub

    Public Overrides Function CloneForParent(ByVal parent As DataNode) As EntityField
        ' The same instance is returned for every parent, so all parents share one cache.
        Return Me
    End Function

    Public Overrides Function BuildValueText(ByVal record As DataNode) As String
        Return GetCachedField(record).BuildValueText(record)
    End Function

End Class
