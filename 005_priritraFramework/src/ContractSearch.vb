''' <summary>
''' Builds the WHERE clause for loading contract records from cm_contract, keyed on contract_id.
''' Each public Filter, Search, Require, Include or Exclude method appends conditions to the shared
''' _queryBuilder inherited from EntityList, so a caller makes several calls to build up one query
''' before loading. Text searches reach into related tables through correlated EXISTS subqueries:
''' co_organisation for the other party, cm_contract_text with cm_drop_down_item for typed contract
''' text, doc_document for documents and wf_schedule for schedule dates. Where a value is embedded
''' into hand-written SQL, its parameters are appended straight after the AddExists call in the
''' order the values occur in the text. The stored TypeId is handed to every ContractRecord that the
''' overrides at the end create.
''' </summary>
Friend NotInheritable Class ContractSearch
	Inherits EntityList

	''' <summary>
	''' Record type id given at construction; it is passed to each ContractRecord built by
	''' CreateNewEntity and CreateEntity, and to the copy made by CreateInstance.
	''' </summary>
	Protected TypeId As Integer

	Public Sub New(ByVal recordTypeId As Integer, ByVal database As DbConnectionSettings, ByVal xmlNamespace As String)
		' Fixes the base table as cm_contract and the key column as contract_id; every correlated
		' subquery in this class refers back to cm_contract.contract_id.
		MyBase.New(database, xmlNamespace, "cm_contract", "contract_id", LoadMode.getBookmark)
		Me.TypeId = recordTypeId
	End Sub

#Region "Properties"

	Public Sub FilterContractId(ByVal contractId As Integer)
		' Adds a single equality condition on the key column; calling it more than once adds one
		' condition per call.
		Me._queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractId))
	End Sub

	Public Sub FilterContractIdNotEqual(ByVal contractId As Integer)
		Me._queryBuilder.AddCondition("contract_id", CompareOperator.NotEqualTo, New XmlFieldValue("dummy", contractId))
	End Sub

	''' <summary>
	''' Finds records where the contract's title contains 'value' anywhere in the string.
	''' </summary>
	Public Sub FilterTitleContains(ByVal value As String)
		' Wraps the value in % on both sides so the LIKE matches anywhere in the title; for
		' example "lease" becomes "%lease%".
		Me.FilterTitle("%" & value & "%", CompareOperator.LikeString)
	End Sub

	Public Sub FilterTitleEquals(ByVal value As String)
		Me.FilterTitle(value, CompareOperator.Equals)
	End Sub

	Public Sub FilterTitleAtLeast(ByVal value As String)
		Me.FilterTitle(value, CompareOperator.GreaterThanOrEqualTo)
	End Sub

	Public Sub FilterTitleAtMost(ByVal value As String)
		Me.FilterTitle(value, CompareOperator.LessThanOrEqualTo)
	End Sub

	Public Sub FilterTitleAbove(ByVal value As String)
		Me.FilterTitle(value, CompareOperator.GreaterThan)
	End Sub

	Public Sub FilterTitleBelow(ByVal value As String)
		Me.FilterTitle(value, CompareOperator.LessThan)
	End Sub

	''' <summary>
	''' With both bounds present this adds one range condition; with only one present it falls back
	''' to a one-sided filter, for example ("B", "") gives title &gt;= "B"; with both empty or
	''' Nothing it adds nothing at all.
	''' </summary>
	Public Sub FilterTitleRange(ByVal fromValue As String, ByVal toValue As String)
		If Not String.IsNullOrEmpty(fromValue) And Not String.IsNullOrEmpty(toValue) Then
			Me._queryBuilder.AddRangeCondition("title", New TextProperty("dummy1", fromValue), New TextProperty("dummy2", toValue))
		Else
			If (Not String.IsNullOrEmpty(fromValue)) Then
				Me.FilterTitle(fromValue, CompareOperator.GreaterThanOrEqualTo)
			ElseIf (Not String.IsNullOrEmpty(toValue)) Then
				Me.FilterTitle(toValue, CompareOperator.LessThanOrEqualTo)
			End If
		End If
	End Sub

	''' <summary>
	''' Shared by all the single-column title filters, so only the operator and the already-prepared
	''' value change between them.
	''' </summary>
	Private Sub FilterTitle(ByVal value As String, ByVal compareOp As CompareOperator)
		Me._queryBuilder.AddCondition("title", compareOp, New TextProperty("dummy", value))
	End Sub

	''' <summary>
	''' Passes True to AddNullCheck on title, while ExcludeTitleColumn passes False for the same
	''' column.
	''' </summary>
	Public Sub IncludeTitleColumn()
		Me._queryBuilder.AddNullCheck("title", True)
	End Sub

	Public Sub ExcludeTitleColumn()
		Me._queryBuilder.AddNullCheck("title", False)
	End Sub

	''' <summary>
	''' Finds records where the contract's summary contains 'value' anywhere in the string.
	''' </summary>
	Public Sub FilterSummaryContains(ByVal value As String)
		Me.FilterSummary("%" & value & "%", CompareOperator.LikeString)
	End Sub

	Public Sub FilterSummaryEquals(ByVal value As String)
		Me.FilterSummary(value, CompareOperator.Equals)
	End Sub

	Public Sub FilterSummaryAtLeast(ByVal value As String)
		Me.FilterSummary(value, CompareOperator.GreaterThanOrEqualTo)
	End Sub

	Public Sub FilterSummaryAtMost(ByVal value As String)
		Me.FilterSummary(value, CompareOperator.LessThanOrEqualTo)
	End Sub

	Public Sub FilterSummaryAbove(ByVal value As String)
		Me.FilterSummary(value, CompareOperator.GreaterThan)
	End Sub

	Public Sub FilterSummaryBelow(ByVal value As String)
		Me.FilterSummary(value, CompareOperator.LessThan)
	End Sub

	''' <summary>
	''' Follows the same pattern as FilterTitleRange, applied to the summary column.
	''' </summary>
	Public Sub FilterSummaryRange(ByVal fromValue As String, ByVal toValue As String)
		If Not String.IsNullOrEmpty(fromValue) And Not String.IsNullOrEmpty(toValue) Then
			Me._queryBuilder.AddRangeCondition("summary", New TextProperty("dummy1", fromValue), New TextProperty("dummy2", toValue))
		Else
			If (Not String.IsNullOrEmpty(fromValue)) Then
				Me.FilterSummary(fromValue, CompareOperator.GreaterThanOrEqualTo)
			ElseIf (Not String.IsNullOrEmpty(toValue)) Then
				Me.FilterSummary(toValue, CompareOperator.LessThanOrEqualTo)
			End If
		End If
	End Sub

	Private Sub FilterSummary(ByVal value As String, ByVal compareOp As CompareOperator)
		Me._queryBuilder.AddCondition("summary", compareOp, New TextProperty("dummy", value))
	End Sub

	Public Sub IncludeSummaryColumn()
		Me._queryBuilder.AddNullCheck("summary", True)
	End Sub

	Public Sub ExcludeSummaryColumn()
		Me._queryBuilder.AddNullCheck("summary", False)
	End Sub
#End Region

#Region "Links forward (1-to-M)"

	''' <summary>
	''' Finds records which are linked from the contract's 'contract type'.
	''' </summary>
	Public Sub FilterContractTypeId(ByVal contractTypeId As Integer)
		Me._queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))
	End Sub

	''' <summary>
	''' Finds records which are linked from the contract's 'business unit'.
	''' </summary>
	Public Sub FilterBusinessUnit(ByVal businessUnits As EntityList)
		' Uses the given EntityList, which the caller has already filtered, as the source of an IN
		' clause on bus_unit_id.
		Me._queryBuilder.AppendInClause("bus_unit_id", businessUnits)
	End Sub

	''' <summary>
	''' Finds records which are linked from the contract's 'status'.
	''' </summary>
	Public Sub FilterStatusTypeId(ByVal statusTypeId As Integer)
		Me._queryBuilder.AddCondition("status_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", statusTypeId))
	End Sub

	Public Sub FilterStatusType(ByVal systemCode As String)
		' Runs a separate lookup on status types filtered by system code; Load runs here, so this
		' filter queries the database while the condition is being built.
		Dim statusTypes As New StatusType(Me._database, Me._xmlNamespace, True)
		statusTypes.FilterBySystemCode(systemCode)
		statusTypes.Load()
		' Restricts status_type_id to the status types just loaded, qualified by the
		' cm_status_type key name.
		_queryBuilder.AppendInClauseFor("status_type_id", DataNode.QualifyWithHash("cm_status_type", "status_type_id"), statusTypes)
	End Sub

	Public Sub ApplyStatusFilters()
		' Places the "C" and "X" status filters inside one group, so a change to the codes or
		' their number stays within this single BeginGroup and EndGroup pair.
		Me._queryBuilder.BeginGroup()
		Me.FilterStatusType("C")
		Me.FilterStatusType("X")
		Me._queryBuilder.EndGroup()
	End Sub

	''' <summary>
	''' Finds records whose title, summary, other party, contract text or documents match the text.
	''' </summary>
	Public Sub FilterTextContains(ByVal value As String, ByVal searchDocuments As Boolean)
		' searchValue gets the % wrapping for the LIKE on text columns, while value stays raw so
		' AddTextCondition can still test whether it parses as a number or date.
		Me.AddTextCondition(CompareOperator.LikeString, value, "%" & value & "%", searchDocuments)
	End Sub

	Public Sub FilterTextEquals(ByVal value As String)
		' For exact and comparison operators, value and searchValue are the same string, and
		' document content is never searched.
		Me.AddTextCondition(CompareOperator.Equals, value, value, False)
	End Sub

	Public Sub FilterTextBelow(ByVal value As String)
		Me.AddTextCondition(CompareOperator.LessThan, value, value, False)
	End Sub

	Public Sub FilterTextAtMost(ByVal value As String)
		Me.AddTextCondition(CompareOperator.LessThanOrEqualTo, value, value, False)
	End Sub

	Public Sub FilterTextAbove(ByVal value As String)
		Me.AddTextCondition(CompareOperator.GreaterThan, value, value, False)
	End Sub

	Public Sub FilterTextAtLeast(ByVal value As String)
		Me.AddTextCondition(CompareOperator.GreaterThanOrEqualTo, value, value, False)
	End Sub

	Public Sub SearchContractText(ByVal fromValue As String, ByVal toValue As String)
		' Both bounds present gives a grouped BETWEEN over every text source; otherwise the method
		' falls back to a one-sided AddTextCondition, and with both bounds empty it adds nothing.
		If Not String.IsNullOrEmpty(fromValue) And Not String.IsNullOrEmpty(toValue) Then
			' The same two TextProperty objects are reused by every range check in this group,
			' including the hand-written drop-down subquery.
			Dim fromText As New TextProperty("dummy", fromValue)
			Dim toText As New TextProperty("dummy", toValue)

			Me._queryBuilder.BeginGroup()
			Me._queryBuilder.AddRangeCondition("title", fromText, toText)
			Me._queryBuilder.AddRangeCondition("summary", fromText, toText)
			Me._queryBuilder.AddExistsBetween("co_organisation", "other_party_id", "organisation_id", "name", fromText, toText)
			Me._queryBuilder.AddExistsBetween("co_organisation", "other_party_id", "organisation_id", "aka", fromText, toText)
			Me._queryBuilder.AddExistsBetween("cm_contract_text", "contract_id", "contract_id", "text_value", fromText, toText)
			' The numeric range is added only when both bounds parse as decimals; for example "10"
			' to "20" adds numeric_value BETWEEN 10 AND 20, while "10" to "abc" adds no numeric
			' check.
			If (Me.ParseDecimal(fromValue).HasValue And Me.ParseDecimal(toValue).HasValue) Then
				Me._queryBuilder.AddExistsBetween("cm_contract_text", "contract_id", "contract_id", "numeric_value", New DecimalField("dummy", Me.ParseDecimal(fromValue).Value), New DecimalField("dummy", Me.ParseDecimal(toValue).Value))
			End If
			' When both bounds parse as dates, schedule dates are also range-checked through
			' FilterScheduleRange, which adds its own parameters.
			If (Me.ParseDate(fromValue).HasValue And Me.ParseDate(toValue).HasValue) Then
				Me.FilterScheduleRange(Me.ParseDate(fromValue).Value, Me.ParseDate(toValue).Value)
			End If
			' The drop-down display name has no builder helper here, so the subquery is written by
			' hand and the bound values are spliced in through BuildValueText.
			Me._queryBuilder.AddExists("select * FROM cm_contract_text, cm_drop_down_item WHERE cm_contract_text.contract_id = cm_contract.contract_id AND cm_contract_text.drop_down_item_id = cm_drop_down_item.drop_down_item_id and cm_drop_down_item.displayName BETWEEN " & fromText.BuildValueText(Nothing) & " AND " & toText.BuildValueText(Nothing))

			' These parameters must follow the AddExists above in from-then-to order, matching the
			' order of the two values in its BETWEEN text.
			If (fromText.IsDirty()) Then
				Me._queryBuilder.AddParameter(fromText.CreateParameter())
			End If
			If (toText.IsDirty()) Then
				Me._queryBuilder.AddParameter(toText.CreateParameter())
			End If

			' Documents are linked through source_ns holding the qualified contract key name and
			' source_ref holding contract_id; their description is range-checked.
			Me._queryBuilder.AddExistsWithRange("doc_document", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "description", fromText, toText)

			Me._queryBuilder.EndGroup()
		Else
			If (Not String.IsNullOrEmpty(fromValue)) Then
				Me.AddTextCondition(CompareOperator.GreaterThanOrEqualTo, fromValue, fromValue, False)
			ElseIf (Not String.IsNullOrEmpty(toValue)) Then
				Me.AddTextCondition(CompareOperator.LessThanOrEqualTo, toValue, toValue, False)
			End If
		End If
	End Sub

	''' <summary>
	''' Core of every FilterText method. Inside one group it compares title, summary, the other
	''' party's name and aka, contract text values, drop-down display names and document
	''' descriptions with searchValue; it adds numeric and date checks when the raw value parses,
	''' and a document full-text check when asked to.
	''' </summary>
	Private Sub AddTextCondition(ByVal compareOp As CompareOperator, ByVal value As String, ByVal searchValue As String, ByVal searchDocuments As Boolean)
		Me._queryBuilder.BeginGroup()
		Me._queryBuilder.AddCondition("title", compareOp, New TextProperty("dummy", searchValue))
		Me._queryBuilder.AddCondition("summary", compareOp, New TextProperty("dummy", searchValue))
		' The other party is reached by matching cm_contract.other_party_id to
		' co_organisation.organisation_id, once for name and once for aka.
		Me._queryBuilder.AddExistsCondition("co_organisation", "other_party_id", "organisation_id", "name", compareOp, New TextProperty("dummy", searchValue))
		Me._queryBuilder.AddExistsCondition("co_organisation", "other_party_id", "organisation_id", "aka", compareOp, New TextProperty("dummy", searchValue))
		Me._queryBuilder.AddExistsCondition("cm_contract_text", "contract_id", "contract_id", "text_value", compareOp, New TextProperty("dummy", searchValue))
		If (Me.ParseDecimal(value).HasValue) Then
			Dim numericOperator As CompareOperator = compareOp
			' A LIKE or contains pattern has no meaning for a number, so it becomes Equals; for
			' example FilterTextContains("12", False) checks numeric_value = 12 while the text
			' columns check LIKE "%12%".
			If (compareOp = CompareOperator.Contains Or compareOp = CompareOperator.LikeString) Then
				numericOperator = CompareOperator.Equals
			End If
			Me._queryBuilder.AddExistsCondition("cm_contract_text", "contract_id", "contract_id", "numeric_value", numericOperator, New DecimalField("dummy", Me.ParseDecimal(value).Value))
		End If
		If (Me.ParseDate(value).HasValue) Then
			Dim dateOperator As CompareOperator
			dateOperator = compareOp
			' As for numeric_value, a LIKE or contains pattern becomes Equals for the dates.
			If (compareOp = CompareOperator.Contains Or compareOp = CompareOperator.LikeString) Then
				dateOperator = CompareOperator.Equals
			End If
			Me.AddScheduleCondition(Me.ParseDate(value).Value, Me._queryBuilder.GetOperatorSymbol(dateOperator))
		End If
		' searchValue is wrapped in a TextProperty so that BuildValueText can render it into the
		' hand-written drop-down subquery below.
		Dim searchText As New TextProperty("dummy", searchValue)
		Me._queryBuilder.AddExists("select * FROM cm_contract_text, cm_drop_down_item WHERE cm_contract_text.contract_id = cm_contract.contract_id AND cm_contract_text.drop_down_item_id = cm_drop_down_item.drop_down_item_id and cm_drop_down_item.displayName " & Me._queryBuilder.GetOperatorSymbol(compareOp) & " " & searchText.BuildValueText(Nothing))

		' The parameter is added right after the subquery that uses it, keeping parameters in the
		' same order as the SQL text.
		If (searchText.IsDirty()) Then
			Me._queryBuilder.AddParameter(searchText.CreateParameter())
		End If

		' Document descriptions are always compared with the same operator and searchValue as the
		' other text sources.
		Me._queryBuilder.AddExistsWithCondition("doc_document", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "description", compareOp, New TextProperty("dummy", searchValue))
		' The full-text check on document content is added only for pattern searches with
		' searchDocuments set, and the term is wrapped in double quotes.
		If (searchDocuments = True And (compareOp = CompareOperator.Contains Or compareOp = CompareOperator.LikeString)) Then
			Me._queryBuilder.AddExistsWithCondition("doc_document", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "document", CompareOperator.Contains, New TextProperty("dummy", ("""" & searchValue & """")))
		End If
		Me._queryBuilder.EndGroup()
	End Sub

	''' <summary>
	''' Searches only documents linked to the contract: their description with a %value% LIKE, and
	''' their content as well when searchContent is True.
	''' </summary>
	Public Sub SearchDocuments(ByVal value As String, ByVal searchContent As Boolean)
		Dim pattern As String = "%" & value & "%"

		' The group is opened only when there are two conditions to combine; the matching EndGroup
		' sits under the same test, so the two If blocks must stay in step.
		If (searchContent = True) Then
			Me._queryBuilder.BeginGroup()
		End If

		Me._queryBuilder.AddExistsWithCondition("doc_document", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "description", CompareOperator.LikeString, New TextProperty("dummy", pattern))

		If (searchContent = True) Then
			Me._queryBuilder.AddExistsWithCondition("doc_document", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "document", CompareOperator.Contains, New TextProperty("dummy", ("""" & value & """")))
			Me._queryBuilder.EndGroup()
		End If
	End Sub


	''' <summary>
	''' Finds records which are 'linked from' contract text.
	''' </summary>
	Public Sub FilterTypedTextContains(ByVal value As String, ByVal textTypeId As Integer, ByVal searchDocuments As Boolean)
		' Adds the pattern condition only for contract text of the given textTypeId;
		' searchDocuments is not passed on.
		Me.AddTypedTextCondition(CompareOperator.LikeString, value, "%" & value & "%", textTypeId)
	End Sub

	Public Sub FilterTypedTextEquals(ByVal value As String, ByVal textTypeId As Integer)
		Me.AddTypedTextCondition(CompareOperator.Equals, value, value, textTypeId)
	End Sub

	Public Sub FilterTypedTextBelow(ByVal value As String, ByVal textTypeId As Integer)
		Me.AddTypedTextCondition(CompareOperator.LessThan, value, value, textTypeId)
	End Sub

	Public Sub FilterTypedTextAtLeast(ByVal value As String, ByVal textTypeId As Integer)
		Me.AddTypedTextCondition(CompareOperator.GreaterThanOrEqualTo, value, value, textTypeId)
	End Sub

	Public Sub FilterTypedTextAbove(ByVal value As String, ByVal textTypeId As Integer)
		Me.AddTypedTextCondition(CompareOperator.GreaterThan, value, value, textTypeId)
	End Sub

	Public Sub FilterTypedTextAtMost(ByVal value As String, ByVal textTypeId As Integer)
		Me.AddTypedTextCondition(CompareOperator.LessThanOrEqualTo, value, value, textTypeId)
	End Sub

	''' <summary>
	''' A typed counterpart to SearchContractText: with both bounds it checks drop-down names,
	''' text_value and numeric_value in one group; with one bound it falls back to a one-sided
	''' comparison, and with none it adds nothing.
	''' </summary>
	Public Sub SearchTypedText(ByVal fromValue As String, ByVal toValue As String, ByVal textTypeId As Integer)
		If Not String.IsNullOrEmpty(fromValue) And Not String.IsNullOrEmpty(toValue) Then
			Dim fromText As New TextProperty("dummy", fromValue)
			Dim toText As New TextProperty("dummy", toValue)

			Me._queryBuilder.BeginGroup()
			' textTypeId is an Integer, so ToString yields only digits that are embedded directly
			' into the SQL, while the text bounds go through BuildValueText.
			Me._queryBuilder.AddExists("select * FROM cm_contract_text, cm_drop_down_item WHERE cm_contract_text.text_type_id = " & textTypeId.ToString() & " AND cm_contract_text.contract_id = cm_contract.contract_id AND cm_contract_text.drop_down_item_id = cm_drop_down_item.drop_down_item_id and cm_drop_down_item.displayName BETWEEN " & fromText.BuildValueText(Nothing) & " AND " & toText.BuildValueText(Nothing))

			If (fromText.IsDirty()) Then
				Me._queryBuilder.AddParameter(fromText.CreateParameter())
			End If
			If (toText.IsDirty()) Then
				Me._queryBuilder.AddParameter(toText.CreateParameter())
			End If

			' The text_value range is limited to rows whose text_type_id equals textTypeId.
			Me._queryBuilder.AddExistsWithRange("cm_contract_text", "contract_id", "contract_id", "text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", textTypeId), "text_value", fromText, toText)
			If (Me.ParseDecimal(fromValue).HasValue And Me.ParseDecimal(toValue).HasValue) Then
				Me._queryBuilder.AddExistsBetween("cm_contract_text", "contract_id", "contract_id", "numeric_value", New DecimalField("dummy", Me.ParseDecimal(fromValue).Value), New DecimalField("dummy", Me.ParseDecimal(toValue).Value))
			End If
			Me._queryBuilder.EndGroup()
		Else
			If (Not String.IsNullOrEmpty(fromValue)) Then
				Me.AddTypedTextCondition(CompareOperator.GreaterThanOrEqualTo, fromValue, fromValue, textTypeId)
			ElseIf (Not String.IsNullOrEmpty(toValue)) Then
				Me.AddTypedTextCondition(CompareOperator.LessThanOrEqualTo, toValue, toValue, textTypeId)
			End If
		End If
	End Sub

	''' <summary>
	''' Restricts every check to cm_contract_text rows of textTypeId: the drop-down display name,
	''' text_value, and numeric_value when the raw value parses as a decimal, all inside one group.
	''' </summary>
	Private Sub AddTypedTextCondition(ByVal compareOp As CompareOperator, ByVal value As String, ByVal searchValue As String, ByVal textTypeId As Integer)
		Me._queryBuilder.BeginGroup()
		Dim searchText As New TextProperty("dummy", searchValue)
		' Drop-down rows are joined by drop_down_item_id and compared with the operator symbol
		' returned by the query builder.
		Me._queryBuilder.AddExists("select * FROM cm_contract_text, cm_drop_down_item WHERE cm_contract_text.text_type_id = " & textTypeId.ToString() & " AND cm_contract_text.contract_id = cm_contract.contract_id AND cm_contract_text.drop_down_item_id = cm_drop_down_item.drop_down_item_id and cm_drop_down_item.displayName " & Me._queryBuilder.GetOperatorSymbol(compareOp) & " " & searchText.BuildValueText(Nothing))

		If (searchText.IsDirty()) Then
			Me._queryBuilder.AddParameter(searchText.CreateParameter())
		End If

		Me._queryBuilder.AddExistsWithCondition("cm_contract_text", "contract_id", "contract_id", "text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", textTypeId), "text_value", compareOp, New TextProperty("dummy", searchValue))

		' The numeric check uses the raw value, not the %-wrapped searchValue, so "5" matched as
		' Contains still becomes numeric_value = 5.
		If (Me.ParseDecimal(value).HasValue) Then
			Dim numericOperator As CompareOperator
			numericOperator = compareOp
			If (compareOp = CompareOperator.Contains Or compareOp = CompareOperator.LikeString) Then
				numericOperator = CompareOperator.Equals
			End If
			Dim numericValue As New DecimalField("dummy", Me.ParseDecimal(value).Value)
			' Written by hand so the numeric comparison carries the text_type_id restriction as
			' well.
			Me._queryBuilder.AddExists("select * FROM cm_contract_text WHERE cm_contract_text.text_type_id = " & textTypeId.ToString() & " AND cm_contract_text.contract_id = cm_contract.contract_id AND cm_contract_text.numeric_value " & Me._queryBuilder.GetOperatorSymbol(numericOperator) & " " & numericValue.BuildValueText(Nothing))

			If (numericValue.IsDirty()) Then
				Me._queryBuilder.AddParameter(numericValue.CreateParameter())
			End If
		End If
		Me._queryBuilder.EndGroup()
	End Sub

	''' <summary>
	''' Passes True as notExists, so this adds NOT EXISTS: it matches contracts with no filled-in
	''' text row of that type.
	''' </summary>
	Public Sub RequireTextType(ByVal textTypeId As Integer)
		Me.AddTextTypeCondition(textTypeId, True)
	End Sub

	''' <summary>
	''' Passes False, so this adds EXISTS: it matches contracts that have at least one filled-in
	''' text row of that type.
	''' </summary>
	Public Sub ExcludeTextType(ByVal textTypeId As Integer)
		Me.AddTextTypeCondition(textTypeId, False)
	End Sub

	Private Sub AddTextTypeCondition(ByVal textTypeId As Integer, ByVal notExists As Boolean)
		' A text row counts only if at least one of drop_down_item_id, numeric_value or text_value
		' is not NULL.
		Dim sql As String = "select * FROM cm_contract_text WHERE cm_contract_text.text_type_id = " + (textTypeId.ToString() + (" AND cm_contract_text.contract_id = cm_contract.contract_id AND (cm_contract_text.drop_down_item_id IS NOT NULL OR cm_contract_text.numeric_value IS NOT NULL OR cm_contract_text.text_value IS NOT NULL)"))
		If notExists = True Then
			Me._queryBuilder.AddNotExists(sql)
		Else
			Me._queryBuilder.AddExists(sql)
		End If
	End Sub

	''' <summary>
	''' Returns a Decimal when TryParse succeeds under the current culture; on failure the function
	''' ends without a Return, so VB gives back Nothing and HasValue is False.
	''' </summary>
	Private Function ParseDecimal(ByVal text As String) As Decimal?
		Dim result As Decimal

		If (Decimal.TryParse(text, result)) Then
			Return result
		End If
	End Function

	''' <summary>
	''' Same pattern as ParseDecimal: a DateTime on a successful parse under the current culture,
	''' otherwise Nothing.
	''' </summary>
	Private Function ParseDate(ByVal text As String) As DateTime?
		Dim result As DateTime

		If (DateTime.TryParse(text, result)) Then
			Return result
		End If
	End Function

	''' <summary>
	''' Finds records which are 'linked from' contract parties.
	''' </summary>
	Public Sub FilterContractRole(ByVal userId As Integer)
		' Matches contracts with a role row whose role_ns is the qualified sec_user key name and
		' whose role_ref is the given user id, whatever the role type.
		Me._queryBuilder.AddExistsWithCondition("cm_contract_role", "contract_id", "contract_id", "role_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("sec_user", "user_id")), "role_ref", CompareOperator.Equals, New XmlFieldValue("dummy", userId))
	End Sub

	''' <summary>
	''' Like FilterContractRole but also requires the given role_type_id.
	''' </summary>
	Public Sub SearchContractRoles(ByVal userId As Integer, ByVal roleTypeId As Integer)
		Dim userNamespace As New TextProperty("dummy", DataNode.QualifyWithHash("sec_user", "user_id"))
		Dim roleType As New XmlFieldValue("dummy", roleTypeId)
		' userId is an Integer and is concatenated directly, while the namespace and role type go
		' through BuildValueText.
		Me._queryBuilder.AddExists("select * FROM CM_Contract_Role WHERE CM_Contract_Role.contract_id = CM_Contract.contract_id AND CM_contract_role.role_ns = " & userNamespace.BuildValueText(Nothing) & " AND CM_contract_role.role_ref = " & userId.ToString() & " AND CM_contract_role.role_type_id = " & roleType.BuildValueText(Nothing))

		' The namespace parameter is added before the role type because it occurs first in the SQL
		' text above.
		If (userNamespace.IsDirty()) Then
			Me._queryBuilder.AddParameter(userNamespace.CreateParameter())
		End If
		If (roleType.IsDirty()) Then
			Me._queryBuilder.AddParameter(roleType.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' Matches contracts whose contract type defines at least one role with selectionOption other
	''' than 'N' and which have a user assigned to that role type.
	''' </summary>
	Public Sub RequireContractTypeRole()
		Me._queryBuilder.AddExists("select * FROM CM_contract_type_role WHERE CM_contract_type_role.contract_type_id = CM_contract.contract_type_id AND CM_Contract_type_role.selectionOption <> 'N' AND EXISTS (select * FROM CM_contract_role WHERE CM_contract_role.contract_id = CM_contract.contract_id AND CM_contract_role.role_type_id = CM_contract_type_role.role_type_id AND CM_contract_role.role_ns = '" & DataNode.QualifyWithHash("sec_user", "user_id") & "' AND role_ref IS NOT NULL)")
	End Sub

	''' <summary>
	''' Matches contracts with a user assigned to the given role type; parameters follow the SQL
	''' order, role type first and then namespace.
	''' </summary>
	Public Sub FilterRoleTypeAssigned(ByVal roleTypeId As Integer)
		Dim roleType As New XmlFieldValue("dummy", roleTypeId)
		Dim userNamespace As New TextProperty("dummy", DataNode.QualifyWithHash("sec_user", "user_id"))
		Me._queryBuilder.AddExists("select * FROM CM_contract_role WHERE CM_contract_role.contract_id = CM_contract.contract_id AND CM_contract_role.role_type_id = " & roleType.BuildValueText(Nothing) & " AND CM_contract_role.role_ns = " & userNamespace.BuildValueText(Nothing) & " AND role_ref IS NOT NULL")

		If (roleType.IsDirty()) Then
			Me._queryBuilder.AddParameter(roleType.CreateParameter())
		End If
		If (userNamespace.IsDirty()) Then
			Me._queryBuilder.AddParameter(userNamespace.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' The counterpart of RequireContractTypeRole: it uses NOT EXISTS inside, so it matches
	''' contracts where at least one role that the type defines with selectionOption other than 'N'
	''' has no user assigned.
	''' </summary>
	Public Sub FilterUnassignedContractTypeRoles()
		Me._queryBuilder.AddExists("select * FROM CM_contract_type_role WHERE CM_contract_type_role.contract_type_id = CM_contract.contract_type_id AND CM_Contract_type_role.selectionOption <> 'N' AND NOT EXISTS (select * FROM CM_contract_role WHERE CM_contract_role.contract_id = CM_contract.contract_id AND CM_contract_role.role_type_id = CM_contract_type_role.role_type_id AND CM_contract_role.role_ns = '" & DataNode.QualifyWithHash("sec_user", "user_id") & "' AND role_ref IS NOT NULL)")
	End Sub

	''' <summary>
	''' Matches contracts whose type defines this role type with selectionOption other than 'N' but
	''' which have no user assigned to it.
	''' </summary>
	Public Sub SearchRoleTypeAssignments(ByVal roleTypeId As Integer)
		Dim roleType As New XmlFieldValue("dummy", roleTypeId)
		Dim userNamespace As New TextProperty("dummy", DataNode.QualifyWithHash("sec_user", "user_id"))
		Me._queryBuilder.AddExists("select * FROM CM_contract_type_role WHERE CM_Contract.contract_type_id = CM_contract_type_role.contract_type_id AND CM_contract_type_role.role_type_id = " & roleType.BuildValueText(Nothing) & " AND CM_contract_type_role.selectionOption <> 'N'")
		Me._queryBuilder.AddNotExists("select * FROM CM_contract_role WHERE CM_contract_role.contract_id = CM_contract.contract_id AND CM_contract_role.role_type_id = " & roleType.BuildValueText(Nothing) & " AND CM_contract_role.role_ns = " & userNamespace.BuildValueText(Nothing) & " AND role_ref IS NOT NULL")

		' roleType occurs once in each of the two subqueries, so its parameter is added twice
		' before the namespace that comes last in the SQL.
		If (roleType.IsDirty()) Then
			Me._queryBuilder.AddParameter(roleType.CreateParameter())
			Me._queryBuilder.AddParameter(roleType.CreateParameter())
		End If
		If (userNamespace.IsDirty()) Then
			Me._queryBuilder.AddParameter(userNamespace.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' Checks only that the contract's type defines this role type with selectionOption other than
	''' 'N', whether or not anyone is assigned.
	''' </summary>
	Public Sub FilterContractTypeRoleRequired(ByVal roleTypeId As Integer)
		Dim roleType As New XmlFieldValue("dummy", roleTypeId)
		Me._queryBuilder.AddExists("select * FROM CM_contract_type_role WHERE CM_Contract.contract_type_id = CM_contract_type_role.contract_type_id AND CM_contract_type_role.role_type_id = " & roleType.BuildValueText(Nothing) & " AND CM_contract_type_role.selectionOption <> 'N'")

		If (roleType.IsDirty()) Then
			Me._queryBuilder.AddParameter(roleType.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' Finds records which are linked to the contract's other party.
	''' </summary>
	Public Sub FilterOtherPartyId(ByVal otherPartyId As Integer)
		Me._queryBuilder.AddCondition("other_party_id", CompareOperator.Equals, New XmlFieldValue("dummy", otherPartyId))
	End Sub

	Public Sub FilterOtherPartyContains(ByVal value As String)
		Me.FilterOtherParty("%" & value & "%", CompareOperator.LikeString)
	End Sub

	Public Sub FilterOtherPartyEquals(ByVal value As String)
		Me.FilterOtherParty(value, CompareOperator.Equals)
	End Sub

	Public Sub FilterOtherPartyAtLeast(ByVal value As String)
		Me.FilterOtherParty(value, CompareOperator.GreaterThanOrEqualTo)
	End Sub

	Public Sub FilterOtherPartyAtMost(ByVal value As String)
		Me.FilterOtherParty(value, CompareOperator.LessThanOrEqualTo)
	End Sub

	Public Sub FilterOtherPartyAbove(ByVal value As String)
		Me.FilterOtherParty(value, CompareOperator.GreaterThan)
	End Sub

	Public Sub FilterOtherPartyBelow(ByVal value As String)
		Me.FilterOtherParty(value, CompareOperator.LessThan)
	End Sub

	''' <summary>
	''' Name and aka are range-checked inside one group; with only one bound it falls back to a
	''' one-sided FilterOtherParty, and with none it adds nothing.
	''' </summary>
	Public Sub FilterOtherPartyName(ByVal fromValue As String, ByVal toValue As String)
		If Not String.IsNullOrEmpty(fromValue) And Not String.IsNullOrEmpty(toValue) Then
			Me._queryBuilder.BeginGroup()
			Me._queryBuilder.AddExistsBetween("CO_Organisation", "other_party_id", "organisation_id", "name", New TextProperty("dummy1", fromValue), New TextProperty("dummy2", toValue))
			Me._queryBuilder.AddExistsBetween("CO_Organisation", "other_party_id", "organisation_id", "aka", New TextProperty("dummy1", fromValue), New TextProperty("dummy2", toValue))
			Me._queryBuilder.EndGroup()
		Else
			If (Not String.IsNullOrEmpty(fromValue)) Then
				Me.FilterOtherParty(fromValue, CompareOperator.GreaterThanOrEqualTo)
			ElseIf (Not String.IsNullOrEmpty(toValue)) Then
				Me.FilterOtherParty(toValue, CompareOperator.LessThanOrEqualTo)
			End If
		End If
	End Sub

	''' <summary>
	''' Shared by the FilterOtherParty* methods: it compares the linked organisation's name and aka
	''' inside one group.
	''' </summary>
	Private Sub FilterOtherParty(ByVal value As String, ByVal compareOp As CompareOperator)
		Me._queryBuilder.BeginGroup()
		Me._queryBuilder.AddExistsCondition("CO_Organisation", "other_party_id", "organisation_id", "name", compareOp, New TextProperty("dummy", value))
		Me._queryBuilder.AddExistsCondition("CO_Organisation", "other_party_id", "organisation_id", "aka", compareOp, New TextProperty("dummy", value))
		Me._queryBuilder.EndGroup()
	End Sub

	''' <summary>
	''' Passes True to AddNullCheck on other_party_id, while ExcludeOtherPartyColumn passes False.
	''' </summary>
	Public Sub IncludeOtherPartyColumn()
		Me._queryBuilder.AddNullCheck("other_party_id", True)
	End Sub

	Public Sub ExcludeOtherPartyColumn()
		Me._queryBuilder.AddNullCheck("other_party_id", False)
	End Sub

	''' <summary>
	''' Finds records which are 'linked from' their related contract types.
	''' </summary>
	Public Sub FilterContractTypeMaster(ByVal otherPartyId As Integer)
		' Combines three conditions: the given other party, status system code "O", and a contract
		' type whose master_contract flag is not 'N'.
		Me.FilterOtherPartyId(otherPartyId)
		Me.FilterStatusType("O")
		Me._queryBuilder.AddExistsCondition("cm_contract_type", "contract_type_id", "contract_type_id", "master_contract", CompareOperator.NotEqualTo, New TextProperty("dummy", "N"))
	End Sub

	''' <summary>
	''' Finds records which are 'linked from' contract types with the same sub- or master-contract.
	''' </summary>
	Public Sub ApplyContractFilters(ByVal contractId As Integer, ByVal includeSelf As Boolean, ByVal includeMaster As Boolean, ByVal includeSubContracts As Boolean)
		' Up to three alternatives go in one group: the contract itself, its sub-contracts through
		' master_contract_id, and its master.
		Me._queryBuilder.BeginGroup()
		If (includeSelf = True) Then
			Me._queryBuilder.AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractId))
		End If
		If (includeSubContracts = True) Then
			Me._queryBuilder.AddCondition("master_contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractId))
		End If
		If (includeMaster = True) Then
			Dim contractValue As New XmlFieldValue("dummy", contractId)
			' Finds the master by asking whether a second copy of cm_contract, aliased CM2, is the
			' given contract and points its master_contract_id at the outer row.
			Me._queryBuilder.AddExists("select * FROM CM_contract AS CM2 WHERE CM2.master_contract_id = CM_contract.contract_id AND CM2.contract_id = " & contractValue.BuildValueText(Nothing))
			If (contractValue.IsDirty()) Then
				Me._queryBuilder.AddParameter(contractValue.CreateParameter())
			End If
		End If
		Me._queryBuilder.EndGroup()

		' Runs whatever the flags were, storing contractId under Contract2.MasterChildBaseColumn.
		Me.SetColumnValue(Contract2.MasterChildBaseColumn, contractId)
	End Sub

	''' <summary>
	''' Like FilterContractTypeMaster but tests the contract type's sub_contract flag and adds no
	''' status filter.
	''' </summary>
	Public Sub FilterSubContractType(ByVal otherPartyId As Integer)
		Me.FilterOtherPartyId(otherPartyId)
		Me._queryBuilder.AddExistsCondition("cm_contract_type", "contract_type_id", "contract_type_id", "sub_contract", CompareOperator.NotEqualTo, New TextProperty("dummy", "N"))
	End Sub

	''' <summary>
	''' Matches contracts that are the master of at least one other contract.
	''' </summary>
	Public Sub RequireSubContracts()
		Me._queryBuilder.AddExists("select * FROM CM_contract AS CM2 WHERE CM2.master_contract_id = CM_Contract.contract_id")
	End Sub

#End Region

#Region "Links back (M-to-1)"

	''' <summary>
	''' Passes False to AddNullCheck on master_contract_id, while IncludeMasterContractColumn passes
	''' True.
	''' </summary>
	Public Sub ExcludeMasterContractColumn()
		Me._queryBuilder.AddNullCheck("master_contract_id", False)
	End Sub

	Public Sub IncludeMasterContractColumn()
		Me._queryBuilder.AddNullCheck("master_contract_id", True)
	End Sub

#End Region

#Region "Links forward & back (M-to-M)"

	''' <summary>
	''' Finds records which are 'linked from' contract schedules, which indicates that the contract has this schedule.
	''' </summary>
	Public Sub FilterScheduleDueInDays(ByVal days As Integer)
		Dim currentDate As DateTime = Today
		Dim startOfDay As DateTime = DateSerial(currentDate.Year, currentDate.Month, currentDate.Day)
		' Matches schedules whose next_event_date is on or before midnight today plus days.
		' Example: days = 7 gives next_event_date <= today + 7 at 00:00. Negative days move the
		' bound back.
		Me._queryBuilder.AddExistsWithCondition("wf_schedule", "contract_id", "source_ref", "source_ns", CompareOperator.Equals, New TextProperty("dummy", DataNode.QualifyWithHash("cm_contract", "contract_id")), "next_event_date", CompareOperator.LessThanOrEqualTo, New DateTimeValue("dummy", startOfDay.AddDays(days)))
	End Sub

	''' <summary>
	''' Unlike the other schedule filters, this compares only next_event_date and never falls back
	''' to last_event_date.
	''' </summary>
	Public Sub FilterScheduleTypeDue(ByVal days As Integer, ByVal schedTypeId As Integer)
		Dim currentDate As DateTime = Today
		' DateSerial takes only the year, month and day, so the bound is midnight of today moved
		' by days; for example days = 3 gives midnight three days ahead.
		Dim dueDate As New DateTimeValue("dummy", DateSerial(currentDate.Year, currentDate.Month, currentDate.Day).AddDays(days))
		' BuildValueText receives the record of a freshly created ContractRecord; schedTypeId is
		' an Integer concatenated as digits.
		Dim dueDateText As String = dueDate.BuildValueText(Me.CreateNewEntity().GetRecord())
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND sched_type_id = " & schedTypeId & " AND next_event_date <= " & dueDateText)

		If (dueDate.IsDirty()) Then
			Me._queryBuilder.AddParameter(dueDate.CreateParameter())
		End If
	End Sub

	Private Function GetScheduleExistsSql() As String
		' Base correlated subquery for every schedule filter: schedules point at a contract
		' through source_ns, set to the qualified contract key name in quotes, and source_ref.
		' Callers append further " AND ..." text, so this must end on a complete condition.
		Return "select * FROM wf_schedule WHERE wf_schedule.source_ns = '" & DataNode.QualifyWithHash("cm_contract", "contract_id") & "' AND source_ref = cm_contract.contract_id"
	End Function

	''' <summary>
	''' Despite the Days suffix, these methods take a date and only choose the operator passed to
	''' AddScheduleTypeCondition; the Date variants do the same without a schedule type.
	''' </summary>
	Public Sub FilterScheduleEqualsDays(ByVal eventDate As Date, ByVal schedTypeId As Integer)
		Me.AddScheduleTypeCondition(eventDate, schedTypeId, "=")
	End Sub

	Public Sub FilterScheduleEqualsDate(ByVal eventDate As Date)
		Me.AddScheduleCondition(eventDate, "=")
	End Sub

	Public Sub FilterScheduleBeforeDays(ByVal eventDate As Date, ByVal schedTypeId As Integer)
		Me.AddScheduleTypeCondition(eventDate, schedTypeId, "<")
	End Sub

	Public Sub FilterScheduleBeforeDate(ByVal eventDate As Date)
		Me.AddScheduleCondition(eventDate, "<")
	End Sub

	Public Sub FilterScheduleAfterDays(ByVal eventDate As Date, ByVal schedTypeId As Integer)
		Me.AddScheduleTypeCondition(eventDate, schedTypeId, ">")
	End Sub

	Public Sub FilterScheduleAfterDate(ByVal eventDate As Date)
		Me.AddScheduleCondition(eventDate, ">")
	End Sub

	Public Sub FilterScheduleFromDays(ByVal eventDate As Date, ByVal schedTypeId As Integer)
		Me.AddScheduleTypeCondition(eventDate, schedTypeId, ">=")
	End Sub

	Public Sub FilterScheduleFromDate(ByVal eventDate As Date)
		Me.AddScheduleCondition(eventDate, ">=")
	End Sub

	Public Sub FilterScheduleUntilDays(ByVal eventDate As Date, ByVal schedTypeId As Integer)
		Me.AddScheduleTypeCondition(eventDate, schedTypeId, "<=")
	End Sub

	Public Sub FilterScheduleUntilDate(ByVal eventDate As Date)
		Me.AddScheduleCondition(eventDate, "<=")
	End Sub

	Public Sub FilterScheduleBetween(ByVal fromDate As Date, ByVal toDate As Date, ByVal schedTypeId As Integer)
		Dim fromValue As New DateTimeValue("dummy", fromDate)
		Dim toValue As New DateTimeValue("dummy", toDate)
		' A schedule matches when next_event_date is in range or, if that is NULL, when
		' last_event_date is; each bound therefore occurs twice in the SQL.
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND sched_type_id = " & schedTypeId & " AND (next_event_date BETWEEN " & fromValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " AND " & toValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " OR (next_event_date IS NULL AND last_event_date BETWEEN " & fromValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " AND " & toValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & "))")

		' The bounds occur in the order from, to, from, to in the SQL, so the parameter pairs are
		' added twice in that same order.
		If (fromValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(fromValue.CreateParameter())
		End If
		If (toValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(toValue.CreateParameter())
		End If

		If (fromValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(fromValue.CreateParameter())
		End If
		If (toValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(toValue.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' Same as FilterScheduleBetween without the schedule type restriction; SearchContractText
	''' calls it when both search bounds parse as dates.
	''' </summary>
	Public Sub FilterScheduleRange(ByVal fromDate As Date, ByVal toDate As Date)
		Dim fromValue As New DateTimeValue("dummy", fromDate)
		Dim toValue As New DateTimeValue("dummy", toDate)
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND (next_event_date BETWEEN " & fromValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " AND " & toValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " OR (next_event_date IS NULL AND last_event_date BETWEEN " & fromValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " AND " & toValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & "))")

		If (fromValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(fromValue.CreateParameter())
		End If
		If (toValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(toValue.CreateParameter())
		End If

		If (fromValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(fromValue.CreateParameter())
		End If
		If (toValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(toValue.CreateParameter())
		End If
	End Sub

	''' <summary>
	''' Adds NOT EXISTS: it matches contracts with no schedule of this type that has either event
	''' date set.
	''' </summary>
	Public Sub RequireScheduleEvents(ByVal schedTypeId As Integer)
		Me._queryBuilder.AddNotExists(Me.GetScheduleExistsSql() & " AND sched_type_id = " & schedTypeId & " AND (next_event_date IS NOT NULL OR last_event_date IS NOT NULL)")
	End Sub

	''' <summary>
	''' The EXISTS counterpart of RequireScheduleEvents: at least one schedule of this type has a
	''' next or last event date.
	''' </summary>
	Public Sub SelectScheduleEvents(ByVal schedTypeId As Integer)
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND sched_type_id = " & schedTypeId & " AND (next_event_date IS NOT NULL OR last_event_date IS NOT NULL)")
	End Sub

	''' <summary>
	''' The operator symbol is spliced in as given, so callers pass only the fixed symbols used
	''' above.
	''' </summary>
	Private Sub AddScheduleTypeCondition(ByVal eventDate As Date, ByVal schedTypeId As Integer, ByVal operatorSymbol As String)
		Dim dateValue As New DateTimeValue("dummy", eventDate)
		' Falls back to last_event_date only when next_event_date is NULL; for example, with "<" a
		' schedule whose next date is empty but whose last date is earlier than eventDate still
		' matches.
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND sched_type_id = " & schedTypeId & " AND (next_event_date " & operatorSymbol & " " & dateValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " OR (next_event_date IS NULL AND last_event_date " & operatorSymbol & " " & dateValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & "))")

		' The date occurs twice in the SQL, so the same parameter is added twice.
		If (dateValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(dateValue.CreateParameter())
			Me._queryBuilder.AddParameter(dateValue.CreateParameter())
		End If

	End Sub

	''' <summary>
	''' Same as AddScheduleTypeCondition without the sched_type_id restriction; AddTextCondition
	''' calls it with the symbol from GetOperatorSymbol.
	''' </summary>
	Private Sub AddScheduleCondition(ByVal eventDate As Date, ByVal operatorSymbol As String)
		Dim dateValue As New DateTimeValue("dummy", eventDate)
		Me._queryBuilder.AddExists(Me.GetScheduleExistsSql() & " AND (next_event_date " & operatorSymbol & " " & dateValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & " OR (next_event_date IS NULL AND last_event_date " & operatorSymbol & " " & dateValue.BuildValueText(Me.CreateNewEntity().GetRecord()) & "))")

		If (dateValue.IsDirty()) Then
			Me._queryBuilder.AddParameter(dateValue.CreateParameter())
			Me._queryBuilder.AddParameter(dateValue.CreateParameter())
		End If

	End Sub


#End Region

	''' <summary>
	''' Creates an empty record of the stored type; the schedule filters also call this to obtain a
	''' record for BuildValueText.
	''' </summary>
	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New ContractRecord(Me.TypeId, Me._database)
	End Function

	''' <summary>
	''' Builds a record of the stored type from the current row of the reader.
	''' </summary>
	Protected Overrides Function CreateEntity(ByVal reader As IDataReader) As DataFieldBase
		Return New ContractRecord(Me.TypeId, Me._database, reader)
	End Function

	''' <summary>
	''' Creates a new, separate search with the same type, database and namespace.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return New ContractSearch(Me.TypeId, Me._database, Me._xmlNamespace)
	End Function

	''' <summary>
	''' Returns the same qualified key name that the schedule and document subqueries store in
	''' source_ns.
	''' </summary>
	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_contract", "contract_id")
	End Function


End Class
