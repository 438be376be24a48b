Namespace DataManager

    ''' <summary>
    ''' Net state of one table in an update script: the table change, its columns and indexes in the
    ''' order first seen, its data rows and its raw SQL commands, buffered from each DatabaseUpdate
    ''' in turn.
    ''' </summary>
    Public Class DMDDUpdateScriptTable
        ''' <summary>
        ''' Name of the table as first given; it is the key by which this buffer is created.
        ''' </summary>
        Public tableName As String
        Public tableDescription As String = ""
        ''' <summary>
        ''' Begins as NoAction and is raised by TABLE commands in bufferDMDDUpdateCommand.
        ''' </summary>
        Public tableUpdateMode As tableUpdateModeEnum = tableUpdateModeEnum.NoAction
        Friend Dictionary As DMDataDictionary
        ''' <summary>
        ''' Columns in the order they were first named, so that order survives later commands and
        ''' renames.
        ''' </summary>
        Friend columnsByNumber As New List(Of ColumnDefinition)
        Public indexesByNumber As New List(Of DMDDUpdateScriptIndex)
        Public dataRecords As New List(Of DMDDUpdateScriptData)
        ''' <summary>
        ''' Raw SQL nodes, kept in script order and wrapped for reading.
        ''' </summary>
        Friend sqlCommands As New List(Of XmlChildReader)
        ''' <summary>
        ''' Columns and indexes by name, lower case; a renamed one is found under both names.
        ''' </summary>
        Private columnsByName As New Dictionary(Of String, ColumnDefinition)
        ''' <summary>
        ''' Same lower-case keys as columnsByName, so the lookup ignores case: "ID" and "id" are one
        ''' index.
        ''' </summary>
        Private indexesByName As New Dictionary(Of String, DMDDUpdateScriptIndex)

        Public Sub New(ByVal strTableName As String, ByVal myDataDictionary As DMDataDictionary)
            Me.tableName = strTableName
            Me.Dictionary = myDataDictionary
        End Sub

        ''' <summary>
        ''' Merges one command into the net state of the table; the commands must arrive in script
        ''' order, because later ones override earlier ones.
        ''' </summary>
        Friend Sub bufferDMDDUpdateCommand(ByVal myCommand As DatabaseUpdate)
            Select Case myCommand.ObjectType
                Case NodeKind.TABLE
                    Select Case myCommand.CommandType
                        Case UpdateAction.CREATE
                            ' CREATE and DROP overwrite the mode outright, so the last of them in
                            ' the script decides.
                            Me.tableUpdateMode = tableUpdateModeEnum.Create
                        Case UpdateAction.DROP
                            Me.tableUpdateMode = tableUpdateModeEnum.Drop
                        Case UpdateAction.MODIFY
                            ' MODIFY only raises NoAction to Alter, so a table being created or
                            ' dropped keeps that mode: CREATE followed by MODIFY stays Create.
                            If Me.tableUpdateMode = tableUpdateModeEnum.NoAction Then
                                Me.tableUpdateMode = tableUpdateModeEnum.Alter
                            End If
                    End Select
                    ' The description is replaced only by a non-empty one, so a later command
                    ' without a description keeps the earlier text.
                    If myCommand.GetParameter("description") <> "" Then
                        Me.tableDescription = myCommand.GetParameter("description")
                    End If

                Case NodeKind.COLUMN
                    Dim myColumn As ColumnDefinition = Nothing
                    ' A column not yet seen is added at the end of columnsByNumber; a known one,
                    ' looked up in lower case, gets the update merged in.
                    If Not columnsByName.TryGetValue(myCommand.ColumnName.ToLower(), myColumn) Then
                        myColumn = New ColumnDefinition(Me, myCommand.ColumnName)
                        columnsByNumber.Add(myColumn)
                        columnsByName(myCommand.ColumnName.ToLower()) = myColumn
                    End If
                    myColumn.ApplyUpdate(myCommand)
                    ' After a rename the column is found under both names, so a later command
                    ' under either name updates the same object.
                    If myCommand.CommandType = UpdateAction.RENAME And Not String.IsNullOrEmpty(myCommand.NewName) Then
                        columnsByName(myCommand.NewName.ToLower()) = myColumn
                    End If

                Case NodeKind.PRIMARYKEY, NodeKind.INDEX
                    Dim myIndex As DMDDUpdateScriptIndex = Nothing
                    If Not indexesByName.TryGetValue(myCommand.IndexName.ToLower(), myIndex) Then
                        ' The object type is fixed when the index is first seen, which tells a
                        ' primary key apart from an ordinary index.
                        myIndex = New DMDDUpdateScriptIndex(Me, myCommand.IndexName, myCommand.ObjectType)
                        indexesByNumber.Add(myIndex)
                        indexesByName(myCommand.IndexName.ToLower()) = myIndex
                    End If
                    myIndex.ApplyUpdate(myCommand)
                    If myCommand.CommandType = UpdateAction.RENAME And Not String.IsNullOrEmpty(myCommand.NewName) Then
                        indexesByName(myCommand.NewName.ToLower()) = myIndex
                    End If

                ' Data commands are never merged; each one adds its own record in script order.
                Case NodeKind.DATA
                    Dim myData As New DMDDUpdateScriptData(Me)
                    myData.LoadNodes(myCommand)
                    dataRecords.Add(myData)

                ' A SQL command without a node is skipped rather than buffered empty.
                Case NodeKind.SQL
                    If myCommand.SqlNode IsNot Nothing Then
                        sqlCommands.Add(New XmlChildReader(myCommand.SqlNode))
                    End If
            End Select
        End Sub

    End Class

    ''' <summary>
    ''' Net state of one index or primary key. Its columns are the &lt;column&gt; children of the
    ''' command's &lt;columns&gt; (attribute order="DESC" for a descending column); &lt;unique&gt; and
    ''' &lt;clustered&gt; of "Y" set those options.
    ''' </summary>
    Public Class DMDDUpdateScriptIndex
        Public sourceTable As DMDDUpdateScriptTable
        Public indexName As String
        ''' <summary>
        ''' The name the index has in the database before the script runs.
        ''' </summary>
        Public oldname As String
        ''' <summary>
        ''' Set once, from the first command that named the index.
        ''' </summary>
        Friend indexType As NodeKind
        Public indexUpdateMode As indexUpdateModeEnum = indexUpdateModeEnum.NoAction
        Public createClustered As Boolean = False
        Public createUnique As Boolean = False
        Public indexColumns As New List(Of DMDDUpdateScriptIndexColumn)

        Friend Sub New(ByVal mySourceTable As DMDDUpdateScriptTable, ByVal strIndexName As String, ByVal myIndexType As NodeKind)
            Me.sourceTable = mySourceTable
            Me.indexName = strIndexName
            ' oldname starts equal to the name and is never changed by a rename, so it keeps the
            ' database's current name.
            Me.oldname = strIndexName
            Me.indexType = myIndexType
        End Sub

        ''' <summary>
        ''' A small state machine: DROP then CREATE gives Modify (rebuild), CREATE then DROP gives
        ''' NoAction, CREATE then MODIFY stays Create, and NoAction then MODIFY gives Modify.
        ''' </summary>
        Friend Sub ApplyUpdate(ByVal myCommand As DatabaseUpdate)
            Select Case myCommand.CommandType
                Case UpdateAction.CREATE
                    ' Created after a drop in the same script, the index is rebuilt.
                    If Me.indexUpdateMode = indexUpdateModeEnum.Drop Then
                        Me.indexUpdateMode = indexUpdateModeEnum.Modify
                    Else
                        Me.indexUpdateMode = indexUpdateModeEnum.Create
                    End If
                    LoadDefinition(myCommand)
                ' A drop does not clear indexColumns; the definition stays in case a later CREATE
                ' supplies no columns node.
                Case UpdateAction.DROP
                    ' An index created and dropped in the same script never reaches the database.
                    If Me.indexUpdateMode = indexUpdateModeEnum.Create Then
                        Me.indexUpdateMode = indexUpdateModeEnum.NoAction
                    Else
                        Me.indexUpdateMode = indexUpdateModeEnum.Drop
                    End If
                Case UpdateAction.MODIFY
                    If Me.indexUpdateMode <> indexUpdateModeEnum.Create Then
                        Me.indexUpdateMode = indexUpdateModeEnum.Modify
                    End If
                    LoadDefinition(myCommand)
                Case UpdateAction.RENAME
                    ' Dropped under oldname and created under the new name.
                    Me.indexName = myCommand.NewName
                    ' A rename of an index created in this script stays Create under the new name,
                    ' because the old name never existed in the database.
                    If Me.indexUpdateMode <> indexUpdateModeEnum.Create Then
                        Me.indexUpdateMode = indexUpdateModeEnum.Modify
                    End If
            End Select
        End Sub

        Private Sub LoadDefinition(ByVal myCommand As DatabaseUpdate)
            ' Columns are replaced only when the command has a columns node; without one the
            ' earlier column list is kept.
            If myCommand.ColumnsNode IsNot Nothing Then
                Me.indexColumns.Clear()
                For Each columnNode As System.Xml.XmlNode In myCommand.ColumnsNode.ChildNodes
                    If columnNode.NodeType = System.Xml.XmlNodeType.Element Then
                        Dim orderAttribute As System.Xml.XmlAttribute = columnNode.Attributes("order")
                        ' A column is ascending unless order is DESC in any case: order="desc"
                        ' gives descending, and a missing attribute gives ascending.
                        Dim isAscending As Boolean = orderAttribute Is Nothing OrElse orderAttribute.Value.ToUpper() <> "DESC"
                        Me.indexColumns.Add(New DMDDUpdateScriptIndexColumn(columnNode.InnerText.Trim(), isAscending))
                    End If
                Next
            End If
            ' Unique and clustered are reset on each CREATE or MODIFY: any value but "Y" clears
            ' them, so each command must state them again.
            Me.createUnique = myCommand.GetParameter("unique") = "Y"
            Me.createClustered = myCommand.GetParameter("clustered") = "Y"
        End Sub
    End Class

    ''' <summary>
    ''' One column of an index with its sort direction, in the order the columns node lists them.
    ''' </summary>
    Public Class DMDDUpdateScriptIndexColumn
        Public columnName As String
        Public ascending As Boolean = True

        ''' <summary>
        ''' Column name and direction are taken as given; LoadDefinition has already trimmed the
        ''' name and worked out the direction.
        ''' </summary>
        Public Sub New(ByVal strColumnName As String, ByVal bAscending As Boolean)
            Me.columnName = strColumnName
            Me.ascending = bAscending
        End Sub
    End Class

End Namespace
