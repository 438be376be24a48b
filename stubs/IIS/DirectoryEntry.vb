' Stand-in for System.DirectoryServices.DirectoryEntry, DirectoryEntries and PropertyValueCollection
' as the Setup Assistant uses them on the IIS metabase (ADSI paths IIS://localhost/W3SVC...). IIS
' cannot be had here, so the metabase is an XML file: sites (IIsWebServer: ServerComment,
' ServerBindings, ServerState), virtual directories (IIsWebVirtualDir: Path, access and
' authentication flags, AppFriendlyName, DefaultDoc, AppRoot) and what CreateNewSite, Start and
' AppCreate did. The file is the IIS_METABASE environment variable, else
' <CommonApplicationData>/IIS/MetaBase.xml (under Mono /usr/share/IIS/MetaBase.xml); IIS counts as
' installed when it holds W3SVC (stubs/IIS/MetaBase.xml is a fresh one). Properties a node does
' not set are read from the nearest parent, as the metabase inherits them; AuthAnonymous,
' AuthBasic and AuthNTLM are the bits 1, 2 and 4 of AuthFlags.
' Only IIS:// paths and the members the code calls are given. Compiled as source into the Setup
' Assistant, which does not reference System.DirectoryServices.dll.

Namespace Global.System.DirectoryServices

    Public Class DirectoryEntry
        Implements IDisposable

        Private Const Prefix As String = "IIS://localhost"

        Private ReadOnly _path As String
        Private _document As Xml.XmlDocument
        Private _node As Xml.XmlElement

        Public Sub New(ByVal path As String)
            _path = path
        End Sub

        Private Sub New(ByVal path As String, ByVal document As Xml.XmlDocument, ByVal node As Xml.XmlElement)
            _path = path
            _document = document
            _node = node
        End Sub

        Public Shared Function Exists(ByVal path As String) As Boolean
            Return Find(Metabase.Load(), path) IsNot Nothing
        End Function

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Node.GetAttribute("Name")
            End Get
        End Property

        Public ReadOnly Property SchemaClassName() As String
            Get
                Return Node.GetAttribute("Class")
            End Get
        End Property

        Public ReadOnly Property Children() As DirectoryEntries
            Get
                Return New DirectoryEntries(Me)
            End Get
        End Property

        Public ReadOnly Property Properties(ByVal propertyName As String) As PropertyValueCollection
            Get
                Return New PropertyValueCollection(Node, propertyName)
            End Get
        End Property

        ''' <summary>The ADSI methods of IIS that the Setup Assistant invokes.</summary>
        Public Function Invoke(ByVal methodName As String, ByVal ParamArray args() As Object) As Object
            Select Case methodName.ToUpperInvariant()
                Case "CREATENEWSITE"
                    ' (ServerComment, ServerBindings(), root path): the new site's id; IIS saves at once.
                    Dim id As Integer = 1
                    For Each site As Xml.XmlElement In Node.SelectNodes("Entry")
                        Dim existing As Integer
                        If Integer.TryParse(site.GetAttribute("Name"), existing) AndAlso existing >= id Then id = existing + 1
                    Next
                    Dim siteNode As Xml.XmlElement = Metabase.AddEntry(Node, id.ToString(), "IIsWebServer")
                    Metabase.SetValues(siteNode, "ServerComment", New Object() {args(0)})
                    Metabase.SetValues(siteNode, "ServerBindings", CType(args(1), Object()))
                    Metabase.SetValues(siteNode, "ServerState", New Object() {4})
                    Dim root As Xml.XmlElement = Metabase.AddEntry(siteNode, "ROOT", "IIsWebVirtualDir")
                    Metabase.SetValues(root, "Path", New Object() {args(2)})
                    Metabase.Save(Document)
                    Return id
                Case "START"
                    Metabase.SetValues(Node, "ServerState", New Object() {2})
                    Metabase.Save(Document)
                    Return Nothing
                Case "APPCREATE"
                    ' AppCreate(InProcFlag): the directory becomes an application root.
                    Metabase.SetValues(Node, "AppRoot", New Object() {"/LM" & _path.Substring(Prefix.Length)})
                    Metabase.SetValues(Node, "AppIsolated", New Object() {If(CBool(args(0)), 0, 1)})
                    Return Nothing
                Case Else
                    ' Any other method name throws NotSupportedException in this stub, whereas
                    ' System.DirectoryServices passes whatever method name it is given on to the
                    ' ADSI object.
                    Throw New NotSupportedException("The IIS stand-in has no method " & methodName & ".")
            End Select
        End Function

        Public Sub CommitChanges()
            Metabase.Save(Document)
        End Sub

        ''' <summary>Drops uncommitted changes by reading the metabase again.</summary>
        Public Sub RefreshCache()
            _document = Nothing
            _node = Nothing
            Load()
        End Sub

        ''' <summary>
        ''' Close does nothing in this stub, so Dispose does nothing either; the
        ''' System.DirectoryServices class releases its ADSI object and its property cache here.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend ReadOnly Property Document() As Xml.XmlDocument
            Get
                Load()
                Return _document
            End Get
        End Property

        ''' <summary>The metabase node of this path, read when first needed.</summary>
        Friend ReadOnly Property Node() As Xml.XmlElement
            Get
                Load()
                Return _node
            End Get
        End Property

        Private Sub Load()
            If _node Is Nothing Then
                _document = Metabase.Load()
                _node = Find(_document, _path)
                If _node Is Nothing Then
                    _document = Nothing
                    Throw New Runtime.InteropServices.COMException("The system cannot find the path specified. (" & _path & ")", &H80070003)
                End If
            End If
        End Sub

        Friend Function Child(ByVal node As Xml.XmlElement) As DirectoryEntry
            Return New DirectoryEntry(_path.TrimEnd("/"c) & "/" & node.GetAttribute("Name"), _document, node)
        End Function

        Private Shared Function Find(ByVal document As Xml.XmlDocument, ByVal path As String) As Xml.XmlElement
            If document Is Nothing Then Return Nothing
            If Not path.StartsWith(Prefix & "/", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("The IIS stand-in serves IIS://localhost paths only: " & path)
            End If
            Dim node As Xml.XmlElement = document.DocumentElement
            For Each part As String In path.Substring(Prefix.Length + 1).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                node = Metabase.ChildNamed(node, part)
                If node Is Nothing Then Return Nothing
            Next
            Return node
        End Function
    End Class

    Public Class DirectoryEntries
        Implements IEnumerable

        Private ReadOnly _parent As DirectoryEntry

        Friend Sub New(ByVal parent As DirectoryEntry)
            _parent = parent
        End Sub

        ''' <summary>A new child; it is saved with the next CommitChanges.</summary>
        Public Function Add(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
            If Metabase.ChildNamed(_parent.Node, name) IsNot Nothing Then
                Throw New Runtime.InteropServices.COMException("Cannot create a file when that file already exists. (" & name & ")", &H800700B7)
            End If
            Return _parent.Child(Metabase.AddEntry(_parent.Node, name, schemaClassName))
        End Function

        Public Sub Remove(ByVal entry As DirectoryEntry)
            Dim node As Xml.XmlElement = Metabase.ChildNamed(_parent.Node, entry.Name)
            If node IsNot Nothing Then _parent.Node.RemoveChild(node)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New ArrayList
            For Each node As Xml.XmlElement In _parent.Node.SelectNodes("Entry")
                list.Add(_parent.Child(node))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class PropertyValueCollection
        Implements IEnumerable

        Private ReadOnly _node As Xml.XmlElement
        Private ReadOnly _name As String

        Friend Sub New(ByVal node As Xml.XmlElement, ByVal name As String)
            _node = node
            _name = name
        End Sub

        ''' <summary>Nothing, the one value, or an array of them.</summary>
        Public ReadOnly Property Value() As Object
            Get
                ' Value has no setter in this stub, while the System.DirectoryServices property
                ' can also be set; writes go through Item instead.
                Dim values As ArrayList = Metabase.GetValues(_node, _name)
                If values.Count = 0 Then Return Nothing
                If values.Count = 1 Then Return values(0)
                Return values.ToArray()
            End Get
        End Property

        ''' <summary>Setting the first value of an empty property adds it.</summary>
        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Metabase.GetValues(_node, _name)(index)
            End Get
            Set(ByVal value As Object)
                Dim values As ArrayList = Metabase.GetValues(_node, _name)
                ' Setting the index one past the last value appends in this stub, where the
                ' System.DirectoryServices collection, a CollectionBase, throws
                ' ArgumentOutOfRangeException for that index.
                If index = values.Count Then values.Add(value) Else values(index) = value
                Metabase.SetValues(_node, _name, values.ToArray())
            End Set
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Metabase.GetValues(_node, _name).GetEnumerator()
        End Function
    End Class

    ''' <summary>The metabase file: nested Entry elements (Name, Class) holding Property elements
    ''' (Name) of Value elements (Type).</summary>
    Friend NotInheritable Class Metabase

        Private Shared ReadOnly AuthBits As String() = {"AuthAnonymous", "AuthBasic", "AuthNTLM"}

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property FilePath() As String
            Get
                Dim file As String = Environment.GetEnvironmentVariable("IIS_METABASE")
                If String.IsNullOrEmpty(file) Then
                    file = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IIS"), "MetaBase.xml")
                End If
                Return file
            End Get
        End Property

        ''' <summary>The metabase, or Nothing when IIS is not installed.</summary>
        Friend Shared Function Load() As Xml.XmlDocument
            If Not IO.File.Exists(FilePath) Then Return Nothing
            Dim document As New Xml.XmlDocument
            document.Load(FilePath)
            Return document
        End Function

        Friend Shared Sub Save(ByVal document As Xml.XmlDocument)
            document.Save(FilePath)
        End Sub

        Friend Shared Function ChildNamed(ByVal node As Xml.XmlElement, ByVal name As String) As Xml.XmlElement
            For Each child As Xml.XmlElement In node.SelectNodes("Entry")
                If String.Equals(child.GetAttribute("Name"), name, StringComparison.OrdinalIgnoreCase) Then Return child
            Next
            Return Nothing
        End Function

        Friend Shared Function AddEntry(ByVal parent As Xml.XmlElement, ByVal name As String, ByVal schemaClassName As String) As Xml.XmlElement
            Dim entry As Xml.XmlElement = parent.OwnerDocument.CreateElement("Entry")
            entry.SetAttribute("Name", name)
            entry.SetAttribute("Class", schemaClassName)
            parent.AppendChild(entry)
            Return entry
        End Function

        Friend Shared Function GetValues(ByVal node As Xml.XmlElement, ByVal name As String) As ArrayList
            Dim bit As Integer = Array.IndexOf(AuthBits, name)
            If bit >= 0 Then
                Dim flags As ArrayList = GetValues(node, "AuthFlags")
                Dim authFlags As Integer = If(flags.Count = 0, 0, CInt(flags(0)))
                Return New ArrayList(New Object() {(authFlags And (1 << bit)) <> 0})
            End If
            ' An unset property is inherited from the nearest parent that sets it.
            Dim owner As Xml.XmlNode = node
            While TypeOf owner Is Xml.XmlElement
                Dim prop As Xml.XmlElement = PropertyNode(CType(owner, Xml.XmlElement), name)
                If prop IsNot Nothing Then
                    Dim values As New ArrayList
                    For Each value As Xml.XmlElement In prop.SelectNodes("Value")
                        values.Add(Convert.ChangeType(value.InnerText, Type.GetType(value.GetAttribute("Type")), Globalization.CultureInfo.InvariantCulture))
                    Next
                    Return values
                End If
                owner = owner.ParentNode
            End While
            Return New ArrayList
        End Function

        Friend Shared Sub SetValues(ByVal node As Xml.XmlElement, ByVal name As String, ByVal values As Object())
            Dim bit As Integer = Array.IndexOf(AuthBits, name)
            If bit >= 0 Then
                Dim flags As ArrayList = GetValues(node, "AuthFlags")
                Dim authFlags As Integer = If(flags.Count = 0, 0, CInt(flags(0)))
                If CBool(values(0)) Then authFlags = authFlags Or (1 << bit) Else authFlags = authFlags And Not (1 << bit)
                SetValues(node, "AuthFlags", New Object() {authFlags})
                Return
            End If
            Dim prop As Xml.XmlElement = PropertyNode(node, name)
            If prop Is Nothing Then
                prop = node.OwnerDocument.CreateElement("Property")
                prop.SetAttribute("Name", name)
                node.InsertBefore(prop, node.SelectSingleNode("Entry"))
            End If
            prop.RemoveAll()
            prop.SetAttribute("Name", name)
            For Each value As Object In values
                Dim element As Xml.XmlElement = node.OwnerDocument.CreateElement("Value")
                element.SetAttribute("Type", value.GetType().FullName)
                element.InnerText = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                prop.AppendChild(element)
            Next
        End Sub

        Private Shared Function PropertyNode(ByVal node As Xml.XmlElement, ByVal name As String) As Xml.XmlElement
            For Each prop As Xml.XmlElement In node.SelectNodes("Property")
                If String.Equals(prop.GetAttribute("Name"), name, StringComparison.OrdinalIgnoreCase) Then Return prop
            Next
            Return Nothing
        End Function
    End Class

End Namespace
