' Holds a list of sec_key rows as SecurityKeyEntry items. The constructors narrow the query and
' pick one of two modes. Mode C matches keys by namespace and reference, or applies no filter at
' all. Mode D matches keys of lock type "D" on a given lock namespace and reference, for either
' one user or the user's valid groups. After loading, OnEntityLoaded fills a missing key_ns in
' mode C based on the key kind. CreateInstance builds a copy through the first constructor, so the
' copy keeps the database, namespace and kind but no query conditions, and it is always in mode C.
Imports System.Data.SqlClient
Imports System.Web

Friend NotInheritable Class FunctionKeyCollection
    Inherits EntityList

    Public Enum FunctionKeyKind
        User
        Group
        ''' <summary>
        ''' Standard has the same value as User, so code that checks the kind treats Standard
        ''' exactly as User.
        ''' </summary>
        Standard = User
    End Enum

    Public Enum FunctionKeyScope
        UserTypes
        GroupTypes
        ''' <summary>
        ''' All has the same value as UserTypes, so passing All to the lock constructor follows the
        ''' UserTypes branch.
        ''' </summary>
        All = UserTypes
    End Enum

    Public Enum KeyMode
        C
        D
    End Enum

    Protected _securityKeyKind As FunctionKeyKind
    ''' <summary>
    ''' Set only by the lock-based constructor.
    ''' </summary>
    Protected _lockSource As FunctionKeyScope
    Protected _keyMode As KeyMode

    Public Sub New(ByVal objPB As DbConnectionSettings, ByVal strMainTable As String, ByVal aclSetup As FunctionKeyKind)

        MyBase.New(objPB, strMainTable, "sec_key")
        _securityKeyKind = aclSetup
        _keyMode = KeyMode.C
    End Sub

    Public Sub New(ByVal objPB As DbConnectionSettings, ByVal strMainTable As String, ByVal aclSetup As FunctionKeyKind, ByVal strNamespace As String, ByVal strRef As String)

        MyBase.New(objPB, strMainTable, "sec_key")

        ' Narrows the list to keys whose key_ns and key_ref equal the given values.
        _queryBuilder.AddCondition("key_ns", CompareOperator.Equals, New TextProperty("dummy", strNamespace))
        _queryBuilder.AddCondition("key_ref", CompareOperator.Equals, New TextProperty("dummy", strRef))
        _securityKeyKind = aclSetup
        _keyMode = KeyMode.C
    End Sub

    ''' <summary>
    ''' Keys with lock_type "D" on strLockNS/strLockRef. For UserTypes, key_ref must be the user's
    ''' user_id. For GroupTypes, the group comes from GetValidLists and key_ref is not filtered.
    ''' </summary>
    Public Sub New(ByVal objPB As DbConnectionSettings, ByVal strMainTableName As String, ByVal objUser As UserRecord2, ByVal strLockNS As String, ByVal strLockRef As String, ByVal intAclType As FunctionKeyScope)
        MyBase.New(objPB, strMainTableName, "sec_key")

        Dim strKeyNS As String = ""
        Dim strKeyRef As String = ""
        Select Case intAclType
            Case FunctionKeyScope.UserTypes
                strKeyNS = DataNode.QualifyWithHash("sec_user", "user_id")
                strKeyRef = objUser.GetRawValue("user_id").ToString
                _queryBuilder.AddCondition("key_ref", CompareOperator.Equals, New TextProperty("dummyKeyXmlns", strKeyRef))
            Case FunctionKeyScope.GroupTypes
                strKeyNS = DataNode.QualifyWithHash("sec_group", "sec_group_id")
                ' Only the group scope changes the key kind. The user scope leaves it at its
                ' default, the first member of FunctionKeyKind, which is User.
                _securityKeyKind = FunctionKeyKind.Group
                ' Limits sec_group_id to the groups that GetValidLists returns for this lock.
                _queryBuilder.AppendInClause("sec_group_id", objUser.GetValidLists(strLockNS, strLockRef))

        End Select
        _queryBuilder.AddCondition("key_ns", CompareOperator.Equals, New TextProperty("dummyKeyXmlns", strKeyNS))

        _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummyKeyXmlns", "D"))
        _queryBuilder.AddCondition("lock_ns", CompareOperator.Equals, New TextProperty("dummyKeyXmlns", strLockNS))
        _queryBuilder.AddCondition("lock_ref", CompareOperator.Equals, New TextProperty("dummyKeyXmlns", strLockRef))
        _lockSource = intAclType
        ' In mode D, OnEntityLoaded does not fill key_ns.
        _keyMode = KeyMode.D

    End Sub


    Public Sub SetFullLock()
        ' Adds a lock_type "F" condition to the query.
        _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummy", "F"))
    End Sub


    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New SecurityKeyEntry(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal objRow As IDataReader) As DataFieldBase
        Return New SecurityKeyEntry(_database, objRow)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        Return New FunctionKeyCollection(_database, _xmlNamespace, _securityKeyKind)
    End Function

    Protected Overrides Sub OnEntityLoaded(ByVal objAddRecord As DataFieldBase)
        ' A record that already has key_ns keeps it. In mode C, only a missing key_ns is filled,
        ' with the group or user namespace that matches the kind.
        If objAddRecord.GetRecord().HasNamedValue("key_ns") Then Return
        Select Case _keyMode
            Case KeyMode.C

                Select Case _securityKeyKind
                    Case FunctionKeyKind.Group

                        objAddRecord.GetRecord().SetValue("key_ns", DataNode.QualifyWithHash("sec_group", "sec_group_id"))

                    Case FunctionKeyKind.User
                        objAddRecord.GetRecord().SetValue("key_ns", DataNode.QualifyWithHash("sec_user", "user_id"))

                End Select

            Case KeyMode.D

        End Select
    End Sub

    Public Overrides Function GetListKeyNamespace() As String
        ' List keys are qualified as sec_key lock_id.
        Return DataNode.QualifyWithHash("sec_key", "lock_id")

    End Function


End Class
