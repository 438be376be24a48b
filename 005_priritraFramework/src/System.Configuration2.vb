' Holds the database connection options stored as one XML setting value and parses them lazily
' into a Collection keyed by each option's Key. The lookup methods call LoadOnDemand, so parsing
' happens once, on first access. The Value getter writes the Collection back out, without loading
' first, as Tag, Name and Connection elements under a Databases root. Clear and ResetDatabases
' replace the Collection but keep IsLoaded, so the stored XML is not parsed again.
Imports System.Xml

Imports priritra.Framework.ConfigurationManager

#Region "Database Option Enumerated Object"
Friend NotInheritable Class DatabaseSettings
    Inherits ConfigSetting
    Protected Databases As Collection
    Protected IsLoaded As Boolean
    Public Sub New()
        MyBase.New(False)
        Databases = New Collection
        IsLoaded = False
        Me.ValueIsXml = True
    End Sub
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "DATABASE"
        End Get
    End Property
    Public Overrides Function getNewConfigKey() As ConfigKey
        Return New StaticConfigKey(True)
    End Function

    ''' <summary>
    ''' An empty setting value loads nothing yet marks the list loaded. Each Database element at any
    ''' depth gets a 1-based position in document order. Two options with the same Key make
    ''' Collection.Add throw, which leaves IsLoaded False.
    ''' </summary>
    Private Sub LoadFromXml()
        If Me.SettingValue.Length > 0 Then
            Dim Doc As New XmlDocument
            Doc.LoadXml(Me.SettingValue)

            Dim xNode As XmlNode
            Dim i As Integer = 0

            For Each xNode In Doc.SelectNodes("//Database")
                If xNode.Name.ToUpper = "DATABASE" Then
                    i = i + 1
                    Dim cfgDatabase As New DbConnectionSettings(i, xNode)
                    Me.Databases.Add(cfgDatabase, cfgDatabase.Key)
                End If
            Next
        End If
        Me.IsLoaded = True
    End Sub

    Private Sub LoadOnDemand()
        If Not Me.IsLoaded Then
            Me.LoadFromXml()
        End If
    End Sub

    ''' <summary>
    ''' Index is 1-based; 0 or a value past the count throws.
    ''' </summary>
    Public Function GetDatabase(ByVal Index As Integer) As DbConnectionSettings
        Me.LoadOnDemand()
        Return CType(Me.Databases.Item(Index), DbConnectionSettings)
    End Function

    ''' <summary>
    ''' An empty name returns the first option; otherwise the name is matched against the Collection
    ''' keys, which ignore case. Any failure, including a missing key, an empty list or bad XML met
    ''' while loading, is rethrown as a FlaggedException that names the option.
    ''' </summary>
    Public Function FindDatabase(ByVal Name As String) As DbConnectionSettings
        Try
            Me.LoadOnDemand()
            Select Case Name
                Case ""
                    Return CType(Me.Databases.Item(1), DbConnectionSettings)
                Case Else
                    Return CType(Me.Databases.Item(Name), DbConnectionSettings)
            End Select
        Catch ex As Exception
            Throw New FlaggedException(True, "Invalid database option " & Name, ex)
        End Try
    End Function
    Public Function GetDatabaseCollection() As Collection
        Me.LoadOnDemand()
        Return Databases
    End Function
    Public Overrides Sub Clear()
        Me.ResetDatabases()
    End Sub
    Public Sub ResetDatabases()
        Me.Databases = New Collection
    End Sub
    ''' <summary>
    ''' Expects at least three strings: key, name, connection string. The entry is added without a key, so
    ''' FindDatabase cannot find it by name.
    ''' </summary>
    Public Overrides Sub AddItem(ByVal value As Object)
        Dim vals() As String = CType(value, String())

        Me.Databases.Add(New DbConnectionSettings(vals(0), vals(1), vals(2)))
    End Sub
    ''' <summary>
    ''' Each entry is a three-string array of key, name and connection string.
    ''' </summary>
    Public Overrides Function GetSpecialInfo() As Object
        Dim tmplist As New List(Of String())
        For Each d As DbConnectionSettings In Me.GetDatabaseCollection()
            Dim retstring() As String = New String(2) {}
            retstring(0) = d.Key
            retstring(1) = d.Name
            retstring(2) = d.GetConnectionString()
            tmplist.Add(retstring)
        Next
        Return tmplist.ToArray()
    End Function

    ''' <summary>
    ''' Keeps the options whose ProcessEnabled is True, in collection order; an empty list gives an
    ''' empty array.
    ''' </summary>
    Public Function GetActiveDatabases() As DbConnectionSettings()
        Dim newlist As New List(Of DbConnectionSettings)

        For Each n As DbConnectionSettings In Me.GetDatabaseCollection
            If n.ProcessEnabled = True Then
                newlist.Add(n)
            End If
        Next

        Return newlist.ToArray()
    End Function

    Public Overrides Property Value() As String
        Get
            Dim doc As New XmlDocument
            Dim dbnode As XmlNode
            Dim tagnode As XmlNode
            Dim namenode As XmlNode
            Dim connectionnode As XmlNode
            doc.LoadXml("<Databases></Databases>")
            For Each d As DbConnectionSettings In Me.Databases
                dbnode = doc.DocumentElement.AppendChild(doc.CreateNode(XmlNodeType.Element, "Database", ""))
                tagnode = dbnode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Tag", ""))
                tagnode.InnerText = d.Key
                namenode = dbnode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Name", ""))
                namenode.InnerText = d.Name
                connectionnode = dbnode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Connection", ""))
                connectionnode.InnerText = d.GetConnectionString()
            Next
            Return doc.DocumentElement.OuterXml
        End Get
        Set(ByVal value As String)
            MyBase.Value = value
        End Set
    End Property
End Class
#End Region
