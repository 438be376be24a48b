''' <summary>
''' A data node for app_user_access rows. The one-argument constructor makes a collection, and the
''' reader constructor makes a single row loaded from the reader. The key is app_id plus user_id,
''' with no alternate segments, and the source tag is the decoded user_id. OnItemAdded registers
''' application-name and user-name lookups. OnSaved adds a SecUserLookup child over the virtual
''' "active" column. IsActive reads that virtual column and returns True only for "Y", so a missing
''' value reads as inactive.
''' </summary>
Friend NotInheritable Class UserAccessTable
    Inherits DataNode

    Public Sub New(ByVal a_objSession As DbConnectionSettings)
        MyBase.New(a_objSession)
        State = RecordState.Collection
    End Sub
    Public Sub New(ByVal a_objSession As DbConnectionSettings, ByVal a_objDR As IDataReader)
        MyBase.New(a_objSession)
        State = RecordState.DataRow
        LoadFromReader(a_objDR)
    End Sub

    Public Overrides Function GetKind() As String
        Return "User Access"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "app_user_access"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return GetDecodedString("user_id")

    End Function

    Public Overrides Function GetPathParts() As String()
        Dim strPrimaryKey(1) As String
        strPrimaryKey(0) = "app_id"
        strPrimaryKey(1) = "user_id"
        Return strPrimaryKey
    End Function

    Public Overrides Function GetPathSegments() As String()
        Dim strAlternateKey(-1) As String
        Return strAlternateKey
    End Function

    Public Overrides Sub OnItemAdded()
        RegisterDefinition(New ApplicationNameLookup(GetQualifiedName("app_id")))
        RegisterDefinition(New UserNameLookup(GetQualifiedName("user_id")))
    End Sub

    Public Overrides Sub OnSaved()
        AddChild(New SecUserLookup(DataNode.QualifyVirtual(GetItemName(), "active")))
    End Sub

    Public Function IsActive() As Boolean
        Return GetStringOrEmpty(DataNode.QualifyVirtual(GetItemName(), "active")) = "Y"
    End Function

    Public Overrides Sub OnInitialized()
        Return
    End Sub

End Class
