''' <summary>
''' List of sec_user rows ordered by surname, then firstnames. Each constructor adds at most one
''' condition to the query.
''' </summary>
Friend NotInheritable Class SecUserList
    Inherits EntityList

    Friend Enum SecUserKeyType
        LoginId
    End Enum

    ''' <summary>
    ''' Retrieves the list of users
    ''' </summary>
    ''' <param name="connection">An instance of the system object for this user's reference</param>
    ''' <param name="listName">The name of the list (typically refering to its source code or screen name e.g. 'AccessGroup'</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal listName As String)
        MyBase.New(connection, listName, "sec_user", "surname", LoadMode.Yes, "firstnames", LoadMode.Yes)

    End Sub


    ''' <summary>
    ''' Constructor designed for bus unit access groups select and other lists
    ''' </summary>
    ''' <param name="connection">An instance of the system object for this user's reference</param>
    ''' <param name="listName">The name of the list (typically refering to its source code or screen name e.g. 'AccessGroup'</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal listName As String, ByVal businessUnits As EntityList)
        MyBase.New(connection, listName, "sec_user", "surname", LoadMode.Yes, "firstnames", LoadMode.Yes)
        Me._queryBuilder.AppendInClause("bus_unit_id", businessUnits)

    End Sub

    ''' <summary>
    ''' Used to retrieve an instance of the object based on its key 
    ''' </summary>
    ''' <param name="connection">An instance of the system object for this user's reference</param>
    ''' <param name="listName">The name of the list (typically refering to its source code or screen name e.g. 'AccessGroup'</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal listName As String, ByVal userId As Integer)
        MyBase.New(connection, listName, "sec_user", "surname", LoadMode.Yes, "firstnames", LoadMode.Yes)
        ' Restricts the list to the single user_id passed in.
        Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, New XmlFieldValue("dummy", userId))

    End Sub

    ''' <summary>
    ''' Constructor designed for get by key with key used etc..
    ''' </summary>
    ''' <param name="connection">An instance of the system object for this user's reference</param>
    ''' <param name="listName">The name of the list (typically refering to its source code or screen name e.g. 'AccessGroup'</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal listName As String, ByVal keyType As SecUserKeyType, ByVal keyValue As String)
        MyBase.New(connection, listName, "sec_user", "surname", LoadMode.Yes, "firstnames", LoadMode.Yes)
        ' Only LoginId is supported. Any other value throws, so a new SecUserKeyType member needs
        ' a case here.
        Select Case keyType
            Case SecUserKeyType.LoginId
                Me._queryBuilder.AddCondition("login", CompareOperator.Equals, New TextProperty("dummy", keyValue))
            Case Else
                Throw New Exception("This type of key type not supported by secUserList " & keyType.ToString)
        End Select

    End Sub

    Public Sub FilterActiveUsers()

        ' Keeps only rows whose active value is exactly "Y".
        Me._queryBuilder.AddCondition("active", CompareOperator.Equals, New TextProperty("dummy", "Y"))

    End Sub


    Public Sub FilterGuestUser()

        ' The guest account is the row whose login is "GUEST".
        Me._queryBuilder.AddCondition("login", CompareOperator.Equals, New TextProperty("dummy", "GUEST"))

    End Sub

    Protected Overrides Function CreateEntity(ByVal reader As IDataReader) As DataFieldBase
        Return New UserRecord(Me._database, reader)
    End Function

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New UserRecord(Me._database)
    End Function

    ''' <summary>
    ''' The copy is built with only the connection and namespace, so it carries none of this list's
    ''' filters.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New SecUserList(Me._database, Me._xmlNamespace)
    End Function

    ''' <summary>
    ''' List entries are keyed by the hashed sec_user user_id.
    ''' </summary>
    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("sec_user", "user_id")

    End Function


End Class
