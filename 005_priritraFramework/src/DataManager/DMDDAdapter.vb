' Builds a database update script as one text by walking the tables, indexes, columns, data rows
' and raw SQL commands of a DMDDUpdateScript and appending SQL and comment text to a shared
' StringBuilder. generateScript is the entry point: it creates the builder, and every Append
' method writes into it, so they only work during or after that call. The SQL shape (CREATE TABLE,
' ALTER TABLE, CREATE INDEX, INSERT, UPDATE, DELETE) lives here. Subclasses supply dialect
' details: comment delimiters, batch separators, typed literals, column defaults, the version
' literal and whether CLUSTERED is allowed.
Imports System.Text

Namespace DataManager
    Public MustInherit Class DMDDAdapter


        ''' <summary>
        ''' Indent used before each column, index column and inserted field name so that list items
        ''' sit one level inside their parentheses.
        ''' </summary>
        Public Const myTab As String = "   "
        ''' <summary>
        ''' Output buffer shared by every Append method; it is replaced on each generateScript call,
        ''' so text from an earlier run is never carried over.
        ''' </summary>
        Protected scriptBuilder As StringBuilder
        ''' <summary>
        ''' Source of tables, version numbers, the dictionary and keyed commands; set once by the
        ''' constructor and read throughout generation.
        ''' </summary>
        Protected updateScript As DMDDUpdateScript

        ''' <summary>
        ''' Format passed to nested scripts built in appendExecProc, so embedded before/after column
        ''' scripts come out in the same dialect as the outer script.
        ''' </summary>
        Protected Friend MustOverride Function GetFormat() As scriptOutputFormatEnum
        Friend MustOverride Sub AppendColumnDefault(ByVal myColumn As ColumnDefinition)
        ''' <summary>
        ''' Called for data values that are not pre-quoted but carry a type name, letting the
        ''' subclass write a dialect-specific literal instead of a plain quoted string.
        ''' </summary>
        Friend MustOverride Sub AppendTypedValue(ByVal fieldValue As String, ByVal typeName As String)
        Friend MustOverride Sub AppendCommentStart()
        Friend MustOverride Sub AppendCommentEnd()
        ''' <summary>
        ''' Written after each complete statement so the script runs as separate batches.
        ''' </summary>
        Friend MustOverride Sub AppendBatchSeparator()
        ''' <summary>
        ''' Also used as the child key in appendSql to pick the SQL text meant for this database
        ''' format, and printed in the script header.
        ''' </summary>
        Friend MustOverride Function GetDatabaseFormatName() As String
        Friend MustOverride Function GetVersionLiteral() As String
        Friend MustOverride Function SupportsClustered() As Boolean

        ''' <summary>
        ''' Width of the text area in every comment line; it is Shared, so changing it affects all
        ''' adapter instances at once.
        ''' </summary>
        Public Shared scriptWidth As Integer = 70

        Friend Sub New(ByVal a As DMDDUpdateScript)
            updateScript = a
        End Sub
        Public Function generateScript() As String
            scriptBuilder = New StringBuilder(100000)

            Dim thisTable As DMDDUpdateScriptTable
            Dim thisColumn As ColumnDefinition


            ' A single-command script gets only a start/end banner pair and no version update; a
            ' full script gets the descriptive header.
            If updateScript.IsSingleCommand Then
                AppendBeginTriggerBanner()
            Else
                AppendScriptHeader()
            End If

            ' For each table the order is fixed: drop old indexes, change columns, create indexes,
            ' then data rows, then raw SQL commands.
            For Each thisTable In updateScript.GetCreatedTables()

                scriptBuilder.Append(vbCrLf + vbCrLf)

                Dim isTableActive As Boolean = True
                Dim processColumns As Boolean = True
                ' Create tables emit their columns inside CREATE TABLE, so the separate column
                ' pass is turned off; Drop tables skip both index and column passes but still emit
                ' their data rows and SQL commands below.
                Select Case thisTable.tableUpdateMode

                    Case tableUpdateModeEnum.Create
                        ' Table is new in new version
                        appendCreateTable(thisTable)
                        processColumns = False

                    Case tableUpdateModeEnum.NoAction, tableUpdateModeEnum.Alter
                        ' Altering table columns

                    Case tableUpdateModeEnum.Drop
                        ' Deleting table from database
                        isTableActive = False
                        processColumns = False

                End Select


                If isTableActive Then
                    ' First index pass drops indexes that are being modified or dropped, so column
                    ' changes run while those old index definitions are absent.
                    For Each i As DMDDUpdateScriptIndex In thisTable.indexesByNumber
                        scriptBuilder.Append(vbCrLf)
                        Select Case i.indexUpdateMode
                            Case indexUpdateModeEnum.Modify, indexUpdateModeEnum.Drop
                                appendDropIndex(i)
                        End Select
                    Next
                End If


                If processColumns Then
                    ' Add, drop or modify columns
                    For Each thisColumn In thisTable.columnsByNumber
                        scriptBuilder.Append(vbCrLf)
                        ' ModifyDefault runs the full column change and then lets the subclass
                        ' write the new default.
                        Select Case thisColumn.UpdateState
                            Case ColumnKind.Add
                                AppendAddColumn(thisColumn)
                            Case ColumnKind.Drop
                                AppendDropColumn(thisColumn)
                            Case ColumnKind.Modify
                                AppendColumnChange(thisColumn)
                            Case ColumnKind.ModifyDefault
                                AppendColumnChange(thisColumn)
                                AppendColumnDefault(thisColumn)
                        End Select
                    Next

                End If

                If isTableActive Then

                    ' Second index pass creates new indexes and recreates modified ones after the
                    ' columns are final; a Modify index is therefore dropped in the first pass and
                    ' rebuilt here.
                    For Each i As DMDDUpdateScriptIndex In thisTable.indexesByNumber
                        scriptBuilder.Append(vbCrLf)
                        Select Case i.indexUpdateMode
                            Case indexUpdateModeEnum.Create, indexUpdateModeEnum.Modify
                                appendCreateIndex(i)
                        End Select
                    Next

                End If

                scriptBuilder.Append(vbCrLf)


                Dim d As DMDDUpdateScriptData
                Dim cmd As XmlChildReader

                ' Data statements come after the schema steps so inserted or updated rows can use
                ' any columns added above.
                For Each d In thisTable.dataRecords
                    Select Case d.dataUpdateMode
                        Case dataUpdateModeEnum.Create
                            appendCreateData(d)
                        Case dataUpdateModeEnum.Modify
                            appendModifyData(d)
                        Case dataUpdateModeEnum.Delete
                            appendDeleteData(d)
                    End Select
                Next

                For Each cmd In thisTable.sqlCommands
                    appendSql(cmd)
                Next

            Next


            ' Closing step: single-command scripts end the banner; other scripts record the target
            ' version unless it is the literal "CUSTOM".
            If updateScript.IsSingleCommand Then
                appendEndBlockComment()
            ElseIf Not updateScript.UpgradeTo = "CUSTOM" Then
                AppendVersionUpdate(updateScript.UpgradeTo)
            End If

            Return scriptBuilder.ToString

        End Function
        ''' <summary>
        ''' Reads the child whose name matches this database format, so one command can hold SQL for
        ''' several formats; an empty value means nothing is written for this format and no batch
        ''' separator is added.
        ''' </summary>
        Friend Overridable Sub appendSql(ByVal oSQL As XmlChildReader)
            Dim sqlText As String = oSQL.GetChildValue(GetDatabaseFormatName())
            If sqlText.Length > 0 Then
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append(sqlText)
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
            End If

        End Sub
        Friend Overridable Sub AppendBeginTriggerBanner()
            AppendCommentLine("", "-"c)
            AppendCommentLine("Begin Trigger Command", " "c)
            AppendCommentLine("", "-"c)
        End Sub
        Friend Overridable Sub appendEndBlockComment()
            AppendCommentLine("", "-"c)
            AppendCommentLine("End Trigger Command", " "c)
            AppendCommentLine("", "-"c)
        End Sub

        ''' <summary>
        ''' UpgradeFrom "0.0.0" is treated as a fresh create, "CUSTOM" gets a generic title, and any
        ''' other value produces a from/to upgrade line.
        ''' </summary>
        Friend Overridable Sub AppendScriptHeader()
            AppendCommentLine("", "-"c)
            AppendCommentLine("priritra Data Dictionary Utility", " "c)
            If updateScript.UpgradeFrom = "0.0.0" Then
                AppendCommentLine("Database update script for " & updateScript.Dictionary._applicationName & _
                    " to create version " & updateScript.UpgradeTo & ".", " "c)
            Else
                If updateScript.UpgradeFrom = "CUSTOM" Then
                    AppendCommentLine("Custom database update script", " "c)
                Else
                    AppendCommentLine("Database update script for " & updateScript.Dictionary._applicationName & _
                        " to upgrade from version " & updateScript.UpgradeFrom & " to version " & updateScript.UpgradeTo & ".", " "c)
                End If
            End If
            AppendCommentLine("", "-"c)
            ' The generation time is taken once so the date and time strings come from the same
            ' instant.
            Dim createdAt As DateTime = Now
            AppendCommentLine("CREATED AT  : " & createdAt.ToLongDateString + " " + createdAt.ToLongTimeString, " "c)
            AppendCommentLine("DATABASE FORMAT : " & GetDatabaseFormatName(), " "c)
            AppendCommentLine("", "-"c)
        End Sub
        Friend Overridable Sub AppendTableHeader(ByVal t As DMDDUpdateScriptTable)
            AppendCommentLine("", "-"c)
            Dim s As String = "TABLE       : "
            AppendCommentLine(s + t.tableName, " "c)
            AppendCommentLine("DESCRIPTION : " & t.tableDescription, " "c)
            AppendCommentLine("", "-"c)
        End Sub
        ''' <summary>
        ''' Writes text as one or more comment lines of fixed width, each framed as start marker,
        ''' space, scriptWidth characters, space, end marker, so all lines of a block line up.
        ''' </summary>
        Friend Overridable Sub AppendCommentLine(ByVal inputString As String, ByVal paddingChar As Char)

            Dim blnFirstPass As Boolean
            Dim intCount As Integer
            Dim intSpaceFound As Integer
            Dim strTruncated As String
            Dim myString As String

            myString = inputString.Trim()
            blnFirstPass = True

            ' The first-pass flag makes empty input still produce one line; with padding "-" or
            ' "*" that line becomes a full-width ruler of that character.
            Do While ((myString.Length > 0) Or blnFirstPass)
                blnFirstPass = False

                AppendCommentStart()
                scriptBuilder.Append(" ")

                ' For long text the loop scans back from index scriptWidth to the nearest space
                ' and breaks after it; e.g. width 70 and a space at 65 keeps characters 0 to 65 on
                ' this line and continues from 66 with leading spaces trimmed.
                If myString.Length > scriptWidth Then
                    ' Preset so that if no space exists in the first scriptWidth + 1 characters,
                    ' the break falls just after index scriptWidth and the word is cut there.
                    intSpaceFound = scriptWidth
                    For intCount = scriptWidth To 0 Step -1
                        If myString(intCount) = " " Then
                            intSpaceFound = intCount
                            Exit For
                        End If
                    Next
                    strTruncated = myString.Substring(0, intSpaceFound + 1)
                    myString = myString.Substring(intSpaceFound + 1).TrimStart()
                Else
                    strTruncated = myString
                    myString = ""
                End If

                ' Short pieces are filled to scriptWidth with the padding character so the closing
                ' marker lands in the same column on every line.
                scriptBuilder.Append(strTruncated.PadRight(scriptWidth, paddingChar))
                scriptBuilder.Append(" ")
                AppendCommentEnd()
                scriptBuilder.Append(vbCrLf)
            Loop

        End Sub
        ''' <summary>
        ''' Writes a commented header and a CREATE TABLE listing only columns marked Add; the
        ''' counter puts a comma before every column after the first.
        ''' </summary>
        Public Overridable Sub appendCreateTable(ByVal myTable As DMDDUpdateScriptTable)
            scriptBuilder.Append(vbCrLf)
            AppendTableHeader(myTable)
            scriptBuilder.Append("CREATE TABLE ")
            scriptBuilder.Append(myTable.tableName)
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append("(")
            Dim intColumns As Integer = 0
            For Each thisColumn As ColumnDefinition In myTable.columnsByNumber
                If thisColumn.UpdateState = ColumnKind.Add Then
                    intColumns = intColumns + 1
                    If intColumns > 1 Then
                        scriptBuilder.Append(",")
                    End If
                    scriptBuilder.Append(vbCrLf)
                    scriptBuilder.Append(myTab)
                    ' Passing False keeps NOT NULL inline, since a new table has no existing rows
                    ' that would need filling first.
                    AppendColumnDefinition(thisColumn, False)
                    ' A non-empty description is written as a trailing comment on the same line as
                    ' its column.
                    If Not thisColumn.Description.Length = 0 Then
                        appendColumnComment(thisColumn.Description)
                    End If
                End If
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(")")
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)

        End Sub
        ''' <summary>
        ''' Appends column name, SQL type, nullability and identity; e.g. a non-null varchar of
        ''' length 50 gives "Name VARCHAR(50) NOT NULL", and a decimal with Length 18 and
        ''' DecimalPlaces 2 gives "DECIMAL(18,2)".
        ''' </summary>
        Friend Overridable Sub AppendColumnDefinition(ByVal myColumn As ColumnDefinition, Optional ByVal altTablemode As Boolean = False)
            Dim s1 As System.Text.StringBuilder
            Dim isnotnull As Boolean
            ' Alias of the shared builder; appending through it writes the same output.
            s1 = scriptBuilder
            s1.Append(myColumn.ColumnName)

            ' Int and autoincrement share INT, and datetime and timestamp share DATETIME; a type
            ' not listed here gets no type text at all.
            Select Case myColumn.DataType
                Case ColumnType2.typeInt, ColumnType2.typeAutoincrement
                    scriptBuilder.Append(" INT")
                Case ColumnType2.typeChar
                    scriptBuilder.Append(" CHAR(")
                    scriptBuilder.Append(myColumn.Length.ToString)
                    scriptBuilder.Append(")")
                Case ColumnType2.typeVarchar
                    scriptBuilder.Append(" VARCHAR(")
                    ' IsMaxLength writes MAX in place of the numeric length for variable-length
                    ' types.
                    If myColumn.IsMaxLength Then
                        scriptBuilder.Append("MAX")
                    Else
                        scriptBuilder.Append(myColumn.Length.ToString)
                    End If
                    scriptBuilder.Append(")")
                Case ColumnType2.typeVarbinary
                    scriptBuilder.Append(" VARBINARY(")
                    If myColumn.IsMaxLength Then
                        scriptBuilder.Append("MAX")
                    Else
                        scriptBuilder.Append(myColumn.Length.ToString)
                    End If

                    scriptBuilder.Append(")")
                Case ColumnType2.typeDateTime, ColumnType2.typeTimestamp
                    scriptBuilder.Append(" DATETIME")
                Case ColumnType2.typeText
                    scriptBuilder.Append(" TEXT")
                Case ColumnType2.typeImage
                    scriptBuilder.Append(" IMAGE")
                Case ColumnType2.typeDoublePrecision
                    scriptBuilder.Append(" DECIMAL(")
                    scriptBuilder.Append(myColumn.Length.ToString)
                    scriptBuilder.Append(",")
                    scriptBuilder.Append(myColumn.DecimalPlaces.ToString)
                    scriptBuilder.Append(")")
            End Select

            isnotnull = Not myColumn.AllowNull
            ' altTablemode suppresses NOT NULL; AppendAddColumn uses it so a column can be added
            ' to a table that already has rows, with nullability tightened afterwards.
            If isnotnull And Not altTablemode Then
                scriptBuilder.Append(" NOT NULL")
            End If

            ' Autoincrement columns become INT IDENTITY(1,1), numbering from 1 in steps of 1.
            If myColumn.DataType = ColumnType2.typeAutoincrement Then
                scriptBuilder.Append(" IDENTITY(1,1)")
            End If

        End Sub
        ''' <summary>
        ''' Writes a tab and a framed comment after the current text without a line break, so the
        ''' comment stays beside the column definition.
        ''' </summary>
        Protected Overridable Sub appendColumnComment(ByVal commentText As String)
            Dim s2 As System.Text.StringBuilder
            s2 = scriptBuilder.Append(vbTab)
            AppendCommentStart()
            scriptBuilder.Append(" ")
            scriptBuilder.Append(commentText)
            scriptBuilder.Append(" ")
            AppendCommentEnd()
        End Sub

        ''' <summary>
        ''' Primary keys are created as a named constraint through ALTER TABLE; other indexes use
        ''' CREATE INDEX with optional UNIQUE. The primary key branch does not read createUnique.
        ''' </summary>
        Public Overridable Sub appendCreateIndex(ByVal myIndex As DMDDUpdateScriptIndex)

            If myIndex.indexType = NodeKind.PrimaryKey Then
                scriptBuilder.Append("ALTER TABLE " & myIndex.sourceTable.tableName)
                scriptBuilder.Append(" ADD  CONSTRAINT ")
                scriptBuilder.Append(myIndex.indexName)
                scriptBuilder.Append(" PRIMARY KEY ")
                ' CLUSTERED needs both the index flag and dialect support, so a dialect returning
                ' False from SupportsClustered never gets it.
                If myIndex.createClustered And SupportsClustered() Then
                    scriptBuilder.Append(" CLUSTERED")
                End If
                scriptBuilder.Append("(")
                Dim isFirstLoop As Boolean = True
                Dim ic As DMDDUpdateScriptIndexColumn
                For Each ic In myIndex.indexColumns
                    If isFirstLoop Then
                        isFirstLoop = False
                    Else
                        scriptBuilder.Append(",")
                    End If
                    scriptBuilder.Append(vbCrLf)
                    scriptBuilder.Append(myTab)
                    scriptBuilder.Append(ic.columnName)
                    ' Columns are ascending by default; only a descending column gets an explicit
                    ' DESC.
                    If Not ic.ascending Then
                        scriptBuilder.Append(" DESC")
                    End If
                Next
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append(")")
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
                scriptBuilder.Append(vbCrLf)
            Else
                scriptBuilder.Append("CREATE")

                If myIndex.createUnique Then
                    scriptBuilder.Append(" UNIQUE")
                End If

                If myIndex.createClustered And SupportsClustered() Then
                    scriptBuilder.Append(" CLUSTERED")
                End If

                scriptBuilder.Append(" INDEX ")
                scriptBuilder.Append(myIndex.indexName)
                scriptBuilder.Append(" ON ")
                scriptBuilder.Append(myIndex.sourceTable.tableName)
                scriptBuilder.Append(vbCrLf)

                scriptBuilder.Append("(")
                Dim isFirstLoop As Boolean = True
                Dim ic As DMDDUpdateScriptIndexColumn
                For Each ic In myIndex.indexColumns
                    If isFirstLoop Then
                        isFirstLoop = False
                    Else
                        scriptBuilder.Append(",")
                    End If
                    scriptBuilder.Append(vbCrLf)
                    scriptBuilder.Append(myTab)
                    scriptBuilder.Append(ic.columnName)
                    If Not ic.ascending Then
                        scriptBuilder.Append(" DESC")
                    End If
                Next
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append(")")
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
                scriptBuilder.Append(vbCrLf)
            End If
        End Sub
        ''' <summary>
        ''' Primary keys are dropped by constraint name, other indexes by table.name using oldname
        ''' rather than indexName.
        ''' </summary>
        Public Overridable Sub appendDropIndex(ByVal myIndex As DMDDUpdateScriptIndex)

            If myIndex.indexType = NodeKind.PrimaryKey Then
                scriptBuilder.Append("ALTER TABLE " & myIndex.sourceTable.tableName)
                scriptBuilder.Append(" DROP CONSTRAINT ")
                scriptBuilder.Append(myIndex.indexName)
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
                scriptBuilder.Append(vbCrLf)
            Else

                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append("DROP INDEX " & myIndex.sourceTable.tableName & "." & myIndex.oldname)
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
                scriptBuilder.Append(vbCrLf)
            End If

        End Sub
        ''' <summary>
        ''' Builds one INSERT by walking dataValues twice, first for the field list and then for the
        ''' values, so names and values pair up in the same order.
        ''' </summary>
        Public Overridable Sub appendCreateData(ByVal myData As DMDDUpdateScriptData)
            Dim isFirstLoop As Boolean
            Dim dv As DMDDUpdateScriptDataValue

            scriptBuilder.Append("INSERT INTO ")
            scriptBuilder.Append(myData.sourceTable.tableName)
            scriptBuilder.Append(" (")
            isFirstLoop = True
            For Each dv In myData.dataValues
                If isFirstLoop Then
                    isFirstLoop = False
                Else
                    scriptBuilder.Append(",")
                End If
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append(myTab)
                scriptBuilder.Append(dv.fieldName)
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(")")
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(" VALUES (")
            isFirstLoop = True
            For Each dv In myData.dataValues
                If isFirstLoop Then
                    isFirstLoop = False
                Else
                    scriptBuilder.Append(",")
                End If
                scriptBuilder.Append(vbCrLf)
                ' Pre-quoted values go out as written; typed values go to the subclass; anything
                ' else is wrapped in single quotes with each quote doubled, so it's becomes
                ' 'it''s'.
                If dv.valueIsQuoted Then
                    scriptBuilder.Append(dv.fieldValue)
                Else
                    If Not String.IsNullOrEmpty(dv.typeName) Then
                        AppendTypedValue(dv.fieldValue, dv.typeName)
                    Else
                        scriptBuilder.Append("'")
                        scriptBuilder.Append(dv.fieldValue.Replace("'", "''"))
                        scriptBuilder.Append("'")
                    End If
                End If
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(")")
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
        End Sub

        ''' <summary>
        ''' Builds a DELETE whose WHERE clause joins each key field with AND; the values are
        ''' formatted with the same three rules used for inserts.
        ''' </summary>
        Public Overridable Sub appendDeleteData(ByVal myData As DMDDUpdateScriptData)
            Dim isFirstLoop As Boolean

            scriptBuilder.Append("DELETE FROM ")
            scriptBuilder.Append(myData.sourceTable.tableName)
            scriptBuilder.Append(" WHERE ")
            isFirstLoop = True
            For Each dv As DMDDUpdateScriptDataValue In myData.keyValues
                If isFirstLoop Then
                    isFirstLoop = False
                Else
                    scriptBuilder.Append(" AND ")
                End If
                scriptBuilder.Append(dv.fieldName)
                scriptBuilder.Append(" = ")
                If dv.valueIsQuoted Then
                    scriptBuilder.Append(dv.fieldValue)
                Else
                    If Not String.IsNullOrEmpty(dv.typeName) Then
                        AppendTypedValue(dv.fieldValue, dv.typeName)
                    Else
                        scriptBuilder.Append("'")
                        scriptBuilder.Append(dv.fieldValue.Replace("'", "''"))
                        scriptBuilder.Append("'")
                    End If
                End If
                scriptBuilder.Append(vbCrLf)
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
        End Sub

        ''' <summary>
        ''' Builds an UPDATE that sets every field in dataValues and limits the rows with an
        ''' AND-joined match on keyValues.
        ''' </summary>
        Public Overridable Sub appendModifyData(ByVal myData As DMDDUpdateScriptData)
            Dim isFirstLoop As Boolean
            Dim dv As DMDDUpdateScriptDataValue

            scriptBuilder.Append("UPDATE ")
            scriptBuilder.Append(myData.sourceTable.tableName)
            scriptBuilder.Append(" SET ")
            isFirstLoop = True
            For Each dv In myData.dataValues
                If isFirstLoop Then
                    isFirstLoop = False
                Else
                    scriptBuilder.Append(", ")
                End If
                scriptBuilder.Append(dv.fieldName)
                scriptBuilder.Append(" = ")
                If dv.valueIsQuoted Then
                    scriptBuilder.Append(dv.fieldValue)
                Else
                    If Not String.IsNullOrEmpty(dv.typeName) Then
                        AppendTypedValue(dv.fieldValue, dv.typeName)
                    Else
                        scriptBuilder.Append("'")
                        scriptBuilder.Append(dv.fieldValue.Replace("'", "''"))
                        scriptBuilder.Append("'")
                    End If

                End If
                scriptBuilder.Append(vbCrLf)
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(" WHERE ")
            isFirstLoop = True
            For Each dv In myData.keyValues
                If isFirstLoop Then
                    isFirstLoop = False
                Else
                    scriptBuilder.Append(" AND ")
                End If
                scriptBuilder.Append(dv.fieldName)
                scriptBuilder.Append(" = ")
                If dv.valueIsQuoted Then
                    scriptBuilder.Append(dv.fieldValue)
                Else
                    If Not String.IsNullOrEmpty(dv.typeName) Then
                        AppendTypedValue(dv.fieldValue, dv.typeName)
                    Else
                        scriptBuilder.Append("'")
                        scriptBuilder.Append(dv.fieldValue.Replace("'", "''"))
                        scriptBuilder.Append("'")
                    End If

                End If
                scriptBuilder.Append(vbCrLf)
            Next
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
        End Sub

        ''' <summary>
        ''' Writes a boxed notice, clears every row of DM_version through the always-true WHERE, and
        ''' then inserts the target version with the dialect's version literal, leaving one row.
        ''' </summary>
        Friend Overridable Sub AppendVersionUpdate(ByVal myVersion As String)
            scriptBuilder.Append(vbCrLf)
            AppendCommentLine("", "*"c)
            AppendCommentLine("", " "c)
            AppendCommentLine("IMPORTANT", " "c)
            AppendCommentLine("", " "c)
            AppendCommentLine("This update to the DM_version table is required for the Database utility to work correctly for future releases. It is important that this version is updated in conjunction with the correct schema being applied for that version.", " "c)
            AppendCommentLine("", " "c)
            AppendCommentLine("", "*"c)
            scriptBuilder.Append("DELETE FROM " & "DM_version WHERE 1=1" & vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
            ' The version string is embedded in quotes with any single quote doubled; the second
            ' value comes from the subclass.
            scriptBuilder.Append("INSERT INTO " & "DM_version" & " VALUES ('" & Replace(myVersion, "'", "''") & "', " & GetVersionLiteral() & ")" + vbCrLf)
            AppendBatchSeparator()
            AppendCommentLine("", "*"c)
            scriptBuilder.Append(vbCrLf)
        End Sub

        ''' <summary>
        ''' Adds the column without NOT NULL, fills existing rows when IsFlagged is set, and then,
        ''' for a non-null column, runs the full column change so ALTER COLUMN applies NOT NULL once
        ''' rows have values.
        ''' </summary>
        Friend Overridable Sub AppendAddColumn(ByVal myColumn As ColumnDefinition)

            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " ADD ")
            AppendColumnDefinition(myColumn, True)
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            If myColumn.IsFlagged Then
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append("UPDATE " & myColumn.UpdateScriptTable.tableName)
                scriptBuilder.Append(" SET " & myColumn.ColumnName & " = ")
                ' When IsIndexed is set, Remarks is inserted as a raw SQL expression; otherwise it
                ' is written as a quoted string with single quotes doubled.
                If myColumn.IsIndexed Then
                    scriptBuilder.Append(myColumn.Remarks)
                Else
                    scriptBuilder.Append("'")
                    scriptBuilder.Append(myColumn.Remarks.Replace("'", "''"))
                    scriptBuilder.Append("'")
                End If
                scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
            End If

            scriptBuilder.Append(vbCrLf)

            If Not myColumn.AllowNull Then
                AppendColumnChange(myColumn)
            End If
            scriptBuilder.Append(vbCrLf)
        End Sub
        ''' <summary>
        ''' Emits one ALTER TABLE DROP COLUMN statement followed by a batch separator.
        ''' </summary>
        Friend Overridable Sub AppendDropColumn(ByVal myColumn As ColumnDefinition)
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " DROP COLUMN " & myColumn.ColumnName)
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
        End Sub
        ''' <summary>
        ''' Embeds every script listed in BeforeModifyColumns ahead of the ALTER COLUMN statement.
        ''' </summary>
        Friend Overridable Sub AppendBeforeModifyColumn(ByVal myColumn As ColumnDefinition)
            appendExecProcList("beforemodifycolumn", myColumn.BeforeModifyColumns)
        End Sub
        ''' <summary>
        ''' Fixed sequence used for modified columns and for added non-null columns: embedded
        ''' before-scripts, ALTER COLUMN, embedded after-scripts.
        ''' </summary>
        Friend Sub AppendColumnChange(ByVal myColumn As ColumnDefinition)
            AppendBeforeModifyColumn(myColumn)
            AppendAlterColumn(myColumn)
            AppendAfterModifyColumn(myColumn)
        End Sub
        ''' <summary>
        ''' altTablemode is False here, so NOT NULL is included and the column's nullability is set
        ''' to match its definition.
        ''' </summary>
        Friend Overridable Sub AppendAlterColumn(ByVal myColumn As ColumnDefinition)

            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " ALTER COLUMN ")
            AppendColumnDefinition(myColumn, False)
            scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            scriptBuilder.Append(vbCrLf)
        End Sub
        ''' <summary>
        ''' Embeds every script listed in AfterModifyColumns after the ALTER COLUMN statement.
        ''' </summary>
        Friend Overridable Sub AppendAfterModifyColumn(ByVal myColumn As ColumnDefinition)
            appendExecProcList("aftermodifycolumn", myColumn.AfterModifyColumns)
        End Sub
        ''' <summary>
        ''' Embeds each named command in array order; the first argument is passed through to
        ''' appendExecProc.
        ''' </summary>
        Private Sub appendExecProcList(ByVal s As String, ByVal v() As String)
            For Each cc As String In v
                appendExecProc(s, cc)
            Next
        End Sub
        ''' <summary>
        ''' Looks the name up in the script's keyed commands and, if found, builds a nested update
        ''' script from it and appends its output in this adapter's format; a name not in the table
        ''' adds nothing.
        ''' </summary>
        Private Sub appendExecProc(ByVal proc As String, ByVal filename As String)
            If updateScript.CommandsByKey.ContainsKey(filename) Then
                Dim update As DatabaseUpdate = CType(updateScript.CommandsByKey(filename), DatabaseUpdate)
                Dim dddu As New DMDDUpdateScript(update)
                scriptBuilder.Append(dddu.generateUpdateScript(GetFormat()))
            End If
        End Sub
        ''' <summary>
        ''' Reads a version string whose first eight characters are digits: four for the year, two
        ''' for the month and two for the day. Shorter or non-numeric input makes Substring or the
        ''' integer conversion throw.
        ''' </summary>
        Friend Function ParseVersionDate(ByVal pv As String) As DateTime
            Dim yyyy As String = pv.Substring(0, 4)
            Dim mm As String = pv.Substring(4, 2)
            Dim dd As String = pv.Substring(6, 2)
            ParseVersionDate = New DateTime(CType(yyyy, Integer), CType(mm, Integer), CType(dd, Integer))

        End Function
    End Class


End Namespace
