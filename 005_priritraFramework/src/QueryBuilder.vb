Imports System.Data.OleDb

''' <summary>
''' Builds an OleDb SELECT statement from separate SELECT, FROM, WHERE and ORDER BY string builders,
''' runs it, and returns a data reader. Positional parameters are collected alongside the WHERE
''' text. Top-level conditions are joined with AND, while conditions added between BeginGroup and
''' EndGroup are joined with OR and wrapped in parentheses. The connection and transaction it opens
''' can be reused across calls while keep-connection is on.
''' </summary>
Friend Class QueryBuilder
    Implements IDisposable

#Region " Private Members "

    ''' <summary>
    ''' Holds the full SQL text of the last command assembled by ExecuteReader.
    ''' </summary>
    Protected CommandText As String
    ''' <summary>
    ''' Set by SetFrom and used to qualify the outer side of the EXISTS joins and subquery joins.
    ''' InitFromBuilder resets it to empty, so those methods need SetFrom to run first.
    ''' </summary>
    Protected TableName As String
    Protected SelectClause As System.Text.StringBuilder
    Protected FromClause As System.Text.StringBuilder
    Protected WhereClause As System.Text.StringBuilder
    Protected OrderByClause As System.Text.StringBuilder
    ''' <summary>
    ''' OleDb binds parameters by position, so this list must stay in the same order as the "?"
    ''' markers appended to WhereClause; every method that adds a marker adds its parameter in the
    ''' same step.
    ''' </summary>
    Protected Parameters As ArrayList
    ''' <summary>
    ''' Becomes True only through SetIsolationLevel; until then ExecuteReader begins its transaction
    ''' at ReadUncommitted.
    ''' </summary>
    Protected UseTransaction As Boolean = False
    Protected IsolationLevel As System.Data.IsolationLevel
    Protected KeepConnection As Boolean = False
    Protected Connection As OleDbConnection
    ''' <summary>
    ''' True once a kept connection has been opened by ExecuteReader; together with KeepConnection
    ''' it decides whether the next call reuses Connection.
    ''' </summary>
    Protected ConnectionShared As Boolean = False
    ''' <summary>
    ''' Transaction begun on the kept connection, reused by later ExecuteReader calls until a new
    ''' connection is opened or CloseConnection runs.
    ''' </summary>
    Protected SharedTransaction As IDbTransaction
    ''' <summary>
    ''' Supplies the connection string, the provider kind checked by the EXISTS methods, and the
    ''' settings for the data node passed to BuildValueText.
    ''' </summary>
    Protected Session As DbConnectionSettings
    ''' <summary>
    ''' Counts the BeginGroup calls that are still open. At zero, the first condition adds " WHERE"
    ''' and later ones add " AND"; above zero, conditions inside the group are joined with " OR".
    ''' </summary>
    Protected NestingLevel As Integer = 0

    ''' <summary>
    ''' Stack of the enclosing groups' WHERE builders for nesting levels two and deeper, indexed
    ''' from 1 as a VB Collection; the level-one enclosing clause is kept in OuterWhereClause
    ''' instead.
    ''' </summary>
    Protected SavedClauses As Collection
    Protected OuterWhereClause As System.Text.StringBuilder

    ''' <summary>
    ''' When True, GetSelectClause ignores the select list, returns a row count aliased ListCount,
    ''' and clears the ordering.
    ''' </summary>
    Public CountOnly As Boolean = False

#End Region

#Region " Constructors "

    ''' <summary>
    ''' InitializeBuilders creates all four clause builders and the parameter list, so the Add
    ''' methods can append right after construction.
    ''' </summary>
    Public Sub New(ByVal settings As DbConnectionSettings)
        Session = settings
        InitializeBuilders()
    End Sub

#End Region

#Region " Public Methods "
    Public Function AsKeyword() As String
        Return " AS "
    End Function


    ''' <summary>
    ''' Resets every clause first, so conditions built earlier on this instance are discarded. It
    ''' then runs SELECT * FROM TableName WHERE KeyName = value. The value becomes a "?" parameter
    ''' or inlined text, depending on what the TextProperty reports from IsDirty.
    ''' </summary>
    Public Function ReadByText(ByVal TableName As String, ByVal KeyName As String, ByVal KeyValue As String) As System.Data.IDataReader
        InitializeBuilders()
        SetFrom(TableName)
        AddSelectColumn("*")
        AddCondition(KeyName, CompareOperator.Equals, New TextProperty("dummy", KeyValue))
        Return ExecuteReader()
    End Function
    ''' <summary>
    ''' Same flow as ReadByText, with the integer key wrapped in an XmlFieldValue.
    ''' </summary>
    Public Function ReadByNumber(ByVal TableName As String, ByVal KeyName As String, ByVal KeyValue As Integer) As System.Data.IDataReader
        InitializeBuilders()
        SetFrom(TableName)
        AddSelectColumn("*")
        AddCondition(KeyName, CompareOperator.Equals, New XmlFieldValue("dummy", KeyValue))
        Return ExecuteReader()
    End Function
    ''' <summary>
    ''' Appends to FromClause rather than replacing it, so it expects a fresh builder from
    ''' InitFromBuilder or InitializeBuilders. TableName keeps only the last name passed.
    ''' </summary>
    Public Sub SetFrom(ByVal An_object As String)
        TableName = An_object
        FromClause.Append("FROM " & An_object)
    End Sub
    Public Sub InitSelectBuilder()
        SelectClause = New System.Text.StringBuilder(200)
    End Sub
    Public Sub InitFromBuilder()
        FromClause = New System.Text.StringBuilder(50)
        TableName = ""
    End Sub
    ''' <summary>
    ''' The WHERE text and the parameter list are reset together so the "?" markers and their
    ''' parameters cannot drift out of step.
    ''' </summary>
    Public Sub InitWhereAndParams()
        WhereClause = New System.Text.StringBuilder(500)
        Parameters = New System.Collections.ArrayList(32)
    End Sub
    ''' <summary>
    ''' The first call writes the SELECT keyword and later calls prefix a comma; for example,
    ''' AddSelectColumn("a") then AddSelectColumn("b") gives "SELECT a, b".
    ''' </summary>
    Public Sub AddSelectColumn(ByVal FieldsList As String)
        If SelectClause.Length = 0 Then
            SelectClause.Append("SELECT " & FieldsList)
        Else
            SelectClause.Append(", " & FieldsList)
        End If
    End Sub
    Public Sub AddNullCheck(ByVal Field As String, ByVal IsNull As Boolean)
        ' Every condition method uses this same connector rule. At top level an empty clause gets
        ' " WHERE" and a non-empty one gets " AND". Inside a group, WhereClause is the group's own
        ' fresh builder, so its first condition gets no connector and each later one gets " OR".
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        ' True gives "Field IS NULL"; False gives "NOT Field IS NULL".
        If IsNull Then
            WhereClause.Append(" " & Field & " IS NULL ")
        Else
            WhereClause.Append(" NOT " & Field & " IS NULL ")
        End If
    End Sub
    ''' <summary>
    ''' Appends one comparison in one of three forms: a CONTAINS call, a parameterised comparison,
    ''' or a comparison with the value's text inlined.
    ''' </summary>
    Public Sub AddCondition(ByVal Field As String, ByVal Qualifier As CompareOperator, ByVal Value As EntityField)
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        ' CONTAINS always inlines the value text from BuildValueText and never uses a parameter.
        If Qualifier = CompareOperator.Contains Then
            WhereClause.Append(" CONTAINS(" & Field & "," & Value.BuildValueText(CreateDataNode()) & ") ")
        ElseIf Value.IsDirty() Then
            WhereClause.Append(" " & Field & " " & GetOperatorSymbol(Qualifier) & " ? ")
            Parameters.Add(Value.CreateParameter())
        Else
            WhereClause.Append(" " & Field & " " & GetOperatorSymbol(Qualifier) & Value.BuildValueText(CreateDataNode()) & " ")
        End If
    End Sub

    ''' <summary>
    ''' Appends a correlated subquery of the form EXISTS (SELECT * FROM TableValues WHERE
    ''' TableValues.Where = TableName.Join AND Field op Value). Join and Where may each carry a ":"
    ''' type suffix.
    ''' </summary>
    Public Sub AddExistsCondition(ByVal TableValues As String, ByVal Join As String, ByVal Where As String, ByVal Field As String, ByVal Qualifier As CompareOperator, ByVal Value As EntityField)
        ' The type tags default to DMPropertyUnknown, which matches neither case below, so CSTR is
        ' added only when both the Join and Where strings carry a type.
        Dim tableField As String = "DMPropertyUnknown"
        Dim tableValue As String = TableName & "." & Join
        Dim where_field As String = "DMPropertyUnknown"
        Dim where_table_value As String = TableValues & "." & Where

        If Session.Provider = DbConnectionSettings.ProviderKind.SnData Then
            'take only field from join and field value
            Dim fldArr() As String = Join.Split(":".ToCharArray)
            ' Only with the SnData provider is "Column:Type" split into a column and a type tag;
            ' without a colon, or with another provider, the whole string is used as the column
            ' name. Only the first two parts are read.
            If fldArr.Length > 1 Then
                tableValue = TableName & "." & fldArr(0)
                tableField = fldArr(1)
            End If

            Dim P() As String = Where.Split(":".ToCharArray)
            If P.Length > 1 Then
                where_table_value = TableValues & "." & P(0)
                where_field = P(1)
            End If
            'compare where and tablevalues field type
            Select Case tableField.ToUpper
                ' When one side is tagged integer and the other string, the integer side is
                ' wrapped in CSTR so both compare as text. For example, Join
                ' "CustId:DMPropertyInteger" on Orders with Where "Id:DMPropertyString" on Cust
                ' gives "Cust.Id = CSTR(Orders.CustId)". The tags are matched case-insensitively
                ' through ToUpper.
                Case "DMPROPERTYINTEGER"
                    Select Case where_field.ToUpper
                        Case "DMPROPERTYSTRING"
                            tableValue = "CSTR(" & tableValue & ")"
                    End Select
                Case "DMPROPERTYSTRING"
                    Select Case where_field.ToUpper
                        Case "DMPROPERTYINTEGER"
                            where_table_value = "CSTR(" & where_table_value & ")"
                    End Select
            End Select
        End If
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        ' The subquery's parenthesis opened here is closed at the end of the method, after the
        ' value condition has been added inside it.
        WhereClause.Append(" EXISTS (SELECT * FROM " & TableValues)
        WhereClause.Append(" WHERE " & where_table_value & " = " & tableValue)
        If Qualifier = CompareOperator.Contains Then
            WhereClause.Append(" AND CONTAINS(" & Field & "," & Value.BuildValueText(CreateDataNode()) & ") ")
        ElseIf Value.IsDirty() Then
            WhereClause.Append(" AND " & Field & " " & GetOperatorSymbol(Qualifier) & " ? ")
            Parameters.Add(Value.CreateParameter())
        Else
            WhereClause.Append(" AND " & Field & " " & GetOperatorSymbol(Qualifier) & " " & Value.BuildValueText(CreateDataNode()))
        End If
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' Same join and CSTR handling as AddExistsCondition, but the filter inside the EXISTS is Field
    ''' BETWEEN start AND end.
    ''' </summary>
    Public Sub AddExistsBetween(ByVal TableValues As String, ByVal Join As String, ByVal Where As String, ByVal Field As String, ByVal start As EntityField, ByVal [end] As EntityField)
        Dim tableField As String = "DMPropertyUnknown"
        Dim tableValue As String = TableName & "." & Join
        Dim where_field As String = "DMPropertyUnknown"
        Dim where_table_value As String = TableValues & "." & Where

        If Session.Provider = DbConnectionSettings.ProviderKind.SnData Then
            'take only field from join and field value
            Dim fldArr() As String = Join.Split(":".ToCharArray)
            If fldArr.Length > 1 Then
                tableValue = TableName & "." & fldArr(0)
                tableField = fldArr(1)
            End If
            Dim P() As String = Where.Split(":".ToCharArray)
            If P.Length > 1 Then
                where_table_value = TableValues & "." & P(0)
                where_field = P(1)
            End If
            'compare where and tablevalues field type
            Select Case tableField.ToUpper
                Case "DMPROPERTYINTEGER"
                    Select Case where_field.ToUpper
                        Case "DMPROPERTYSTRING"
                            tableValue = "CSTR(" & tableValue & ")"
                    End Select
                Case "DMPROPERTYSTRING"
                    Select Case where_field.ToUpper
                        Case "DMPROPERTYINTEGER"
                            where_table_value = "CSTR(" & where_table_value & ")"
                    End Select
            End Select
        End If
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" EXISTS (SELECT * FROM " & TableValues)
        WhereClause.Append(" WHERE " & where_table_value & " = " & tableValue)
        ' Only start's IsDirty decides the form, and both bounds follow it: two "?" markers with
        ' start's parameter added before end's, or both values inlined.
        If start.IsDirty() Then
            WhereClause.Append(" AND " & Field & " BETWEEN ? AND ? ")
            Parameters.Add(start.CreateParameter())
            Parameters.Add([end].CreateParameter())
        Else
            WhereClause.Append(" AND " & Field & " BETWEEN " & start.BuildValueText(CreateDataNode()) & " AND " & [end].BuildValueText(CreateDataNode()))
        End If
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' Puts two conditions, on FieldA and on FieldB, inside one EXISTS subquery, both joined with
    ''' AND after the join equality.
    ''' </summary>
    Public Sub AddExistsWithCondition(ByVal TableValuesA As String, ByVal JoinA As String, ByVal WhereA As String, ByVal FieldA As String, ByVal QualifierA As CompareOperator, ByVal ValueA As EntityField, ByVal FieldB As String, ByVal QualifierB As CompareOperator, ByVal ValueB As EntityField)
        Dim tableFieldA As String = "DMPropertyUnknown"
        Dim tableValueA As String = TableName & "." & JoinA
        Dim where_fieldA As String = "DMPropertyUnknown"
        Dim where_table_valueA As String = TableValuesA & "." & WhereA

        'take only field from join and field value
        Dim fldArrA() As String = JoinA.Split(":".ToCharArray)
        If fldArrA.Length > 1 Then
            tableValueA = TableName & "." & fldArrA(0)
            tableFieldA = fldArrA(1)
        End If
        Dim P() As String = WhereA.Split(":".ToCharArray)
        If P.Length > 1 Then
            where_table_valueA = TableValuesA & "." & P(0)
            where_fieldA = P(1)
        End If
        'compare where and tablevalues field type
        If Session.Provider = DbConnectionSettings.ProviderKind.SnData Then
            Select Case tableFieldA.ToUpper
                Case "DMPROPERTYINTEGER"
                    Select Case where_fieldA.ToUpper
                        Case "DMPROPERTYSTRING"
                            tableValueA = "CSTR(" & tableValueA & ")"
                    End Select
                Case "DMPROPERTYSTRING"
                    Select Case where_fieldA.ToUpper
                        Case "DMPROPERTYINTEGER"
                            where_table_valueA = "CSTR(" & where_table_valueA & ")"
                    End Select
            End Select
        End If
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" EXISTS (SELECT * FROM " & TableValuesA)
        WhereClause.Append(" WHERE " & where_table_valueA & " = " & tableValueA)
        If QualifierA = CompareOperator.Contains Then
            WhereClause.Append(" AND CONTAINS(" & FieldA & "," & ValueA.BuildValueText(CreateDataNode()) & ") ")
        ElseIf ValueA.IsDirty() Then
            WhereClause.Append(" AND " & FieldA & " " & GetOperatorSymbol(QualifierA) & " ? ")
            Parameters.Add(ValueA.CreateParameter())
        Else
            WhereClause.Append(" AND " & FieldA & " " & GetOperatorSymbol(QualifierA) & " " & ValueA.BuildValueText(CreateDataNode()))
        End If
        ' The second condition uses the same three-way choice; its parameter is added after
        ' ValueA's, matching the order of the "?" markers in the text.
        If QualifierB = CompareOperator.Contains Then
            WhereClause.Append(" AND CONTAINS(" & FieldB & "," & ValueB.BuildValueText(CreateDataNode()) & ") ")
        ElseIf ValueB.IsDirty() Then
            WhereClause.Append(" AND " & FieldB & " " & GetOperatorSymbol(QualifierB) & " ? ")
            Parameters.Add(ValueB.CreateParameter())
        Else
            WhereClause.Append(" AND " & FieldB & " " & GetOperatorSymbol(QualifierB) & " " & ValueB.BuildValueText(CreateDataNode()))
        End If
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' One EXISTS subquery holding a comparison on FieldA and a BETWEEN range on FieldB. As in
    ''' AddExistsWithCondition, the type suffix is split for every provider.
    ''' </summary>
    Public Sub AddExistsWithRange(ByVal TableValuesA As String, ByVal JoinA As String, ByVal WhereA As String, ByVal FieldA As String, ByVal QualifierA As CompareOperator, ByVal ValueA As EntityField, ByVal FieldB As String, ByVal StartB As EntityField, ByVal EndB As EntityField)
        Dim tableFieldA As String = "DMPropertyUnknown"
        Dim tableValueA As String = TableName & "." & JoinA
        Dim where_fieldA As String = "DMPropertyUnknown"
        Dim where_table_valueA As String = TableValuesA & "." & WhereA

        'take only field from join and field value
        Dim fldArrA() As String = JoinA.Split(":".ToCharArray)
        If fldArrA.Length > 1 Then
            tableValueA = TableName & "." & fldArrA(0)
            tableFieldA = fldArrA(1)
        End If

        Dim P() As String = WhereA.Split(":".ToCharArray)
        If P.Length > 1 Then
            where_table_valueA = TableValuesA & "." & P(0)
            where_fieldA = P(1)
        End If
        'compare where and tablevalues field type
        If Session.Provider = DbConnectionSettings.ProviderKind.SnData Then
            Select Case tableFieldA.ToUpper
                Case "DMPROPERTYINTEGER"
                    Select Case where_fieldA.ToUpper
                        Case "DMPROPERTYSTRING"
                            tableValueA = "CSTR(" & tableValueA & ")"
                    End Select
                Case "DMPROPERTYSTRING"
                    Select Case where_fieldA.ToUpper
                        Case "DMPROPERTYINTEGER"
                            where_table_valueA = "CSTR(" & where_table_valueA & ")"
                    End Select
            End Select
        End If

        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" EXISTS (SELECT * FROM " & TableValuesA)
        WhereClause.Append(" WHERE " & where_table_valueA & " = " & tableValueA)
        ' FieldA has no CONTAINS branch here; it is always written with the text returned by
        ' GetOperatorSymbol.
        If ValueA.IsDirty() Then
            WhereClause.Append(" AND " & FieldA & " " & GetOperatorSymbol(QualifierA) & " ? ")
            Parameters.Add(ValueA.CreateParameter())
        Else
            WhereClause.Append(" AND " & FieldA & " " & GetOperatorSymbol(QualifierA) & " " & ValueA.BuildValueText(CreateDataNode()))
        End If
        ' As in AddExistsBetween, StartB's IsDirty decides the form for both bounds.
        If StartB.IsDirty() Then
            WhereClause.Append(" AND " & FieldB & " BETWEEN ? AND ? ")
            Parameters.Add(StartB.CreateParameter())
            Parameters.Add(EndB.CreateParameter())
        Else
            WhereClause.Append(" AND " & FieldB & " BETWEEN " & StartB.BuildValueText(CreateDataNode()) & " AND " & EndB.BuildValueText(CreateDataNode()))
        End If
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' subQuery is placed verbatim inside EXISTS ( ). Any "?" it contains needs a matching
    ''' parameter added through AddParameter in marker order.
    ''' </summary>
    Public Sub AddExists(ByVal subQuery As String)
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" EXISTS (")
        WhereClause.Append(subQuery)
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' strIn is placed verbatim as the list or subquery; for example, AddIn("Id", "1,2,3") appends
    ''' " Id IN (1,2,3) " after the connector.
    ''' </summary>
    Public Sub AddIn(ByVal Field As String, ByVal strIn As String)
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" " & Field & " IN (")
        WhereClause.Append(strIn)
        WhereClause.Append(") ")
    End Sub

    ''' <summary>
    ''' Same as AddExists, but negated with NOT EXISTS.
    ''' </summary>
    Public Sub AddNotExists(ByVal strIn As String)
        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" NOT EXISTS (")
        WhereClause.Append(strIn)
        WhereClause.Append(") ")
    End Sub
    ''' <summary>
    ''' Builds EXISTS( SELECT 1 ...) from another list's builder, copying the text of its FROM and
    ''' WHERE clauses and then adding the comparison TableName.fieldName op otherTable.otherField.
    ''' Only the text is read from S; its Parameters list is not read.
    ''' </summary>
    Public Sub AddSubQueryJoin(ByVal list As EntityList, ByVal fieldName As String, ByVal qualifier As CompareOperator, ByVal otherTable As String, ByVal otherField As String)
        Dim S As QueryBuilder = list._queryBuilder

        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE")
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND")
            Else
                If WhereClause.Length > 0 Then WhereClause.Append(" OR")
            End If
        End If
        WhereClause.Append(" EXISTS(")
        WhereClause.Append(" SELECT 1 ")
        WhereClause.Append(" " & S.FromClause.ToString)
        WhereClause.Append(" " & S.WhereClause.ToString)
        ' A non-empty WHERE from S already starts with its own WHERE keyword, so the join
        ' comparison is joined with AND; otherwise this supplies the WHERE.
        If S.WhereClause.Length = 0 Then
            WhereClause.Append(" WHERE ")
        Else
            WhereClause.Append(" AND ")
        End If
        WhereClause.Append(TableName & "." & fieldName)
        WhereClause.Append(" " & GetOperatorSymbol(qualifier) & " ")
        WhereClause.Append(otherTable & "." & otherField)
        WhereClause.Append(") ")

    End Sub

    ''' <summary>
    ''' Appends a range condition in parentheses. BETWEEN is used when both bounds have values;
    ''' otherwise only the bounds present are written, using &gt;= for Min and &lt;= for Max.
    ''' </summary>
    Public Sub AddRangeCondition(ByVal Field As String, ByVal Min As EntityField, ByVal Max As EntityField)
        ' Records whether "(" was written, so the closing ")" at the end matches it. The only case
        ' without parentheses is the first condition inside a group.
        Dim isPar_group As Boolean = False

        Dim caseFix As Boolean = (NestingLevel = 0) And (WhereClause.Length = 0)
        If caseFix Then
            WhereClause.Append(" WHERE (")
            isPar_group = True
        Else
            If NestingLevel = 0 Then
                WhereClause.Append(" AND (")
                isPar_group = True
            Else
                If WhereClause.Length > 0 Then
                    WhereClause.Append(" OR (")
                    isPar_group = True
                End If
            End If
        End If
        ' With both bounds set, the single-bound branches below are skipped, and Min's IsDirty
        ' decides whether both bounds become parameters or both are inlined.
        If (Not Min.GetValue() Is Nothing) And (Not Max.GetValue() Is Nothing) Then
            If Min.IsDirty() Then
                WhereClause.Append(Field & " BETWEEN ? AND ? ")
                Parameters.Add(Min.CreateParameter())
                Parameters.Add(Max.CreateParameter())
            Else
                WhereClause.Append(Field & " BETWEEN " & Min.BuildValueText(CreateDataNode()) & " AND " & Max.BuildValueText(CreateDataNode()))
            End If
        Else
            ' With only Min set, the result is, for example, " WHERE (Price >= " followed by Min's
            ' value text and the closing parenthesis.
            If Not Min.GetValue() Is Nothing Then
                If Min.IsDirty() Then
                    WhereClause.Append(Field & " >= ? ")
                    Parameters.Add(Min.CreateParameter())
                Else
                    WhereClause.Append(Field & " >= " & Min.BuildValueText(CreateDataNode()))
                End If
            End If

            If Not Max.GetValue() Is Nothing Then
                If Max.IsDirty() Then
                    WhereClause.Append(Field & " <=  ? ")
                    Parameters.Add(Max.CreateParameter())
                Else
                    WhereClause.Append(Field & " <= " & Max.BuildValueText(CreateDataNode()) & " ")
                End If
            End If
        End If
        If isPar_group = True Then WhereClause.Append(")")
    End Sub

    ''' <summary>
    ''' Opens an OR group. At level one the current top-level clause is parked in OuterWhereClause
    ''' and a new stack is started; deeper levels push the enclosing group's builder. A fresh empty
    ''' builder then collects the group's own conditions.
    ''' </summary>
    Public Sub BeginGroup()
        NestingLevel += 1
        If NestingLevel = 1 Then
            OuterWhereClause = WhereClause
            SavedClauses = New Collection
        Else
            SavedClauses.Add(WhereClause)
        End If
        WhereClause = New System.Text.StringBuilder(1000)
    End Sub

    ''' <summary>
    ''' Closes the innermost group, and each call must pair with an earlier BeginGroup. A non-empty
    ''' group is wrapped in parentheses and appended to the enclosing clause. An empty group just
    ''' restores the enclosing builder unchanged, so it adds no text.
    ''' </summary>
    Public Sub EndGroup()
        NestingLevel -= 1
        If WhereClause.Length > 0 Then
            If NestingLevel > 0 Then
                Dim TmpWhere As System.Text.StringBuilder
                ' After the decrement, NestingLevel equals the 1-based index where BeginGroup
                ' stored the enclosing builder. For example, going from level 2 back to 1 reads
                ' Item(1), which was stored when level 2 was opened.
                TmpWhere = SavedClauses.Item(NestingLevel)
                SavedClauses.Remove(NestingLevel)
                If TmpWhere.Length = 0 Then
                    ' An empty enclosing group gets the nested group with no connector; otherwise
                    ' it is joined with OR, keeping the OR rule that applies inside groups.
                    TmpWhere.Append("(" & WhereClause.ToString & ")")
                Else
                    TmpWhere.Append(" OR (" & WhereClause.ToString & ")")
                End If
                WhereClause = TmpWhere
            Else
                ' Back at top level, the whole group is attached with " WHERE (" or " AND ("; for
                ' example, A and B added in one group on an empty clause give " WHERE ( A ... OR B
                ' ...)".
                Dim sbTmp2 As System.Text.StringBuilder
                sbTmp2 = WhereClause
                WhereClause = OuterWhereClause
                If WhereClause.Length = 0 Then
                    WhereClause.Append(" WHERE (")
                Else
                    WhereClause.Append(" AND (")
                End If
                WhereClause.Append(sbTmp2.ToString)
                WhereClause.Append(")")
            End If
        Else
            If NestingLevel > 0 Then
                WhereClause = SavedClauses.Item(NestingLevel)
                SavedClauses.Remove(NestingLevel)
            Else
                WhereClause = OuterWhereClause
            End If
        End If
    End Sub

    ''' <summary>
    ''' Conditions outside a group are already joined with AND, so there is nothing to add.
    ''' </summary>
    Public Sub AddJoinAnd()
    End Sub

    ''' <summary>
    ''' Builds a comma-separated ORDER BY list; Ascending then Descending calls give "ORDER BY a
    ''' ASC, b DESC". Only those two LoadMode values write a field.
    ''' </summary>
    Public Sub AddOrderBy(ByVal FieldName As String, ByVal Order As LoadMode)
        If OrderByClause.Length = 0 Then
            OrderByClause.Append("ORDER BY")
        Else
            OrderByClause.Append(",")
        End If
        Select Case Order
            Case (LoadMode.Ascending)
                OrderByClause.Append(" " & FieldName & " ASC")
            Case (LoadMode.Descending)
                OrderByClause.Append(" " & FieldName & " DESC")
        End Select
    End Sub

    Public Sub InitOrderBuilder()
        OrderByClause = New System.Text.StringBuilder(200)
    End Sub


#Region " Select Builder "

    ''' <summary>
    ''' In count mode the ordering builder is replaced with an empty one. This also removes the
    ''' ordering from later executions on this instance until AddOrderBy is called again.
    ''' </summary>
    Protected Function GetSelectClause() As String
        Dim selectText As String
        If CountOnly Then
            selectText = "SELECT COUNT(*) AS ListCount"
            OrderByClause = New System.Text.StringBuilder
        Else
            selectText = SelectClause.ToString
        End If
        Return selectText
    End Function

    ''' <summary>
    ''' Joins the four clauses with single spaces, attaches the parameters in list order, opens or
    ''' reuses a connection, and always runs the command inside a transaction.
    ''' </summary>
    Public Function ExecuteReader() As System.Data.IDataReader
        ' A VB upper bound of 6 gives seven slots: four clauses and the three separators between
        ' them.
        Dim strArray(6) As String
        strArray(0) = GetSelectClause()
        strArray(1) = " "
        strArray(2) = FromClause.ToString
        strArray(3) = " "
        strArray(4) = WhereClause.ToString
        strArray(5) = " "
        strArray(6) = OrderByClause.ToString
        CommandText = String.Concat(strArray)
        Dim cmd As System.Data.IDbCommand = New OleDbCommand(CommandText)
        cmd.CommandType = System.Data.CommandType.Text
        Dim prm As System.Data.OleDb.OleDbParameter
        For Each prm In Parameters
            cmd.Parameters.Add(prm)
        Next

        ' Open a Connection
        If KeepConnection And (ConnectionShared) Then
            cmd.Connection = Connection
        Else
            Try
                Connection = New OleDbConnection(GetConnectionString)
                Connection.Open()
                cmd.Connection = Connection
            Catch exp As System.Exception
                Throw New DatabaseConnectionException(exp)
            End Try
            ' A new connection has no transaction yet, so the stored one is cleared; with
            ' keep-connection on, the new connection is then marked for reuse by later calls.
            SharedTransaction = Nothing
            If KeepConnection Then ConnectionShared = True
        End If

        Dim tran As IDbTransaction
        ' A kept shared transaction takes priority. Otherwise the level from SetIsolationLevel is
        ' used if it was set, and ReadUncommitted is the fallback.
        If KeepConnection And ConnectionShared And (SharedTransaction IsNot Nothing) Then
            tran = SharedTransaction
        ElseIf UseTransaction Then
            tran = cmd.Connection.BeginTransaction(IsolationLevel)
        Else
            tran = cmd.Connection.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted)
        End If
        ' Storing the transaction lets later calls on the same kept connection reuse it instead of
        ' beginning another one.
        If KeepConnection Then SharedTransaction = tran

        cmd.Transaction = tran

        Dim dataReader As IDataReader
        Try
            ' Without keep-connection, CloseConnection behaviour makes closing the reader also
            ' close the connection; a kept connection stays open until CloseConnection or Dispose.
            If KeepConnection Then
                dataReader = cmd.ExecuteReader(CommandBehavior.Default)
            Else
                dataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            End If
        Catch
            ' On failure, a connection that is not kept has its transaction disposed and is closed
            ' before the original exception is rethrown; a kept connection stays open.
            If Not KeepConnection Then
                tran.Dispose()
                Connection.Close()
            End If
            Throw
        End Try

        Return dataReader
    End Function

    ''' <summary>
    ''' Acts only on a kept, shared connection. It resets the flags so the next ExecuteReader opens
    ''' a fresh connection and transaction.
    ''' </summary>
    Public Sub CloseConnection()
        If (KeepConnection) And ConnectionShared Then
            Connection.Close()
            ConnectionShared = False
            SharedTransaction = Nothing
        End If
    End Sub

#End Region


#End Region

#Region " Protected Methods "
    ''' <summary>
    ''' Affects only transactions begun after this call, not a shared transaction already stored.
    ''' </summary>
    Public Sub SetIsolationLevel(ByVal level As System.Data.IsolationLevel)
        IsolationLevel = level
        UseTransaction = True
    End Sub


    Public Sub EnableKeepConnection()
        KeepConnection = True

    End Sub

    ''' <summary>
    ''' Does not close an open shared connection. CloseConnection does nothing once KeepConnection
    ''' is False, so it needs to be called before this.
    ''' </summary>
    Public Sub DisableKeepConnection()
        KeepConnection = False

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Resets the clause builders and parameters only; NestingLevel, CountOnly and the connection
    ''' state are left as they are.
    ''' </summary>
    Protected Sub InitializeBuilders()
        InitSelectBuilder()
        InitFromBuilder()
        InitWhereAndParams()
        InitOrderBuilder()
    End Sub



    ''' <summary>
    ''' Maps a comparison operator to its SQL symbol; LikeString gives lowercase "like", and
    ''' Contains or any unmapped value gives an empty string.
    ''' </summary>
    Public Function GetOperatorSymbol(ByVal qualifier As CompareOperator) As String
        Dim Operand As String
        Select Case qualifier
            Case (CompareOperator.Equals)
                Operand = "="
            Case (CompareOperator.GreaterThan)
                Operand = ">"
            Case (CompareOperator.GreaterThanOrEqualTo)
                Operand = ">="
            Case (CompareOperator.LessThan)
                Operand = "<"
            Case (CompareOperator.LessThanOrEqualTo)
                Operand = "<="
            Case (CompareOperator.NotEqualTo)
                Operand = "<>"
            Case (CompareOperator.LikeString)
                Operand = "like"
            Case Else
                Operand = ""
        End Select
        Return Operand
    End Function

    Public Function GetConnectionString() As String
        Return Session.GetConnectionString()
    End Function

    ''' <summary>
    ''' Each call returns a new ObjectDefinition built from Session and named "dummy", used only as
    ''' the argument to BuildValueText.
    ''' </summary>
    Private Function CreateDataNode() As DataNode
        Return New ObjectDefinition(Session, "dummy")
    End Function

    ''' <summary>
    ''' Supplies parameters for "?" markers inside raw text passed to AddExists, AddIn or
    ''' AddNotExists. They must be added in the same position the markers take among all others.
    ''' </summary>
    Public Sub AddParameter(ByVal p1 As System.Data.OleDb.OleDbParameter)
        Parameters.Add(p1)
    End Sub

#End Region


#Region "IDisposable Members"


    ''' <summary>
    ''' Closes the connection only if it is open; the stored transaction and the ConnectionShared
    ''' flag are left unchanged.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Connection IsNot Nothing Then
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End If
    End Sub

#End Region


End Class
