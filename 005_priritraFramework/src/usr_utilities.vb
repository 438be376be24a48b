' Defines the list, lookup and record classes behind contract roles, contract texts, user groups,
' business units, application user access and the application log. Each list class names its table
' and sort column in the base constructor, then narrows the query by adding conditions to the
' shared _queryBuilder, either in a constructor or through Filter and Set methods whose calls add
' up on the same builder. Factory overrides choose which row type is built for new and loaded
' rows, and CreateInstance builds a sibling list. The lookup classes turn an id into display text
' by reading one row and closing the reader before returning. ApplicationLogEntry also offers a
' static helper that writes one exception row and saves it at once.
Imports System.Data
Imports System.Data.OleDb
Imports System.Diagnostics
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web

#Region "Security Delegates"

''' <summary>
''' List of cm_contract_type_role rows sorted by sortingOrder. Each row is a
''' ContractTypeRoleEntity2, and rows are keyed by role_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeRole : Inherits EntityList

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String)
		MyBase.New(om, task, "cm_contract_type_role", "sortingOrder", LoadMode.Default)
	End Sub

	''' <summary>
	''' Unlike the two-argument form, this narrows to one contract type and also drops rows whose
	''' role_type_id has no match in CM_role_type.
	''' </summary>
	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String, ByVal contractTypeId As Integer)
		MyBase.New(om, task, "cm_contract_type_role", "sortingOrder", LoadMode.Default)

		Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))

		'join contract roles
		Me._queryBuilder.AddExists("SELECT * FROM CM_role_type WHERE CM_role_type.role_type_id = CM_contract_type_role.role_type_id")
	End Sub

	''' <summary>
	''' Adds the same condition as the three-argument constructor, so using both on one list repeats
	''' the filter.
	''' </summary>
	Public Sub FilterByContractType(ByVal contractTypeId As Integer)
		Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))
	End Sub

	''' <summary>
	''' Selects rows by the type of one contract rather than by a type id: the existence test goes
	''' through CM_Contract, links on contract_type_id and compares contract_id with the given id.
	''' </summary>
	Public Sub FilterByContract(ByVal contractId As Integer)
		Me._queryBuilder.AddExistsCondition("CM_Contract", "contract_type_id", "contract_type_id", "contract_id", CompareOperator.Equals, New XmlFieldValue("contractId", contractId))
	End Sub

	Public Sub FilterByRoleType(ByVal rolesTypeId As Integer)
		Me._queryBuilder.AddCondition("role_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", rolesTypeId))
	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New ContractTypeRoleEntity2(Me._database)
	End Function

	Protected Overrides Function CreateEntity(ByVal rdr As IDataReader) As DataFieldBase
		Return New ContractTypeRoleEntity2(Me._database, rdr)
	End Function

	''' <summary>
	''' Uses the two-argument constructor, so none of this list's conditions carry over to the new
	''' list.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return New ContractTypeRole(Me._database, Me._xmlNamespace)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_contract_type_role", "role_type_id")
	End Function

	''' <summary>
	''' Fills selectionOption with "N" only when the loaded record lacks it, so a stored value is
	''' never overwritten.
	''' </summary>
	Protected Overrides Sub OnEntityLoaded(ByVal item As DataFieldBase)
		If Not item.GetRecord().HasNamedValue("selectionOption") Then
			item.GetRecord().SetValue("selectionOption", "N")
		End If
	End Sub
End Class

' Looks up the application name
Friend NotInheritable Class ApplicationNameLookup : Inherits CachedLookup

	Public Sub New(ByVal sTable As String)
		MyBase.New(sTable)
	End Sub

	''' <summary>
	''' Reads app_application where the column named by the last token of LookupName equals
	''' CInt(obj.ToString); a non-numeric value makes CInt throw. When no row matches, the result is
	''' an empty string.
	''' </summary>
	Protected Overrides Function ResolveValue(ByVal obj As Object, ByVal tableDef As DataNode) As String
		Dim dr As IDataReader
		Dim store As QueryBuilder = New QueryBuilder(tableDef.Owner)
		dr = store.ReadByNumber("app_application", DataNode.GetLastToken(Me.LookupName), CInt(obj.ToString))
		Dim res As String = ""
		If dr.Read Then
			Dim row As AccessRules = New AccessRules(tableDef.Owner, dr)
			res = row.GetSourceTag
		End If
		dr.Close()
		Return res
	End Function

End Class

Friend NotInheritable Class ContractText2 : Inherits EntityList

	''' <summary>
	''' Public so that CreateInstance can copy it. It serves both as the list key and as each
	''' ContractText's TextTypeColumn.
	''' </summary>
	Public m_headerTextTypeIdCol As String = DataNode.QualifyWithHash("cm_contract_text", "text_type_id")
	''' <summary>
	''' Set only by the constructor that takes a Contract2.
	''' </summary>
	Protected SourceContract As Contract2

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String)
		MyBase.New(om, task, "cm_contract_text", "text_type_id", LoadMode.Default)
	End Sub

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String, ByVal contractId As Integer)
		MyBase.New(om, task, "cm_contract_text", "contract_id", LoadMode.Default)

		Me._queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractId))
	End Sub

	''' <summary>
	''' Each filter applies only if the contract has that value. A contract without contract_id
	''' leaves the list unfiltered by contract, and contract_type_id becomes a column value rather
	''' than a query condition.
	''' </summary>
	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String, ByVal contractdef As Contract2)
		MyBase.New(om, task, "cm_contract_text", "contract_id", LoadMode.Default)
		Me.SourceContract = contractdef

		If Me.SourceContract.HasNamedValue("contract_id") Then
			Me._queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", CInt(Me.SourceContract.GetRawValue("contract_id"))))
		End If

		If Me.SourceContract.HasNamedValue("contract_type_id") Then
			Me.SetContractTypeId(CInt(Me.SourceContract.GetRawValue("contract_type_id")))
		End If

	End Sub

	'adds a join to cm_contract table
	Public Sub JoinContractOn(ByVal links As ContractSearch)
		' Restricts rows to contracts returned by the given search, matching this table's
		' contract_id with cm_contract.contract_id.
		Me._queryBuilder.AddSubQueryJoin(links, "contract_id", CompareOperator.Equals, "cm_contract", "contract_id")
	End Sub

	Public Sub FilterByTextType(ByVal textTypeId As Integer)
		Me._queryBuilder.AddCondition("text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", textTypeId))
	End Sub

	''' <summary>
	''' Sets a value on a virtual column rather than adding a condition, so it does not narrow the
	''' query.
	''' </summary>
	Public Sub SetContractTypeId(ByVal contractTypeId As Integer)
		Me.SetColumnValue(DataNode.QualifyVirtual("cm_contract_text", "contract_type_id"), contractTypeId)
	End Sub

	''' <summary>
	''' New rows and loaded rows both get TextTypeColumn, so they resolve the text type from the
	''' same column.
	''' </summary>
	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Dim item As ContractText = New ContractText(Me._database)
		item.TextTypeColumn = Me.m_headerTextTypeIdCol
		Return item
	End Function

	Protected Overrides Function CreateEntity(ByVal rdr As IDataReader) As DataFieldBase
		Dim item As ContractText = New ContractText(Me._database, rdr)
		item.TextTypeColumn = Me.m_headerTextTypeIdCol
		Return item
	End Function

	''' <summary>
	''' GetListKeyNamespace returns m_headerTextTypeIdCol, so the new list keeps this list's key
	''' column.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Dim res As ContractText2 = New ContractText2(Me._database, Me._xmlNamespace)
		res.m_headerTextTypeIdCol = Me.GetListKeyNamespace
		Return res
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return Me.m_headerTextTypeIdCol
	End Function
End Class

Friend Class UserGroup2 : Inherits EntityList

	''' <summary>
	''' Passed to every UserGroup3 this list builds, and used by AddEntity to decide whether an
	''' incoming row must be rebuilt.
	''' </summary>
	Public IsBusUnit As Boolean = False

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String)
		MyBase.New(om, task, "sec_user_group")
	End Sub

	''' <summary>
	''' If the record has no user_id, the condition becomes user_id = -1 instead of leaving the list
	''' unfiltered.
	''' </summary>
	Public Sub New(ByVal oOM As DbConnectionSettings, ByVal task As String, ByVal rowDef As UserRecord2)
		MyBase.New(oOM, task, "sec_user_group", "sec_group_id", LoadMode.Default)

		If rowDef.HasNamedValue("user_id") Then
			Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, New XmlFieldValue("dummy", CInt(rowDef.GetRawValue("user_id"))))
		Else
			Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, New XmlFieldValue("dummy", -1))
		End If
	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New UserGroup3(Me._database, Me.IsBusUnit)
	End Function

	Protected Overrides Function CreateEntity(ByVal rdr As IDataReader) As DataFieldBase
		Return New UserGroup3(Me._database, rdr, Me.IsBusUnit)
	End Function

	''' <summary>
	''' is_bus_unit is a text flag, so the value is a TextProperty "N" rather than a number.
	''' </summary>
	Public Sub FilterNonBusUnit()
		Me._queryBuilder.AddCondition("is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "N"))
	End Sub


	Protected Overrides Function CreateInstance() As EntityList
		Dim res As UserGroup2 = New UserGroup2(Me._database, Me._xmlNamespace)
		res.IsBusUnit = Me.IsBusUnit
		Return res
	End Function


	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("sec_user_group", "sec_group_id")
	End Function


	Public Sub SetBusUnitId(ByVal busUnitId As Integer)
		Me.SetColumnValue(DataNode.QualifyWithHash("sec_user_group", "bus_unit_id"), busUnitId)
	End Sub

	''' <summary>
	''' A UserGroup3 whose IsUserGroupKey differs from IsBusUnit is replaced by a new UserGroup3
	''' carrying the list's flag. For example, with IsBusUnit True an incoming row flagged False is
	''' rebuilt. Only user_id, sec_group_id, is_bus_unit and bus_unit_id are copied, and only when
	''' present. Other row types, and rows whose flag already matches, are added unchanged.
	''' </summary>
	Public Overrides Sub AddEntity(ByVal oRowDef As DataFieldBase)
		If TypeOf oRowDef Is UserGroup3 Then
			Dim typedRowDef As UserGroup3 = CType(oRowDef, UserGroup3)
			If typedRowDef.IsUserGroupKey <> Me.IsBusUnit Then
				Dim userGroupRowDef As UserGroup3 = New UserGroup3(oRowDef.GetRecord().Owner, Me.IsBusUnit)

				If oRowDef.GetRecord().HasNamedValue("user_id") Then
					userGroupRowDef.GetRecord().SetValue("user_id", oRowDef.GetRecord().GetRawValue("user_id"))
				End If

				If oRowDef.GetRecord().HasNamedValue("sec_group_id") Then
					userGroupRowDef.GetRecord().SetValue("sec_group_id", oRowDef.GetRecord().GetRawValue("sec_group_id"))
				End If

				If oRowDef.GetRecord().HasNamedValue("is_bus_unit") Then
					userGroupRowDef.GetRecord().SetValue("is_bus_unit", oRowDef.GetRecord().GetRawValue("is_bus_unit"))
				End If

				If oRowDef.GetRecord().HasNamedValue("bus_unit_id") Then
					userGroupRowDef.GetRecord().SetValue("bus_unit_id", oRowDef.GetRecord().GetRawValue("bus_unit_id"))
				End If
				' Gives the replacement the same pending state as the row it stands for.
				userGroupRowDef.GetRecord().State = oRowDef.GetRecord().State

				oRowDef = userGroupRowDef
			End If
		End If
		MyBase.AddEntity(oRowDef)
	End Sub
End Class

''' <summary>
''' A user's business units: sec_user_group rows whose group is a business unit. Each row is a
''' PlainRecord, so its record is a SecurityGroupRecord.
''' </summary>
Friend NotInheritable Class BusinessUnitCollection : Inherits UserGroup2

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String)
		MyBase.New(om, task)
	End Sub

	Public Sub New(ByVal oOM As DbConnectionSettings, ByVal task As String, ByVal rowDef As UserRecord2)
		MyBase.New(oOM, task, rowDef)
	End Sub

	''' <summary>
	''' Builds PlainRecord rows instead of UserGroup3, so IsBusUnit has no effect on loaded rows.
	''' AddEntity still rebuilds any UserGroup3 passed in whose flag differs.
	''' </summary>
	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New PlainRecord(Me._database)
	End Function

	Protected Overrides Function CreateEntity(ByVal rdr As IDataReader) As DataFieldBase
		Return New PlainRecord(Me._database, rdr)
	End Function

	''' <summary>
	''' Built with the two-argument constructor, so neither the user filter nor IsBusUnit carries
	''' over.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return New BusinessUnitCollection(Me._database, Me._xmlNamespace)
	End Function

	Public Sub FilterBusUnits()
		' Keeps only groups whose is_bus_unit is "Y".
		Me._queryBuilder.AddCondition("is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))
	End Sub

	''' <summary>
	''' Keeps only the units the given user belongs to.
	''' </summary>
	Public Sub SetSecurityOptions(ByVal options As UserRecord2)
		' Limits sec_group_id to the business units returned by the user record.
		Me._queryBuilder.AppendInClause("sec_group_id", options.GetBusinessUnits())
	End Sub

	''' <summary>
	''' Keeps only the units of the given list.
	''' </summary>
	Public Sub RestrictTo(ByVal units As BusUnitList)
		Me._queryBuilder.AppendInClause("sec_group_id", units)
	End Sub
End Class

''' <summary>
''' One APP_log row. A row read from a reader is marked Unchanged before loading, while the
''' no-reader form is marked Added so that it is inserted.
''' </summary>
Friend NotInheritable Class ApplicationLogEntry : Inherits DataNode

	Public Sub New(ByVal om As DbConnectionSettings, ByVal rdr As IDataReader)
		MyBase.New(om)
		Me.State = RecordState.Unchanged
		Me.LoadFromReader(rdr)
	End Sub

	Public Sub New(ByVal oOM As DbConnectionSettings)
		MyBase.New(oOM)
		Me.State = RecordState.Added
	End Sub

	Public Overrides Function GetKind() As String
		Return "Application Log"
	End Function

	Protected Overrides Function GetItemName() As String
		Return "APP_log"
	End Function

	''' <summary>
	''' CDate then ToString formats log_time with the current culture, followed by a space and
	''' app_descr.
	''' </summary>
	Public Overrides Function GetSourceTag() As String
		Return CDate(Me.GetRawValue("log_time")).ToString & " " & Me.GetText("app_descr")
	End Function

	''' <summary>
	''' The path has one part, log_id, and GetPathSegments returns a zero-length array, because Dim
	''' res(-1) allocates no elements.
	''' </summary>
	Public Overrides Function GetPathParts() As String()
		Dim res(0) As String
		res(0) = "log_id"
		Return res
	End Function

	Public Overrides Function GetPathSegments() As String()
		Dim res(-1) As String
		Return res
	End Function

	Public Overrides Sub OnFlagProcessed(ByVal metadata As String)
		' nothing to do
	End Sub


	''' <summary>
	''' Builds a new Added row and saves it through its own DataPersister. No exception handling is
	''' shown, so a failed save reaches the caller. message and the exception columns are set only
	''' when given, while exception_source is always set.
	''' </summary>
	Public Shared Sub LogException(ByVal messageText As String, ByVal e As Exception, ByVal source As String, ByVal om As DbConnectionSettings)
		Dim row As ApplicationLogEntry = New ApplicationLogEntry(om)
		row.SetValue("log_time", Now)
		row.SetValue("log_type", "E")
		If Not messageText Is Nothing Then
			row.SetValue("message", messageText)
		End If

		If Not e Is Nothing Then
			row.SetValue("exception_text", e.ToString)
			row.SetValue("exception_type", e.GetType.ToString)
		End If

		'Set the exception_trace variable.  The trace will contain the stack trace for the inner exceptions

		Dim tempException As Exception = e
		' tl counts every exception in the chain, even one with no stack trace, so each number
		' gives the depth. For example, if an outer exception has a trace, its inner one has none
		' and the innermost has one, the text reads "{1} ... {3} ...".
		Dim tl As Integer = 1
		Dim sb As New StringBuilder(500)

		Do While Not tempException Is Nothing
			If Not tempException.StackTrace Is Nothing Then
				sb.Append("{" + tl.ToString + "} ")
				sb.Append(tempException.StackTrace)
			End If
			tl += 1
			tempException = tempException.InnerException
		Loop

		' If e is Nothing, or no exception in the chain has a stack trace, exception_trace is left
		' unset.
		If sb.Length > 0 Then
			row.SetValue("exception_trace", sb.ToString)
		End If

		row.SetValue("exception_source", source)

		Dim cache As DataPersister = New DataPersister(om, True)
		cache.AddEntry(row)
		cache.SaveChanges()
	End Sub

	Public Overrides Sub OnInitialized()
		Me.AddListEntry(New UniqueKeyAllocator(Me, Me.GetQualifiedName("log_id")))
	End Sub

End Class

''' <summary>
''' LookupName is the qualified table and id column. ResolveValue always reads cm_role_type by that
''' id column, whatever lookupTable was given.
''' </summary>
Friend NotInheritable Class RoleTypeLookup : Inherits CachedLookup

	Protected ColumnName As String
	Public Sub New(ByVal lookupTable As String, ByVal idColumn As String)
		MyBase.New(DataNode.QualifyWithHash(lookupTable, idColumn), True)
		Me.ColumnName = idColumn
	End Sub

	Protected Overrides Function ResolveValue(ByVal obj As Object, ByVal tableDef As DataNode) As String
		Dim dr As IDataReader
		Dim store As QueryBuilder = New QueryBuilder(tableDef.Owner)
		' Calls CInt on obj directly, unlike ApplicationNameLookup, which converts obj.ToString.
		dr = store.ReadByNumber("cm_role_type", Me.ColumnName, CInt(obj))
		Dim res As String = ""
		If dr.Read Then
			Dim row As RoleType = New RoleType(tableDef.Owner, dr)
			res = row.GetSourceName
		End If
		dr.Close()
		Return res
	End Function

End Class

''' <summary>
''' Plain holder for one request's kind, column, column type, label, key and record. The first
''' constructor leaves Record Nothing but sets Label and Key to empty strings. The last one sets
''' Source to ColumnInfo.None.
''' </summary>
Friend NotInheritable Class QueryParameters

	Public Context As MessageKind
	Public Source As ColumnInfo
	Public Filter As ColumnType
	Public Label As String
	Public Key As String
	Public Record As DataNode

	Public Sub New(ByVal kind As MessageKind, ByVal column As ColumnInfo, ByVal colType As ColumnType)
		Me.Context = kind
		Me.Source = column
		Me.Filter = colType
		Me.Label = ""
		Me.Key = ""
	End Sub

	Public Sub New(ByVal kind As MessageKind, ByVal column As ColumnInfo, ByVal colType As ColumnType, ByVal labelText As String, ByVal keyText As String, ByVal row As DataNode)
		Me.Context = kind
		Me.Source = column
		Me.Filter = colType
		Me.Label = labelText
		Me.Key = keyText
		Me.Record = row
	End Sub

	Public Sub New(ByVal kind As MessageKind, ByVal colType As ColumnType, ByVal labelText As String, ByVal keyText As String, ByVal row As DataNode)
		Me.Context = kind
		Me.Source = ColumnInfo.None
		Me.Filter = colType
		Me.Label = labelText
		Me.Key = keyText
		Me.Record = row
	End Sub

End Class

#End Region

#Region "New Security classes"

''' <summary>
''' Record wrapper for APP_log. Both factories return ApplicationLogEntry, so new records start as
''' Added and loaded ones as Unchanged.
''' </summary>
Friend NotInheritable Class ApplicationLogList : Inherits DataFieldBase
	Public Sub New(ByVal oOM As DbConnectionSettings)
		MyBase.New(oOM, "APP_log")
	End Sub

	Public Sub New(ByVal oOM As DbConnectionSettings, ByVal rdr As OleDbDataReader)
		MyBase.New(oOM, "APP_log", rdr)
	End Sub

	Protected Overrides Function CreateEmptyRecord() As DataNode
		Return New ApplicationLogEntry(Me.Connection)
	End Function

	Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
		Return New ApplicationLogEntry(Me.Connection, dataReader)
	End Function

	Public Overrides Function GetKeyName() As String
		Return DataNode.QualifyWithHash("APP_log", "log_id")
	End Function
End Class

Friend NotInheritable Class DisplayNameFormatter : Inherits ValueResolver

	Public Sub New(ByVal sLabel As String)
		MyBase.New(sLabel)
	End Sub

	''' <summary>
	''' Treats Label as the name of the column to read from the row.
	''' </summary>
	Public Overrides Function ResolveCore(ByVal row As DataNode) As String
		Return FormatValue(row, Me.Label)
	End Function

	''' <summary>
	''' Reads the named column through GetStringOrEmpty, and ToString on that string result returns
	''' it unchanged.
	''' </summary>
	Public Shared Function FormatValue(ByVal row As DataNode, ByVal columnName As String) As String
		Return row.GetStringOrEmpty(columnName).ToString
	End Function
End Class

''' <summary>
''' Base for handlers registered under a path. Path is set once in the constructor, and subclasses
''' supply ProcessRequest.
''' </summary>
Friend MustInherit Class RequestHandler

	Public Path As String

	Public MustOverride Sub ProcessRequest(ByVal request As HttpRequest, ByVal command As String, ByVal key As String, ByVal value As String, ByVal session As SessionContext, ByVal screen As ScreenBase, ByVal flag As Boolean)

	Public Sub New(ByVal handlerPath As String)
		Me.Path = handlerPath
	End Sub
End Class

''' <summary>
''' AppId is kept so that CreateInstance and OnEntityLoaded can reuse it. The constructor without an
''' application leaves it 0, so a sibling list filters on app_id = 0, and loaded rows lacking app_id
''' get 0.
''' </summary>
Friend NotInheritable Class AppUserAccess : Inherits EntityList

	Protected AppId As Integer

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String, ByVal appDef As AccessRules)
		MyBase.New(om, task, "app_user_access")
		Me.AppId = CInt(appDef.GetRawValue("app_id"))
		Me._queryBuilder.AddCondition("app_id", CompareOperator.Equals, New XmlFieldValue("dummy", Me.AppId))
	End Sub

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String, ByVal applicationId As Integer)
		MyBase.New(om, task, "app_user_access")
		Me.AppId = applicationId
		Me._queryBuilder.AddCondition("app_id", CompareOperator.Equals, New XmlFieldValue("dummy", Me.AppId))
	End Sub

	Public Sub New(ByVal om As DbConnectionSettings, ByVal task As String)
		MyBase.New(om, task, "app_user_access")
	End Sub

	''' <summary>
	''' Compares user_id with the field found on the user record itself, whereas FilterByUserId
	''' builds a new value from a number.
	''' </summary>
	Public Sub FilterByUserRecord(ByVal userRow As UserRecord2)
		Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, userRow.FindItem(userRow.GetQualifiedName("user_id"), False))
	End Sub

	Public Sub FilterByUserId(ByVal userId As Integer)
		Me._queryBuilder.AddCondition("user_id", CompareOperator.Equals, New XmlFieldValue("dummy", userId))
	End Sub

	Protected Overrides Function CreateEntity(ByVal rdr As IDataReader) As DataFieldBase
		Return New UserAccess(Me._database, rdr)
	End Function

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New UserAccess(Me._database)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Return New AppUserAccess(Me._database, Me._xmlNamespace, Me.AppId)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("app_user_access", "user_id")
	End Function

	''' <summary>
	''' Fills app_id from AppId only for rows that lack it.
	''' </summary>
	Protected Overrides Sub OnEntityLoaded(ByVal item As DataFieldBase)
		If Not item.GetRecord().HasNamedValue("app_id") Then
			item.GetRecord().SetValue("app_id", Me.AppId)
		End If
	End Sub
End Class

#End Region
