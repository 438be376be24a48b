' Holds a list of named feature settings stored as one XML setting value. The XML is parsed lazily
' into two parallel stores: a keyed Collection that keeps document order, and a Hashtable for
' lookup by name. The lookup methods call LoadOnDemand, so parsing happens once, on first access.
' Clear and ResetFeatures empty both stores but leave IsLoaded as it is, so the stored XML is not
' parsed again afterwards.
Option Explicit On
Option Strict On
Imports System.Xml

Imports priritra.Framework.ConfigurationManager

Friend NotInheritable Class FeatureSettings
    Inherits ConfigSetting
    Implements IEnumerable

    Protected Owner As SettingSource
    Protected ListName As String
    Protected Features As Collection
    Protected FeatureIndex As Hashtable
    Protected IsLoaded As Boolean

    Public Sub New(ByVal dbase As SettingSource, ByVal configtypename As String)
        MyBase.New(True)
        Features = New Collection
        FeatureIndex = New Hashtable
        Owner = dbase
        Me.ListName = configtypename
        Me.IsLoaded = False
        Me.ValueIsXml = True
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "FEATURELIST"
        End Get
    End Property

    Public Overrides Function getNewConfigKey() As ConfigKey
        Return New StaticConfigKey(True)
    End Function
    ''' <summary>
    ''' An empty setting value loads nothing but still marks the list loaded. Each Feature element
    ''' at any depth gets a 1-based position in document order, so the third Feature is built with
    ''' position 3.
    ''' </summary>
    Private Sub LoadFromXml()
        If Me.SettingValue.Length > 0 Then
            Dim Doc As New XmlDocument
            Doc.LoadXml(Me.SettingValue)

            Dim xNode As XmlNode
            Dim i As Integer = 0

            For Each xNode In Doc.SelectNodes("//Feature")

                If xNode.Name.ToUpper() = "FEATURE" Then
                    i = i + 1
                    Dim newfeature As New XmlConfigSetting(Owner, ListName, i, xNode)

                    ' A repeated feature name makes Hashtable.Add throw; the exception escapes and
                    ' IsLoaded stays False.
                    FeatureIndex.Add(newfeature.Name, newfeature)

                    Me.Features.Add(newfeature, newfeature.Name)
                End If
            Next
        End If
        Me.IsLoaded = True
    End Sub

    Private Sub LoadOnDemand()
        If Me.IsLoaded = False Then
            Me.LoadFromXml()
        End If
    End Sub

    ''' <summary>
    ''' Index is 1-based, as Collection items are; 0 or a value past the count throws.
    ''' </summary>
    Public Function GetFeature(ByVal Index As Integer) As XmlConfigSetting
        Me.LoadOnDemand()
        Return CType(Me.Features.Item(Index), XmlConfigSetting)
    End Function

    ''' <summary>
    ''' An empty name returns the first feature in document order, and throws if there is none.
    ''' Other names go to the Hashtable, which gives Nothing for an unknown name and, unlike the
    ''' Collection's keys, matches case exactly.
    ''' </summary>
    Public Function FindFeature(ByVal Name As String) As XmlConfigSetting
        Me.LoadOnDemand()

        Select Case Name
            Case ""
                Return CType(Me.Features.Item(1), XmlConfigSetting)

            Case Else

                Return CType(Me.FeatureIndex.Item(Name), XmlConfigSetting)
        End Select
    End Function

    Public Function ContainsFeature(ByVal Name As String) As Boolean
        Me.LoadOnDemand()
        Return Me.FeatureIndex.ContainsKey(Name)
    End Function
    Public Function GetFeatureCollection() As Collection
        Me.LoadOnDemand()
        Return Me.Features
    End Function
    Public Sub ResetFeatures()
        Me.FeatureIndex = New Hashtable
        Me.Features = New Collection
    End Sub

    Public Overrides Function GetSpecialInfo() As Object
        Dim tmplist As New List(Of String())

        For Each f As XmlConfigSetting In Me.GetFeatureCollection
            Dim record() As String = New String(2) {}
            record(0) = f.Name
            record(1) = f.Key
            record(2) = f.Value

            tmplist.Add(record)
        Next
        Return tmplist.ToArray
    End Function
    Public Overrides Sub Clear()
        Me.ResetFeatures()
    End Sub
    ''' <summary>
    ''' Expects at least five strings and passes indices 1, 2, 4 and 3, in that order. The entry
    ''' goes into the Collection only, without a key, so FindFeature and ContainsFeature cannot see
    ''' it, though Value and GetSpecialInfo include it.
    ''' </summary>
    Public Overrides Sub AddItem(ByVal value As Object)
        Dim vals As String() = CType(value, String())
        Dim newsource As New SettingSource
        newsource.Value = vals(0)

        Me.Features.Add(New XmlConfigSetting(Me.Owner, vals(1), vals(2), vals(4), vals(3)))
    End Sub
    ''' <summary>
    ''' Serializes the current Collection without loading it first. Each feature becomes Name, Value
    ''' and Key child elements under a Features root, so before any load this gives an empty
    ''' Features element.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            Dim doc As New XmlDocument
            Dim featurenode As XmlNode
            Dim keynode As XmlNode
            Dim namenode As XmlNode
            Dim valuenode As XmlNode
            doc.LoadXml("<Features></Features>")
            For Each f As XmlConfigSetting In Me.Features
                featurenode = doc.DocumentElement.AppendChild(doc.CreateNode(XmlNodeType.Element, "Feature", ""))
                namenode = featurenode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Name", ""))
                namenode.InnerText = f.Name

                valuenode = featurenode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Value", ""))
                valuenode.InnerText = f.Value

                keynode = featurenode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Key", ""))
                keynode.InnerText = f.Key

            Next
            Return doc.DocumentElement.OuterXml
        End Get
        Set(ByVal value As String)
            ' Only the base value changes; the stores and IsLoaded are kept, so a list already
            ' parsed keeps its old features.
            MyBase.Value = value
        End Set
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return Nothing
    End Function
End Class
