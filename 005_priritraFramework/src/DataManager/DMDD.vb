' Turns data-dictionary update definitions into database script text. DMDDUpdate loads one
' update's XML, either from a versioned file under the configuration root or from a string the
' caller supplies. It reads the optional date and wraps each dbcommand element in a
' DatabaseUpdate. DMDDUpdateScript walks the dictionary's updates and buffers the commands of
' in-range versions into per-table objects, while registering every command it sees by GUID.
' generateUpdateScript then passes the script to a format adapter that writes the text;
' DMDDAdapterAccess is the Access form of that adapter. DMDDUpdateScriptData and
' DMDDUpdateScriptDataValue hold the key and value fields of row-level insert, modify and delete
' commands.
Imports System.Collections.Generic
Imports System.Xml
Imports System.Data.SqlClient
Imports priritra.Framework.ConfigurationManager

Namespace DataManager
    ''' <summary>
    ''' Overrides only the parts of script generation whose text differs for Access, and defers
    ''' everything else to DMDDAdapter.
    ''' </summary>
    Public Class DMDDAdapterAccess
        Inherits DMDDAdapter

        ''' <summary>
        ''' Returned by GetDatabaseFormatName as the name of this output format.
        ''' </summary>
        Public Const adapterName = "Access"


        ''' <summary>
        ''' Created by DMDDUpdateScript.generateUpdateScript with the script whose buffered tables
        ''' it renders.
        ''' </summary>
        Friend Sub New(ByVal a As DMDDUpdateScript)
            MyBase.New(a)
        End Sub

        Protected Friend Overrides Function GetFormat() As scriptOutputFormatEnum
            Return scriptOutputFormatEnum.Access
        End Function

        Friend Overrides Function GetDatabaseFormatName() As String
            Return adapterName
        End Function

        ''' <summary>
        ''' The three comment hooks here and appendColumnComment below all write nothing, so Access
        ''' output carries no comment text.
        ''' </summary>
        Friend Overrides Sub AppendCommentLine(ByVal fieldName As String, ByVal right As Char)

        End Sub

        Friend Overrides Sub AppendCommentEnd()

        End Sub

        Friend Overrides Sub AppendCommentStart()

        End Sub

        ''' <summary>
        ''' Version stamps use the Access Now() function, so the stored value is the time the script
        ''' runs on the database rather than a fixed literal.
        ''' </summary>
        Friend Overrides Function GetVersionLiteral() As String
            Return "Now()"
        End Function

        ''' <summary>
        ''' Statements in this output are closed by the "~" marker from getCommandBreakText, which
        ''' marks the boundary between separate commands.
        ''' </summary>
        Friend Overrides Sub AppendBatchSeparator()
            scriptBuilder.Append(getCommandBreakText())
        End Sub

        ''' <summary>
        ''' Shared, so the marker can be read without an adapter instance.
        ''' </summary>
        Public Shared Function getCommandBreakText() As Char
            Return "~"c
        End Function

        Friend Overrides Function SupportsClustered() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Strings longer than 255 characters or marked max-length become TEXT, and binary columns
        ''' become IMAGE. All other types use the base rendering. For example, a str column of
        ''' length 300 that disallows nulls gives "Name TEXT NOT NULL", while length 255 exactly
        ''' falls through to the base. When endOfStatement is True, NOT NULL is left out.
        ''' </summary>
        Friend Overrides Sub AppendColumnDefinition(ByVal myColumn As ColumnDefinition, Optional ByVal endOfStatement As Boolean = False)
            If myColumn.DataType = ColumnType2.str And (myColumn.Length > 255 Or myColumn.IsMaxLength) Then
                Me.scriptBuilder.Append(myColumn.ColumnName)
                Me.scriptBuilder.Append(" TEXT")
                If (Not myColumn.AllowNull) And (Not endOfStatement) Then
                    Me.scriptBuilder.Append(" NOT NULL")
                End If
            ElseIf myColumn.DataType = ColumnType2.binary Then
                Me.scriptBuilder.Append(myColumn.ColumnName)
                Me.scriptBuilder.Append(" IMAGE")
                If (Not myColumn.AllowNull) And (Not endOfStatement) Then
                    Me.scriptBuilder.Append(" NOT NULL")
                End If
            Else

                MyBase.AppendColumnDefinition(myColumn, endOfStatement)

            End If
        End Sub

        Protected Overrides Sub appendColumnComment(ByVal commentText As String)

        End Sub

        ''' <summary>
        ''' Changes a column by copying rather than altering it in place. The steps are: add the new
        ''' column, copy data from OriginalColumnName, drop the old column, and, if nulls are not
        ''' allowed, MODIFY the column to add NOT NULL. Most steps end with the batch separator.
        ''' </summary>
        Friend Overrides Sub AppendColumnDefault(ByVal myColumn As ColumnDefinition)

            Me.scriptBuilder.Append(vbCrLf)

            '1)	add new blank column
            Me.scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " ADD ")
            ' True leaves NOT NULL off, because the new column is empty for existing rows until
            ' the copy in step 2 fills it.
            AppendColumnDefinition(myColumn, True)
            Me.scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            Me.scriptBuilder.Append(vbCrLf)

            '2)	copy old column to new column
            Me.scriptBuilder.Append("UPDATE " & myColumn.UpdateScriptTable.tableName & " SET " & myColumn.ColumnName & " = " & myColumn.OriginalColumnName)
            Me.scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            '3)	drop old column
            Me.scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " DROP " & myColumn.OriginalColumnName)

            Me.scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            ' Only after the copy can NOT NULL hold for existing rows. This call uses the default
            ' False, so the constraint is written this time.
            If Not myColumn.AllowNull Then
                Me.scriptBuilder.Append("ALTER TABLE " & myColumn.UpdateScriptTable.tableName & " MODIFY ")
                AppendColumnDefinition(myColumn)
                Me.scriptBuilder.Append(vbCrLf)
                AppendBatchSeparator()
            End If

            Me.scriptBuilder.Append(vbCrLf)

        End Sub

        ''' <summary>
        ''' The Access form of DROP INDEX names the table with ON, and the index is dropped under
        ''' its old name.
        ''' </summary>
        Public Overrides Sub appendDropIndex(ByVal myIndex As DMDDUpdateScriptIndex)
            Me.scriptBuilder.Append(vbCrLf)
            Me.scriptBuilder.Append("DROP INDEX " & myIndex.oldname & " ON " & myIndex.sourceTable.tableName)
            Me.scriptBuilder.Append(vbCrLf)
            AppendBatchSeparator()
            Me.scriptBuilder.Append(vbCrLf)
        End Sub


        ''' <summary>
        ''' Only the YYYYMMDD type is rewritten; every other value is appended exactly as given,
        ''' with no quoting added here.
        ''' </summary>
        Friend Overrides Sub AppendTypedValue(ByVal value As String, ByVal datatypeName As String)

            Select Case datatypeName
                Case "YYYYMMDD"
                    Dim d As Date
                    d = Me.ParseVersionDate(value)
                    ' Builds an Access date literal in month/day/year order with no zero padding:
                    ' month 3 and day 7 give "#3/7/", then the year, then "#".
                    scriptBuilder.Append("#" & d.Month & "/" & d.Day & "/" & d.Year & "#")
                Case Else
                    scriptBuilder.Append(value)
            End Select

        End Sub
    End Class

    ''' <summary>
    ''' Represents a DMDataDictionary update
    ''' </summary>
    Public Class DMDDUpdate
        ''' <summary>
        ''' Holds one DatabaseUpdate per dbcommand element, in document order.
        ''' </summary>
        Friend Commands As New Collection

        ''' <summary>
        ''' True only for updates built from a caller-supplied XML string.
        ''' </summary>
        Dim customUpdate As Boolean
        Public updateVersion As String
        ''' <summary>
        ''' Keeps the default Date value unless the date element supplies all of day, month and
        ''' year.
        ''' </summary>
        Public updateDate As Date

        ''' <summary>
        ''' Reads the file named after the version; for example, version "2.1" loads "2.1.xml" from
        ''' the application's ConfigurationInformation folder under the configuration root.
        ''' </summary>
        Friend Sub New(ByVal applicationcode As String, ByVal updateVersion As String)
            Me.updateVersion = updateVersion
            Me.customUpdate = False

            Dim sUpdateFilepath As String
            'Build the filepath for the application code
            sUpdateFilepath = ConfigController.ConfigRootPath & "\" & "lanrorex" & "\" & applicationcode & "\" & "ConfigurationInformation" & "\"

            ' Runs before any load, so an empty code fails with this message rather than a file
            ' error.
            If applicationcode.Length = 0 Then Throw New Exception("No application code was specified")

            Dim xmldoc As XmlDocument
            Dim updatecommand As XmlNode
            Dim jsUpdate As DatabaseUpdate

            Dim dayExists As Boolean
            Dim dayValue As Integer
            Dim monthExists As Boolean
            Dim monthValue As Integer
            Dim yearExists As Boolean
            Dim yearValue As Integer

            Dim updatedatenode As XmlNode

            xmldoc = New XmlDocument
            ' Turns off resolution of external resources such as DTDs and entities while loading.
            xmldoc.XmlResolver = Nothing
            Try
                xmldoc.Load(sUpdateFilepath & updateVersion & ".xml")
            Catch err As Exception
                ' Any load failure, such as a missing file or malformed XML, is rethrown as a
                ' plain Exception that keeps only the original message.
                Throw New Exception("Unable to load database version information for this application" & vbCrLf & vbCrLf & "ERROR MESSAGE:" & vbCrLf & err.Message)
            End Try

            dayExists = False
            monthExists = False
            yearExists = False

            ' The document must contain a date element, because the SelectSingleNode result is
            ' used directly. Child names match in any case, CInt throws on non-numeric text, and a
            ' repeated child overwrites the earlier value.
            For Each updatedatenode In xmldoc.SelectSingleNode("//date").ChildNodes
                Select Case updatedatenode.Name.ToUpper
                    Case "DAY"
                        dayValue = CInt(updatedatenode.InnerText)
                        dayExists = True
                    Case "MONTH"
                        monthValue = CInt(updatedatenode.InnerText)
                        monthExists = True
                    Case "YEAR"
                        yearValue = CInt(updatedatenode.InnerText)
                        yearExists = True
                End Select
            Next

            If dayExists And monthExists And yearExists Then
                ' DateSerial rolls out-of-range parts over, so month 13 gives January of the
                ' following year.
                updateDate = DateSerial(yearValue, monthValue, dayValue)
            End If

            For Each updatecommand In xmldoc.SelectNodes("//dbcommand")
                ' Every command is stamped with this update's version string.
                jsUpdate = New DatabaseUpdate(updatecommand, updateVersion)
                Commands.Add(jsUpdate)
            Next
        End Sub

        ''' <summary>
        ''' Parses XML passed in directly and records the version as "CUSTOM"; the same date and
        ''' command rules as the file constructor apply.
        ''' </summary>
        Friend Sub New(ByVal updateXml As String)
            Me.customUpdate = True
            Me.updateVersion = "CUSTOM"

            Dim xmldoc As XmlDocument
            Dim updatecommand As XmlNode
            Dim jsUpdate As DatabaseUpdate

            Dim dayExists As Boolean
            Dim dayValue As Integer
            Dim monthExists As Boolean
            Dim monthValue As Integer
            Dim yearExists As Boolean
            Dim yearValue As Integer

            Dim updatedatenode As XmlNode

            xmldoc = New XmlDocument
            xmldoc.XmlResolver = Nothing
            Try
                xmldoc.LoadXml(updateXml)
            Catch err As Exception
                Throw New Exception("Unable to load custom database update" & vbCrLf & vbCrLf & "ERROR MESSAGE:" & vbCrLf & err.Message)
            End Try

            dayExists = False
            monthExists = False
            yearExists = False

            For Each updatedatenode In xmldoc.SelectSingleNode("//date").ChildNodes
                Select Case updatedatenode.Name.ToUpper
                    Case "DAY"
                        dayValue = CInt(updatedatenode.InnerText)
                        dayExists = True
                    Case "MONTH"
                        monthValue = CInt(updatedatenode.InnerText)
                        monthExists = True
                    Case "YEAR"
                        yearValue = CInt(updatedatenode.InnerText)
                        yearExists = True
                End Select
            Next

            If dayExists And monthExists And yearExists Then
                updateDate = DateSerial(yearValue, monthValue, dayValue)
            End If

            For Each updatecommand In xmldoc.SelectNodes("//dbcommand")
                jsUpdate = New DatabaseUpdate(updatecommand, updateVersion)
                Commands.Add(jsUpdate)
            Next
        End Sub

        Friend Function IsCustom() As Boolean
            Return Me.customUpdate
        End Function

    End Class
    ''' <summary>
    ''' Represents a history of updates to be made against the Data Dictionary
    ''' </summary>
    Public Class DMDDUpdateScript
        Friend Dictionary As DMDataDictionary
        Friend UpgradeFrom As String
        Friend UpgradeTo As String
        ''' <summary>
        ''' Keyed by table name; Visual Basic Collection keys compare case-insensitively.
        ''' </summary>
        Friend Tables As New Collection
        ''' <summary>
        ''' Tables first created by getTableByName while building this script, in creation order.
        ''' </summary>
        Friend CreatedTables As New Collection
        ''' <summary>
        ''' Every command seen, whether applied or only registered, keyed by its GUID.
        ''' </summary>
        Friend CommandsByKey As New Hashtable
        ''' <summary>
        ''' When True, ApplyCommand buffers trigger-only commands too.
        ''' </summary>
        Friend IsSingleCommand As Boolean = False

        ''' <summary>
        ''' Versions above strUpgradeFrom and up to strUpgradeTo are applied; the rest are only
        ''' registered. For example, from "1.2" to "1.4" applies "1.3" and "1.4" but not "1.2".
        ''' These are string comparisons, so "1.10" sorts before "1.9".
        ''' </summary>
        Public Sub New(ByVal myDatadictionary As DMDataDictionary, ByVal strUpgradeFrom As String, ByVal strUpgradeTo As String)
            Me.Dictionary = myDatadictionary
            Me.UpgradeFrom = strUpgradeFrom
            Me.UpgradeTo = strUpgradeTo

            Dim updateversion As DMDDUpdate
            For Each updateversion In myDatadictionary.updateList
                If (updateversion.updateVersion > strUpgradeFrom) And (updateversion.updateVersion <= strUpgradeTo) Then
                    ApplyUpdate(updateversion)
                Else
                    AddUpdateCommands(updateversion)
                End If
            Next

        End Sub

        ''' <summary>
        ''' The "CUSTOM" bounds make ApplyUpdate apply every command in the custom update regardless
        ''' of its version range.
        ''' </summary>
        Public Sub New(ByVal myCustomDdl As String)
            Me.UpgradeFrom = "CUSTOM"
            Me.UpgradeTo = "CUSTOM"
            Me.ApplyUpdate(New DMDDUpdate(myCustomDdl))
        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' IsSingleCommand must be set before ApplyCommand so that a trigger-only command is still
        ''' buffered. UpgradeFrom and UpgradeTo stay Nothing here.
        ''' </summary>
        Friend Sub New(ByVal myJS As DatabaseUpdate)
            Me.IsSingleCommand = True
            Me.ApplyCommand(myJS)
        End Sub

        Friend Sub ApplyUpdate(ByVal myDMDDUpdate As DMDDUpdate)
            'update DMDD Tables
            Dim singleUpdateCommand As DatabaseUpdate
            For Each singleUpdateCommand In myDMDDUpdate.Commands
                ' A command applies when its allowed range covers both ends: MinVersion at or
                ' below UpgradeFrom and MaxVersion at or above UpgradeTo. For example, from "1.2"
                ' to "1.4", a command with Min "1.0" and Max "2.0" applies, while one with Min
                ' "1.3" is only registered.
                If ((singleUpdateCommand.MaxVersion >= Me.UpgradeTo) Or Me.UpgradeTo = "CUSTOM") And ((singleUpdateCommand.MinVersion <= Me.UpgradeFrom) Or (Me.UpgradeFrom = "CUSTOM")) Then
                    Me.ApplyCommand(singleUpdateCommand)
                Else
                    Me.RegisterCommand(singleUpdateCommand)
                End If
            Next
        End Sub

        Friend Sub AddUpdateCommands(ByVal myDMDDUpdate As DMDDUpdate)
            'update DMDD Tables
            Dim singleUpdateCommand As DatabaseUpdate
            For Each singleUpdateCommand In myDMDDUpdate.Commands
                Me.RegisterCommand(singleUpdateCommand)
            Next
        End Sub

        Friend Sub ApplyCommand(ByVal myDMDDUpdateCommand As DatabaseUpdate)
            Dim myDMDDUpdateScriptTable As DMDDUpdateScriptTable
            ' Outside single-command mode, trigger-only commands are not buffered into any table
            ' but are still registered below.
            If Me.IsSingleCommand Or (Not myDMDDUpdateCommand.TriggerOnly) Then
                myDMDDUpdateScriptTable = getTableByName(myDMDDUpdateCommand.TableName, True)
                myDMDDUpdateScriptTable.bufferDMDDUpdateCommand(myDMDDUpdateCommand)
                If myDMDDUpdateCommand.CommandType = UpdateAction.create Then
                    ' Removing and re-adding under the same key moves the table to the end of the
                    ' Collection, after tables referenced earlier. The key is present because
                    ' getTableByName with True has just found or added it.
                    Me.Tables.Remove(myDMDDUpdateCommand.TableName)
                    Me.Tables.Add(myDMDDUpdateScriptTable, myDMDDUpdateScriptTable.tableName)
                End If
            End If
            RegisterCommand(myDMDDUpdateCommand)
        End Sub

        Friend Sub RegisterCommand(ByVal myDMDDUpdateCommand As DatabaseUpdate)
            ' In Visual Basic a Nothing string also equals "", so a missing Guid gets a new one
            ' too.
            If myDMDDUpdateCommand.Guid = "" Then myDMDDUpdateCommand.Guid = System.Guid.NewGuid().ToString
            ' Hashtable.Add throws on a duplicate key, so registering the same command twice
            ' fails, as does registering two commands that share a Guid.
            Me.CommandsByKey.Add(myDMDDUpdateCommand.Guid, myDMDDUpdateCommand)
        End Sub

        ''' <summary>
        ''' Collection.Item throws on a missing key, and the catch turns that into a miss. With
        ''' bGetNew False a missing table yields Nothing; with True a new table is added to both
        ''' Tables and CreatedTables.
        ''' </summary>
        Protected Function getTableByName(ByVal strTableName As String, ByVal bGetNew As Boolean) As DMDDUpdateScriptTable
            Dim mytable As DMDDUpdateScriptTable = Nothing
            Try
                mytable = Me.Tables.Item(strTableName)
            Catch err As Exception
                If bGetNew Then
                    mytable = New DMDDUpdateScriptTable(strTableName, Me.Dictionary)
                    Me.Tables.Add(mytable, strTableName)
                    Me.CreatedTables.Add(mytable)
                End If
            End Try
            Return mytable
        End Function

        ''' <summary>
        ''' Generates a SQL Script representing the Dichotomy
        ''' </summary>
        ''' <param name="myScriptOutputFormat" >The format that the output will take.</param>
        Public Function generateUpdateScript(ByVal myScriptOutputFormat As priritra.Framework.DataManager.scriptOutputFormatEnum) As String
            Dim myScriptAdapter As DMDDAdapter = Nothing
            ' Any format without a case here leaves the adapter as Nothing, and the method returns
            ' an empty string.
            Select Case myScriptOutputFormat
                Case scriptOutputFormatEnum.SqlServer
                    myScriptAdapter = New SqlServerAdapter(Me)
                Case scriptOutputFormatEnum.Access
                    myScriptAdapter = New DMDDAdapterAccess(Me)
            End Select

            If myScriptAdapter Is Nothing Then
                Return ""
            Else
                Return myScriptAdapter.generateScript()
            End If

        End Function

        ''' <summary>
        ''' Exposes CreatedTables only as a plain enumerable, in creation order.
        ''' </summary>
        Friend Function GetCreatedTables() As IEnumerable
            Return Me.CreatedTables
        End Function
    End Class

#Region "data class"
    ''' <summary>
    ''' Holds row-level changes for one table: key fields select the rows and value fields give
    ''' their new contents. dataUpdateMode tells the writer which statement to form.
    ''' </summary>
    Public Class DMDDUpdateScriptData
        Public sourceTable As DMDDUpdateScriptTable
        ''' <summary>
        ''' Both tables are keyed by field name; Hashtable enumeration does not follow insertion
        ''' order.
        ''' </summary>
        Dim values As New Hashtable
        Dim Keys As New Hashtable

        ''' <summary>
        ''' Stays NoAction unless LoadNodes reads a data command of type deleterows, modify or
        ''' insertrows.
        ''' </summary>
        Public dataUpdateMode As dataUpdateModeEnum = dataUpdateModeEnum.NoAction


        Public Sub New(ByVal mySourceTable As DMDDUpdateScriptTable)
            Me.sourceTable = mySourceTable
        End Sub


        ''' <summary>
        ''' Delete reads only KeyNode children, insert reads only ValuesNode children, and modify
        ''' reads both. An attribute named quoted counts only when its text is TRUE in any case, and
        ''' datatype is stored uppercased. Attribute names themselves match case-sensitively.
        ''' </summary>
        Friend Sub LoadNodes(ByVal mydbUpdateCommand As DatabaseUpdate)
            Dim mynode As System.Xml.XmlNode
            Dim attributenode As System.Xml.XmlAttribute
            Dim bFieldIsQuoted As Boolean
            Dim sTypeName As String
            If mydbUpdateCommand.ObjectType = NodeKind.data Then
                Select Case mydbUpdateCommand.CommandType
                    Case UpdateAction.deleterows
                        Me.dataUpdateMode = dataUpdateModeEnum.Delete

                        For Each mynode In mydbUpdateCommand.KeyNode.ChildNodes
                            bFieldIsQuoted = False
                            sTypeName = Nothing
                            For Each attributenode In mynode.Attributes
                                If attributenode.Name = "quoted" And attributenode.InnerText.ToUpper = "TRUE" Then
                                    bFieldIsQuoted = True
                                ElseIf attributenode.Name = "datatype" Then
                                    sTypeName = attributenode.InnerText.ToUpper
                                End If
                            Next

                            ' A text-only element also has a child (its text node), so every
                            ' non-empty element takes InnerXml here. Escaped characters stay
                            ' escaped, for example "a &amp; b". The Else branch runs only for
                            ' empty elements.
                            If mynode.ChildNodes.Count > 0 Then
                                Me.setKey(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerXml, bFieldIsQuoted, sTypeName))
                            Else
                                Me.setKey(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerText, bFieldIsQuoted, sTypeName))
                            End If
                        Next

                    Case UpdateAction.modify
                        Me.dataUpdateMode = dataUpdateModeEnum.Modify

                        For Each mynode In mydbUpdateCommand.KeyNode.ChildNodes
                            bFieldIsQuoted = False
                            sTypeName = Nothing
                            For Each attributenode In mynode.Attributes
                                If attributenode.Name = "quoted" And attributenode.InnerText.ToUpper = "TRUE" Then
                                    bFieldIsQuoted = True
                                ElseIf attributenode.Name = "datatype" Then
                                    sTypeName = attributenode.InnerText.ToUpper
                                End If
                            Next

                            If mynode.ChildNodes.Count > 0 Then
                                Me.setKey(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerXml, bFieldIsQuoted, sTypeName))
                            Else
                                Me.setKey(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerText, bFieldIsQuoted, sTypeName))
                            End If
                        Next

                        For Each mynode In mydbUpdateCommand.ValuesNode.ChildNodes
                            bFieldIsQuoted = False
                            sTypeName = Nothing
                            For Each attributenode In mynode.Attributes
                                If attributenode.Name = "quoted" And attributenode.InnerText.ToUpper = "TRUE" Then
                                    bFieldIsQuoted = True
                                ElseIf attributenode.Name = "datatype" Then
                                    sTypeName = attributenode.InnerText.ToUpper
                                End If
                            Next

                            If mynode.ChildNodes.Count > 0 Then
                                Me.setValue(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerXml, bFieldIsQuoted, sTypeName))
                            Else
                                Me.setValue(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerText, bFieldIsQuoted, sTypeName))
                            End If
                        Next
                    Case UpdateAction.insertrows
                        Me.dataUpdateMode = dataUpdateModeEnum.Create
                        For Each mynode In mydbUpdateCommand.ValuesNode.ChildNodes
                            'find quoted attribute value if it exists
                            bFieldIsQuoted = False
                            sTypeName = Nothing
                            For Each attributenode In mynode.Attributes
                                If attributenode.Name = "quoted" And attributenode.InnerText.ToUpper = "TRUE" Then
                                    bFieldIsQuoted = True
                                ElseIf attributenode.Name = "datatype" Then
                                    sTypeName = attributenode.InnerText.ToUpper
                                End If
                            Next

                            If mynode.ChildNodes.Count > 0 Then
                                Me.setValue(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerXml, bFieldIsQuoted, sTypeName))
                            Else
                                Me.setValue(New DMDDUpdateScriptDataValue(mynode.Name, mynode.InnerText, bFieldIsQuoted, sTypeName))
                            End If
                        Next
                End Select
            End If
        End Sub

        'the same method can be used for both inserting and updating
        Public Sub setValue(ByVal dataValue As DMDDUpdateScriptDataValue)
            ' The last value given for a field wins; removing first avoids the exception
            ' Hashtable.Add throws on an existing key.
            If values.ContainsKey(dataValue.fieldName) Then
                values.Remove(dataValue.fieldName) 'changes the value by nuking the old one before adding.
            End If
            values.Add(dataValue.fieldName, dataValue)
        End Sub

        ''' <summary>
        ''' Uses the same replace rule as setValue, so a repeated key element keeps only its final
        ''' value.
        ''' </summary>
        Public Sub setKey(ByVal keyValue As DMDDUpdateScriptDataValue)
            If Keys.ContainsKey(keyValue.fieldName) Then
                Keys.Remove(keyValue.fieldName) 'changes the value by nuking the old one before adding.
            End If
            Keys.Add(keyValue.fieldName, keyValue)
        End Sub

        ''' <summary>
        ''' Enumerates in Hashtable order, not in the order the elements appear in the XML.
        ''' </summary>
        Public ReadOnly Property keyValues As IEnumerable
            Get
                Return Me.Keys.Values
            End Get
        End Property

        Public ReadOnly Property dataValues As IEnumerable
            Get
                Return Me.values.Values
            End Get
        End Property

    End Class


    ''' <summary>
    ''' One field. The name comes from the element name, the value is its raw text, and typeName is
    ''' the uppercased datatype attribute, or Nothing when the attribute is absent.
    ''' </summary>
    Public Class DMDDUpdateScriptDataValue
        Public fieldName As String
        Public fieldValue As String
        Public valueIsQuoted As Boolean = False
        Public typeName As String

        Public Sub New(ByVal strFieldName As String, ByVal strFieldValue As String, ByVal bValueIsQuoted As Boolean, ByVal strTypeName As String)
            Me.fieldName = strFieldName
            Me.fieldValue = strFieldValue
            Me.valueIsQuoted = bValueIsQuoted
            Me.typeName = strTypeName
        End Sub

    End Class
#End Region

End Namespace
