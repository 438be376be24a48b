' Represents a sec_user row as a DataNode and turns its stored function keys into per-lock grant
' tables that later answer visibility and record checks. The constructors load the row, either by
' login with a GUEST fallback or from a reader, and flag three child lists. When the framework
' processes any of those flags, OnFlagProcessed runs AddLockOverrideKeys once. That method loads
' the user's own keys, the keys of each business unit and the keys of each group, and feeds them
' all through LoadLocksAndGroupGrants into lockHash and refNsHash. controlVisible, GetValidLists
' and the CheckLock family read those tables afterwards, and ForceReload clears them and re-flags
' the lists so they are rebuilt.
#Region "User"


Friend NotInheritable Class UserRecord2
    Inherits DataNode

    ''' <summary>
    ''' Holds the login the caller asked for. The login constructor keeps it even when the GUEST row
    ''' is loaded instead, so ToString and the exception show the requested name.
    ''' </summary>
    Protected login As String

    ''' <summary>
    ''' Maps a lock id to its locks object. Only LoadLocksAndGroupGrants fills it, and LockSummary
    ''' lists it.
    ''' </summary>
    Protected lockHash As New Hashtable
    ''' <summary>
    ''' Maps the key lock_ns &amp; "_" &amp; lock_ref to the same locks objects; controlVisible and
    ''' GetValidLists read it.
    ''' </summary>
    Protected refNsHash As New Hashtable

    ''' <summary>
    ''' Builds an unsaved user: active is preset to Y and the three child lists start empty.
    ''' Relationships are not flagged here, so AddLockOverrideKeys is not triggered for a new
    ''' record.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings)
        Me.State = RecordState.NewRecord
        Me.SetValue("active", "Y")
        Me.business_units(New BusinessUnitCollection(Me.Owner, EntityList.QualifyListName("UserBusinessUnits")))
        Me.groups(New UserGroup2(Me.Owner, EntityList.QualifyListName("UserGroups")))
        Me.groups().IsBusUnit = True
        Me.functionKeys(New FunctionKeyCollection(Me.Owner, EntityList.QualifyListName("UserFunctionKeys"), FunctionKeyCollection.FunctionKeyKind.Standard))
    End Sub

    ''' <summary>
    ''' Reads sec_user by login. If no row matches, the GUEST row is loaded in its place, and
    ''' NoSuchUserException is thrown only when GUEST is also missing. Each path closes the reader
    ''' before it continues or throws.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal loginName As String)
        MyBase.New(settings)
        Me.State = RecordState.Loaded
        Me.login = loginName
        Dim query As New QueryBuilder(settings)
        Dim reader As IDataReader = query.ReadByText("sec_user", "login", loginName)
        If reader.Read() Then
            Me.LoadFromReader(reader)
        Else
            reader.Close()
            reader = query.ReadByText("sec_user", "login", "GUEST")
            If reader.Read() Then
                Me.LoadFromReader(reader)
            Else
                reader.Close()
                Throw New NoSuchUserException(Me.login, Me.ToString())
            End If
        End If
        reader.Close()
        Me.FlagRelationships()
    End Sub

    ''' <summary>
    ''' Loads from a reader supplied by the caller. It calls neither Read nor Close, so positioning
    ''' and closing the reader stay with the caller, and login is taken from the loaded row.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(settings)
        Me.State = RecordState.Loaded
        Me.LoadFromReader(reader)
        Me.login = Me.GetRawValue("login").ToString
        Me.FlagRelationships()
    End Sub

    ''' <summary>
    ''' Marks the three child lists so that OnFlagProcessed later loads them and the lock tables on
    ''' demand.
    ''' </summary>
    Private Sub FlagRelationships()
        Me.FlagName(EntityList.QualifyListName("UserGroups"))
        Me.FlagName(EntityList.QualifyListName("UserBusinessUnits"))
        Me.FlagName(EntityList.QualifyListName("UserFunctionKeys"))
    End Sub

    ''' <summary>
    ''' Holds the grant state of one lock across business units. validGroupArrayList maps a unit id,
    ''' as a string, to G or D, and the key "3" serves as the fallback for units that have no entry
    ''' of their own.
    ''' </summary>
    Private NotInheritable Class locks
        Public lockId As String
        Public lockNamespace As String
        Public lockRef As String


        Sub New(ByVal lockId As String, ByVal lockNamespace As String, ByVal lockRef As String)
            Me.lockId = lockId
            Me.lockNamespace = lockNamespace
            Me.lockRef = lockRef
        End Sub

        ''' <summary>
        ''' Result of DenyStatus: NeverGrant for a stored D, AlwaysGrant for any other stored value,
        ''' and Undefined when no entry applies.
        ''' </summary>
        Public Enum GrantStatus
            AlwaysGrant
            NeverGrant
            Undefined
        End Enum


        Protected validGroupArrayList As New Hashtable

        ''' <summary>
        ''' Records a grant or deny for one unit, and deny takes precedence. A stored D is never
        ''' replaced; any other earlier value is removed first, so Add cannot meet a duplicate key;
        ''' and a D under key "3" blocks every new entry. Example: (5,G) then (5,D) leaves 5=D;
        ''' (5,D) then (5,G) leaves 5=D; with 3=D, calling (5,G) after an earlier 5=G leaves no
        ''' entry for 5.
        ''' </summary>
        Public Sub ProcessGrant(ByVal busUnitId As Integer, ByVal grantOrDeny As String)

            Dim cs As String = busUnitId.ToString
            Dim csAllUnits As String = (3).ToString

            Dim MustSet As Boolean = True

            If Me.validGroupArrayList.ContainsKey(cs) Then
                Dim val As String = Me.validGroupArrayList.Item(cs).ToString
                If val = "D" Then
                    MustSet = False
                Else ' This is no good - need to remove the G to keep the array deny free
                    Me.validGroupArrayList.Remove(cs)
                End If
            End If

            'This will take care of GroupId mixing up with Bu_Id
            If Me.validGroupArrayList.ContainsKey(csAllUnits) Then
                Dim val As String = Me.validGroupArrayList.Item(csAllUnits).ToString
                If val = "D" Then
                    MustSet = False
                End If
            End If


            If MustSet Then
                Me.validGroupArrayList.Add(cs, grantOrDeny)
            End If

        End Sub

        ''' <summary>
        ''' Unit 0 means any unit, so the result is true if any stored value is G. Otherwise the
        ''' unit's own entry decides, then the "3" entry, and if neither exists the result is false.
        ''' Example: with {3=G, 7=D}, unit 7 gives false and unit 9 gives true through the fallback.
        ''' </summary>
        Public Function IsGrantForBusUnit(ByVal busUnitId As Integer) As Boolean
            Dim cs As String = busUnitId.ToString
            Dim csAllUnits As String = (3).ToString
            If busUnitId = 0 Then
                For Each val As String In Me.validGroupArrayList.Values
                    If val = "G" Then
                        Return True
                    End If
                Next
                Return False

            ElseIf Me.validGroupArrayList.ContainsKey(cs) Then
                Dim val As String = Me.validGroupArrayList.Item(cs).ToString
                Return (val = "G")

            ElseIf Me.validGroupArrayList.ContainsKey(csAllUnits) Then
                Dim val As String = Me.validGroupArrayList.Item(csAllUnits).ToString
                Return (val = "G")
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Follows the same lookup order as IsGrantForBusUnit but returns three values. For unit 0,
        ''' a table that holds only D values still yields Undefined, not NeverGrant.
        ''' </summary>
        Public Function DenyStatus(ByVal busUnitId As Integer) As GrantStatus

            Dim cs As String = busUnitId.ToString
            Dim csAllUnits As String = (3).ToString

            If busUnitId = 0 Then
                For Each val As String In Me.validGroupArrayList.Values
                    If val = "G" Then
                        Return GrantStatus.AlwaysGrant
                    End If
                Next
                Return GrantStatus.Undefined

            ElseIf Me.validGroupArrayList.ContainsKey(cs) Then
                Dim val As String = Me.validGroupArrayList.Item(cs).ToString
                If val = "D" Then
                    Return GrantStatus.NeverGrant
                Else
                    Return GrantStatus.AlwaysGrant
                End If


            ElseIf Me.validGroupArrayList.ContainsKey(csAllUnits) Then
                Dim val As String = Me.validGroupArrayList.Item(csAllUnits).ToString
                If val = "D" Then
                    Return GrantStatus.NeverGrant
                Else
                    Return GrantStatus.AlwaysGrant
                End If
            Else
                Return GrantStatus.Undefined
            End If

        End Function


    End Class

    ''' <summary>
    ''' Rebuilds the lock tables in three passes, all merged through LoadLocksAndGroupGrants: the
    ''' user's own keys, then the keys of each business-unit entry, then the keys of each group. It
    ''' replaces the child lists as it goes and reads user_id and bus_unit_id from the loaded row,
    ''' so the row must be loaded before it runs.
    ''' </summary>
    Protected Sub AddLockOverrideKeys()

        Dim query As New QueryBuilder(Me.Owner)

        Me.functionKeys(New FunctionKeyCollection(Me.Owner, EntityList.QualifyListName("UserFunctionKeys"), _
            FunctionKeyCollection.FunctionKeyKind.Standard, _
            Me.GetQualifiedName("user_id"), _
            Me.GetRawValue("user_id").ToString))
        Me.functionKeys().SetFullLock()
        Me.functionKeys().Load()
        ' Keys attached directly to the user are recorded against the user's own bus_unit_id.
        Me.LoadLocksAndGroupGrants(Me.functionKeys(), CInt(Me.GetRawValue("bus_unit_id")))

        Me.business_units(New BusinessUnitCollection(Me.Owner, EntityList.QualifyListName("UserBusinessUnits"), Me))
        Me.business_units().FilterBusUnits()
        Me.business_units().Load()

        ' If the user belongs to group 3, the loaded list is discarded and replaced by one entry
        ' per business unit from AllBusinessUnits, and each entry takes the unit's sec_group_id as
        ' both its group and its bus_unit_id. Exit For stops after the first match, because the
        ' list being iterated has just been replaced.
        For Each userGroup As DataFieldBase In Me.business_units()
            If CInt(userGroup.GetRecord().GetRawValue("sec_group_id")) = 3 Then
                Dim allbusunits As New BusUnitList(Me.Owner, EntityList.QualifyListName("AllBusinessUnits"))
                allbusunits.Load()

                Me.business_units(New BusinessUnitCollection(Me.Owner, EntityList.QualifyListName("UserBusinessUnits")))

                For Each gu As TargetFactory In allbusunits
                    If TypeOf gu Is TargetFactory Then
                        Dim bu As BusinessUnitEntity = CType(gu.GetRecord(), BusinessUnitEntity)
                        Dim usergroupBU As New PlainRecord(Me.Owner)
                        usergroupBU.GetRecord().SetValue("user_id", Me.GetRawValue("user_id"))
                        usergroupBU.GetRecord().SetValue("sec_group_id", bu.GetRawValue("sec_group_id"))
                        usergroupBU.GetRecord().SetValue("is_bus_unit", bu.GetRawValue("is_bus_unit"))
                        usergroupBU.GetRecord().SetValue("bus_unit_id", bu.GetRawValue("sec_group_id"))
                        CType(Me.business_units(), UserGroup2).AddEntity(usergroupBU)
                    End If
                Next

                Exit For
            End If
        Next

        ' Second pass: each business-unit entry contributes the function keys of its sec_group,
        ' scoped to that entry's bus_unit_id.
        For Each userGroup As DataFieldBase In Me.business_units()

            Dim ufk As New FunctionKeyCollection(Me.Owner, "BusUnitFunctionKeys", _
                FunctionKeyCollection.FunctionKeyKind.Standard, _
                DataNode.QualifyWithHash("sec_group", "sec_group_id"), _
                userGroup.GetRecord().GetRawValue("sec_group_id").ToString)

            ufk.SetFullLock()
            ufk.Load()

            Me.LoadLocksAndGroupGrants(ufk, CInt(userGroup.GetRecord().GetRawValue("bus_unit_id")))

        Next

        'Process Groups
        Me.groups(New UserGroup2(Me.Owner, EntityList.QualifyListName("UserGroupFunctionKeys"), Me))
        Me.groups().IsBusUnit = True
        Me.groups().FilterNonBusUnit()
        Me.groups().Load()

        ' Third pass: each entry of the filtered groups list contributes its sec_group's keys,
        ' recorded under that entry's bus_unit_id.
        For Each userGroup As DataFieldBase In Me.groups()

            Dim ufk As New FunctionKeyCollection(Me.Owner, "GroupFunctionKeys", _
                 FunctionKeyCollection.FunctionKeyKind.Standard, _
                 DataNode.QualifyWithHash("sec_group", "sec_group_id"), _
                 userGroup.GetRecord().GetRawValue("sec_group_id").ToString)


            ufk.SetFullLock()
            ufk.Load()


            Me.LoadLocksAndGroupGrants(ufk, CInt(userGroup.GetRecord().GetRawValue("bus_unit_id")))
        Next

    End Sub

    ''' <summary>
    ''' Drops the lock tables and the three child lists, then re-flags the lists so the next flag
    ''' processing runs AddLockOverrideKeys from scratch. Clearing comes first because
    ''' LoadLocksAndGroupGrants only adds to the tables and ProcessGrant keeps any earlier deny.
    ''' </summary>
    Public Sub ForceReload()
        Me.lockHash.Clear()
        Me.refNsHash.Clear()
        Me.RemoveChild(EntityList.QualifyListName("UserGroups"))
        Me.RemoveChild(EntityList.QualifyListName("UserBusinessUnits"))
        Me.RemoveChild(EntityList.QualifyListName("UserFunctionKeys"))
        Me.FlagRelationships()
    End Sub

    ''' <summary>
    ''' Looks up the lock stored under lockns_lockref and asks it about BusUnitId. The result is
    ''' false when the user's function keys are absent. It is also false when no lock matches,
    ''' because the function then ends without a Return and VB returns False.
    ''' </summary>
    Public Function controlVisible(ByVal lockns As String, ByVal lockref As String, ByVal BusUnitId As Integer) As Boolean
        If Me.HasValue(EntityList.QualifyListName("UserFunctionKeys")) Then
            Dim refns As String = "_"

            Dim tempref As String = lockns & refns & lockref

            If Me.refNsHash.ContainsKey(tempref) Then
                Dim _lock As locks = CType(Me.refNsHash.Item(tempref), locks)
                Return _lock.IsGrantForBusUnit(BusUnitId)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns true when any entry in the business-unit list has the given sec_group_id. It tests
    ''' membership only, not grants.
    ''' </summary>
    Public Function userGroupGrantForUnit(ByVal groupId As Integer) As Boolean

        Dim UserInThisGroup As Boolean = False
        For Each gp As PlainRecord In Me.business_units()
            If CInt(gp.GetRecord().GetRawValue("sec_group_id")) = groupId Then
                UserInThisGroup = True
                Exit For
            End If
        Next

        Return UserInThisGroup

    End Function

    ''' <summary>
    ''' Only a stored "Y" enables the key. A missing key reads as Nothing, which Convert.ToString
    ''' turns into an empty string, so the result is False.
    ''' </summary>
    Public Function userFunctionKeyIsEnabled(ByVal functionKey As Integer) As Boolean
        Dim v As String = ""
        Try
            v = Convert.ToString(Me.userEnables.Item(functionKey.ToString))
        Catch ex As ArgumentException
            v = "N"
        Finally
            If v = "Y" Then
                userFunctionKeyIsEnabled = True
            Else
                userFunctionKeyIsEnabled = False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps a function key id, as a string, to the enable flag that userFunctionKeyIsEnabled reads.
    ''' </summary>
    Protected userEnables As New Hashtable

    ''' <summary>
    ''' Builds the display name: firstnames and surname, else surname alone, else login, else "New
    ''' User" when none of these is set.
    ''' </summary>
    Public Function UserName() As String
        If Me.HasNamedValue("surname") Then
            If Me.HasNamedValue("firstnames") Then
                Return Me.GetRawValue("firstnames").ToString + " " + Me.GetRawValue("surname").ToString
            Else
                Return Me.GetRawValue("surname").ToString
            End If
        Else
            If (Me.HasNamedValue("login")) Then
                Return Me.GetRawValue("login").ToString
            Else
                Return "New User"
            End If
        End If
    End Function

    ''' <summary>
    ''' Merges one key collection into the lock tables. A lock is found by lock id first, then by
    ''' namespace and ref; only when both lookups miss is a new lock registered under both keys. The
    ''' entry's grant or deny is then applied for busUnitId.
    ''' </summary>
    Protected Sub LoadLocksAndGroupGrants(ByVal ufk As FunctionKeyCollection, ByVal busUnitId As Integer)
        For Each _uf As SecurityKeyEntry In ufk
            Dim grantOrDeny As String = _uf.GetRecord().GetRawValue("grant_or_deny").ToString
            Dim uflock As String = _uf.GetRecord().GetRawValue("lock_id").ToString
            Dim locknamespace As String = _uf.GetRecord().GetRawValue("lock_ns").ToString

            ' Namespaces ending in /locks/Update are stored as /locks/Edit, the verb that
            ' CheckUpdate passes to CheckLock, so both spellings land on one lock.
            If locknamespace.EndsWith("/locks/Update") Then
                locknamespace = locknamespace.Replace("/locks/Update", "/locks/Edit")
            End If
            Dim lockRef As String = _uf.GetRecord().GetText("lock_ref")
            Dim mylock As locks

            If Me.lockHash.ContainsKey(uflock) Then
                mylock = CType(Me.lockHash(uflock), locks)
            ElseIf Me.refNsHash.ContainsKey(locknamespace & "_" & lockRef) Then
                mylock = CType(Me.refNsHash(locknamespace & "_" & lockRef), locks)
            Else
                mylock = New locks(uflock, locknamespace, lockRef)
                Me.lockHash.Add(uflock, mylock)
                ' The key must match the one built in controlVisible and GetValidLists. Two lock
                ' ids with the same namespace and ref share the lock stored here.
                Me.refNsHash.Add(locknamespace & "_" & lockRef, mylock)
            End If
            mylock.ProcessGrant(busUnitId, grantOrDeny)
        Next
    End Sub

    Public Function GetGroups() As UserGroup2
        Return Me.groups()
    End Function

    Public Function GetBusinessUnits() As BusinessUnitCollection
        Return Me.business_units()
    End Function

    ''' <summary>
    ''' Returns a list of sec_group_id items, one for each business-unit entry whose unit is granted
    ''' by the lock. lockid is joined as the ref part of the refNsHash key. The list is empty when
    ''' function keys are absent or when no lock matches.
    ''' </summary>
    Public Function GetValidLists(ByVal lockns As String, ByVal lockid As String) As EntityList

        Dim uf As New BusUnitList(Me.Owner, EntityList.QualifyListName("ValidLists"))

        Dim tempref As String = lockns + "_" + lockid

        If Me.HasValue(EntityList.QualifyListName("UserFunctionKeys")) Then
            If Me.refNsHash.ContainsKey(tempref) Then
                Dim _lock As locks = CType(Me.refNsHash.Item(tempref), locks)

                For Each _group As DataFieldBase In Me.business_units()
                    Dim item As New TargetFactory(Me.Owner)
                    item.GetRecord().SetValue("sec_group_id", _group.GetRecord().GetRawValue("sec_group_id"))

                    If _lock.IsGrantForBusUnit(_group.GetRecord().GetBusUnitId()) Then
                        uf.AddEntity(item)
                    End If
                Next

            End If
        End If

        Return uf


    End Function

    ''' <summary>
    ''' Get/set pair over the item stored under the qualified UserFunctionKeys name.
    ''' </summary>
    Public Function functionKeys() As FunctionKeyCollection
        Return CType(Me.GetItemValue(EntityList.QualifyListName("UserFunctionKeys")), FunctionKeyCollection)
    End Function

    Public Sub functionKeys(ByVal keys As FunctionKeyCollection)
        Me.SetItemValue(EntityList.QualifyListName("UserFunctionKeys"), keys)
    End Sub

    ''' <summary>
    ''' Produces one line per lock id in the form id:ns:ref, each prefixed by a CRLF, so the result
    ''' starts with a line break. It is an empty string when no locks are loaded, and the order
    ''' follows the Hashtable and is not defined.
    ''' </summary>
    Public Function LockSummary() As String
        Dim _lock As locks
        Dim summary As String = ""
        For Each _lock In Me.lockHash.Values
            summary = summary & vbCrLf & _lock.lockId & ":" & _lock.lockNamespace & ":" & _lock.lockRef
        Next
        Return summary
    End Function


    ''' <summary>
    ''' Adds the login field, which gives NoSuchUserException its context.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return MyBase.ToString & "; Login=" + Me.login
    End Function

    Public Overrides Function GetSourceTag() As String
        Return Me.UserName()
    End Function

    Public Overrides Function GetKind() As String
        Return "User"
    End Function


    Protected Overrides Function GetItemName() As String
        Return "sec_user"
    End Function

    ''' <summary>
    ''' The path key is the single column user_id.
    ''' </summary>
    Public Overrides Function GetPathParts() As String()
        Dim pk(0) As [String]
        pk(0) = "user_id"

        Return pk

    End Function


    ''' <summary>
    ''' Registers the record's rules. It allocates user_id, requires login and keeps it unique,
    ''' requires bus_unit_id and user_email and checks the email, and limits email_format to H or T
    ''' (shown as Html and Text). It also adds a sec_group relation, an active check, two unit rules
    ''' and a delete guard.
    ''' </summary>
    Public Overrides Sub OnInitialized()
        Me.AddListEntry(New UniqueKeyAllocator(Me, Me.GetQualifiedName("user_id")))

        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("login")))
        Me.AddListEntry(New UniqueValueValidator(Me, New String() {Me.GetQualifiedName("login")}))


        Me.AddListEntry(New RequiredValueRule(Me, Me.GetQualifiedName("bus_unit_id")))

        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("user_email")))
        Me.AddListEntry(New EmailListValidator(Me, Me.GetQualifiedName("user_email")))


        Me.AddListEntry(New RequiredFieldRule(Me, Me.GetQualifiedName("email_format")))

        Me.AddListEntry(New AllowedValuesRule(Me, Me.GetQualifiedName("email_format"), New String() {"H", "T"}, New String() {"Html", "Text"}))

        Dim sg As New ConditionalRelation(Me, "sec_group")
        ' bus_unit_id must match the sec_group_id of a sec_group row whose is_bus_unit is Y.
        sg.AddUniqueField(Me.GetQualifiedName("bus_unit_id"), DataNode.QualifyWithHash("sec_group", "sec_group_id"))
        sg.AddOperatorRule(DataNode.QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")

        Me.AddListEntry(sg)

        Dim enabled As New UserActiveContractRule(Me)

        Dim subappenable As New ColumnFilter(Me.GetQualifiedName("Active"), FieldKind.NotEqualTo, "N")
        ' The active check chains UserActiveContractRule with a filter on Active not equal to N.
        Dim subappCheck As New RecordFilterChain(Me, enabled, subappenable)

        Me.AddListEntry(subappCheck)

        Me.AddListEntry(New BusinessUnitRule(Me))

        Me.AddListEntry(New BusinessUnitGroupRule(Me))

        ' Deletion is refused while a cm_contract_role row holds this user_id in role_ref and its
        ' role_ns equals the qualified sec_user user_id name.
        Dim delbf As New DependentRecordRule(Me, "user_id", "cm_contract_role", "role_ref", "This user is in a contract role and may not be deleted")
        delbf.AddFilterClause("role_ns = '" & DataNode.QualifyWithHash("sec_user", "user_id") & "'")

        Me.AddSourceEntry(delbf)

    End Sub

    ''' <summary>
    ''' Get/set pair for the groups list, stored under the qualified UserGroups name.
    ''' </summary>
    Protected Function groups() As UserGroup2
        Return CType(Me.GetItemValue(EntityList.QualifyListName("UserGroups")), UserGroup2)
    End Function

    Protected Sub groups(ByVal _group As UserGroup2)
        Me.SetItemValue(EntityList.QualifyListName("UserGroups"), _group)
    End Sub

    ''' <summary>
    ''' Copies the groups whose bus unit id is BusUnitId or 3 into a fresh list, skipping duplicate
    ''' keys. It then wraps that list in a SecurityGroup with scope All and loads it. Example: for
    ''' unit 5, groups at units 5 and 3 are kept and a group at unit 7 is not.
    ''' </summary>
    Public Function GetUserGroups(ByVal BusUnitId As Integer) As SecurityGroup
        Dim rs As New UserGroup2(Me.Owner, EntityList.QualifyListName("ValidUserGroups"))
        For Each ugb As UserGroup3 In Me.groups()
            If ugb.GetRecord().GetBusUnitId() = BusUnitId Or ugb.GetRecord().GetBusUnitId() = 3 Then
                Dim sgb As New UserGroup3(ugb.GetRecord().Owner, False)
                sgb.GetRecord().SetValue("user_id", ugb.GetRecord().GetRawValue("user_id"))
                sgb.GetRecord().SetValue("sec_group_id", ugb.GetRecord().GetRawValue("sec_group_id"))
                sgb.GetRecord().SetValue("is_bus_unit", ugb.GetRecord().GetRawValue("is_bus_unit"))
                sgb.GetRecord().SetValue("bus_unit_id", ugb.GetRecord().GetRawValue("bus_unit_id"))

                If Not rs.ContainsKey(sgb.GetKeyValue()) Then
                    rs.AddEntity(sgb)
                End If
            End If
        Next

        Dim result As New SecurityGroup(Me.Owner, EntityList.QualifyListName("UserGroups"), rs, SecurityGroup.GroupScope.All)
        result.Load()
        Return result

    End Function


    Protected Function business_units() As BusinessUnitCollection

        Return CType(Me.GetItemValue(EntityList.QualifyListName("UserBusinessUnits")), BusinessUnitCollection)

    End Function


    Protected Sub business_units(ByVal bu As BusinessUnitCollection)
        Me.SetItemValue(EntityList.QualifyListName("UserBusinessUnits"), bu)
    End Sub

    Public Overrides Function GetPathSegments() As String()
        Return New String() {}


    End Function


    ''' <summary>
    ''' Any one of the three flags triggers a single AddLockOverrideKeys run. All three flags are
    ''' then cleared, so processing the other two does not rebuild the tables again.
    ''' </summary>
    Public Overrides Sub OnFlagProcessed(ByVal operation As String)
        Select Case operation
            Case EntityList.QualifyListName("UserGroups"), EntityList.QualifyListName("UserBusinessUnits"), EntityList.QualifyListName("UserFunctionKeys")
                Me.AddLockOverrideKeys()
                Me.UnflagName(EntityList.QualifyListName("UserGroups"))
                Me.UnflagName(EntityList.QualifyListName("UserBusinessUnits"))
                Me.UnflagName(EntityList.QualifyListName("UserFunctionKeys"))
        End Select

    End Sub

    Public Overrides Sub OnItemAdded()

        Me.RegisterDefinition(New SecGroupNameField(Me.GetQualifiedName("bus_unit_id")))

    End Sub

    ''' <summary>
    ''' Only the exact text Y counts as active, and new records start with Y.
    ''' </summary>
    Public Function IsActive() As Boolean
        Return Me.GetText("active") = "Y"
    End Function


    ''' <summary>
    ''' Checks one record for one verb. The lock reference is the node's namespaced name plus
    ''' /locks/ and the verb, keyed by the node's full path, and record-level locks for that pair
    ''' are loaded first.
    ''' </summary>
    Private Function CheckLock(ByVal dbo As DataNode, ByVal verb As String) As Boolean
        Dim _ref As String = dbo.GetNamespacedName() & "/locks/" & verb
        Dim _refkey As String = dbo.GetFullPath()
        Dim refns As String = _ref & "_" & _refkey


        Dim allkeys As New LockCollection(Me.Owner, EntityList.QualifyListName("DataLocks"), LockMode.Record, _ref, _refkey)
        allkeys.Load()

        If allkeys.Count > 0 Then
            Dim gd As New FunctionKeyCollection(Me.Owner, EntityList.QualifyListName("DataKeys"), Me, _ref, _refkey, FunctionKeyCollection.FunctionKeyScope.All)
            gd.Load()


            Dim fk As New FunctionKeyCollection(Me.Owner, EntityList.QualifyListName("DataKeys"), Me, _ref, _refkey, FunctionKeyCollection.FunctionKeyScope.All)
            fk.Load()

            Dim grant As Boolean = False
            Dim deny As Boolean = False

            ' Both key collections are scanned and their results combined, so a single D anywhere
            ' outweighs any number of G entries.
            For Each item As DataFieldBase In gd
                Dim grantOrDeny As String = item.GetRecord().GetText("grant_or_deny").ToString
                If grantOrDeny = "G" Then
                    grant = True
                ElseIf grantOrDeny = "D" Then
                    deny = True
                End If
            Next


            For Each item As DataFieldBase In fk
                Dim grantOrDeny As String = item.GetRecord().GetText("grant_or_deny").ToString
                If grantOrDeny = "G" Then
                    grant = True
                ElseIf grantOrDeny = "D" Then
                    deny = True
                End If
            Next


            ' Example: one G and one D give false, and no keys at all give false as well.
            Return grant And Not deny

        Else
            ' Without record locks, the check falls back to controlVisible with an empty ref,
            ' which looks up the key "<name>/locks/<verb>_" for the node's bus unit id.
            Return Me.controlVisible(_ref, "", dbo.GetBusUnitId())
        End If
    End Function

    Public Function CheckDelete(ByVal dbo As DataNode) As Boolean
        Return Me.CheckLock(dbo, "Delete")

    End Function

    Public Function CheckUpdate(ByVal dbo As DataNode) As Boolean
        Return Me.CheckLock(dbo, "Edit")
    End Function


    Public Function CheckSelect(ByVal dbo As DataNode) As Boolean
        Return Me.CheckLock(dbo, "View")
    End Function

End Class

#End Region
