' Emits SQL Server syntax for a database update script, with every part written into the shared
' scriptBuilder. Each statement is followed by AppendBatchSeparator, so statements end with "~".
' Table creation writes the header, then the column list of columns marked Added, then the table
' description and one extended property per added column. Adding a column writes the ALTER TABLE,
' an optional UPDATE filling existing rows, a column change for non-nullable columns, and finally
' its description.
Imports priritra.Framework.DataManager

Friend NotInheritable Class SqlServerAdapter
    Inherits DMDDAdapter

    ' **************************************************************************
    ' Construction and Initialisation Methods.
    ' **************************************************************************

    Friend Sub New( _
            ByVal updateScript As DMDDUpdateScript)

        MyBase.New(updateScript)
    End Sub

    Protected Friend Overrides Function GetFormat() As scriptOutputFormatEnum
        Return scriptOutputFormatEnum.SqlServer
    End Function

    ' Opens a comment block :

    Friend Overrides Sub AppendCommentStart()
        scriptBuilder.Append("/*")
    End Sub

    ' Closes a comment block :

    Friend Overrides Sub AppendCommentEnd()
        scriptBuilder.Append("*/")
    End Sub

    ' Human readable description of this output format :

    Friend Overrides Function GetDatabaseFormatName() As String
        Return "SQL Server"
    End Function

    ' Name of the function holding the current date/time :

    Friend Overrides Function GetVersionLiteral() As String
        ' Returns the function name rather than a fixed timestamp, so the server supplies the
        ' current date/time when the script runs.
        Return "getDate()"
    End Function

    ' Terminates the current statement :

    Friend Overrides Sub AppendBatchSeparator()
        ' Every statement appender in this class calls this right after its statement.
        scriptBuilder.Append("~")
    End Sub

    Friend Overrides Function SupportsClustered() As Boolean
        Return True
    End Function

    ' Renames a column of a table :

    Friend Overrides Sub AppendColumnDefault( _
            ByVal column As ColumnDefinition)

        scriptBuilder.Append(vbCrLf)
        ' Example: table T with original column a renamed to b emits sp_rename 'T.a', 'b',
        ' 'COLUMN'.
        scriptBuilder.Append("sp_rename '" & column.UpdateScriptTable.tableName & "." & column.OriginalColumnName & _
        "', '" & column.ColumnName & "', 'COLUMN'")
        scriptBuilder.Append(vbCrLf)
        Call Me.AppendBatchSeparator()

    End Sub

    ' Append create table statement : header, columns and descriptions
    Public Overrides Sub appendCreateTable( _
        ByVal myTable As DMDDUpdateScriptTable)

        scriptBuilder.Append(vbCrLf)
        Call Me.AppendTableHeader(myTable)

        scriptBuilder.Append("CREATE TABLE ")
        scriptBuilder.Append(myTable.tableName)
        scriptBuilder.Append(vbCrLf)
        scriptBuilder.Append("(")

        Dim columnCount As Integer = 0
        Dim column As ColumnDefinition

        ' Only columns marked Added are written. The comma is appended before each added column
        ' after the first, so three added columns produce two commas and no trailing one.
        For Each column In myTable.columnsByNumber
            If column.UpdateState = ColumnKind.Added Then
                columnCount = columnCount + 1
                If columnCount > 1 Then
                    scriptBuilder.Append(",")
                End If
                scriptBuilder.Append(vbCrLf)
                scriptBuilder.Append(myTab)
                Me.AppendColumnDefinition(column, False)
                If column.Description.Length > 0 Then
                    Me.appendColumnComment(column.Description)
                End If
            End If
        Next

        scriptBuilder.Append(vbCrLf)
        scriptBuilder.Append(")")
        scriptBuilder.Append(vbCrLf)
        Call Me.AppendBatchSeparator()
        scriptBuilder.Append(vbCrLf)

        ' Table description :
        scriptBuilder.Append("exec sp_addextendedproperty N'MS_Description', N'")
        ' Single quotes are doubled so the description stays inside the N'...' literal: "it's"
        ' becomes "it''s".
        scriptBuilder.Append(myTable.tableDescription.Replace("'", "''"))
        scriptBuilder.Append("',N'user',N'dbo',N'table',N'")
        scriptBuilder.Append(myTable.tableName)
        scriptBuilder.Append("'")
        scriptBuilder.Append(vbCrLf)
        Call Me.AppendBatchSeparator()
        scriptBuilder.Append(vbCrLf)

        ' Column descriptions :
        For Each column In myTable.columnsByNumber
            If column.UpdateState = ColumnKind.Added Then
                Me.AppendColumnDescription(column)
            End If
        Next

    End Sub

    ' Appends an add column SQL statement to the builder
    Friend Overrides Sub AppendAddColumn( _
            ByVal column As ColumnDefinition)

        scriptBuilder.Append(vbCrLf)
        scriptBuilder.Append("ALTER TABLE " & column.UpdateScriptTable.tableName & " ADD ")
        Me.AppendColumnDefinition(column, True)
        scriptBuilder.Append(vbCrLf)
        Call Me.AppendBatchSeparator()

        ' A flagged column gets all existing rows set to Remarks. Remarks is written as-is when
        ' IsIndexed is true and as a quoted, quote-doubled string literal otherwise.
        If column.IsFlagged Then
            scriptBuilder.Append(vbCrLf)
            scriptBuilder.Append("UPDATE " & column.UpdateScriptTable.tableName)
            scriptBuilder.Append(" SET " & column.ColumnName & " = ")
            If column.IsIndexed Then
                scriptBuilder.Append(column.Remarks)
            Else
                scriptBuilder.Append("'")
                scriptBuilder.Append(column.Remarks.Replace("'", "''"))
                scriptBuilder.Append("'")
            End If
            scriptBuilder.Append(vbCrLf)
            Call Me.AppendBatchSeparator()
        End If

        scriptBuilder.Append(vbCrLf)
        ' For a column that disallows nulls, the change statement is emitted only after the ALTER
        ' and any filling UPDATE.
        If Not column.AllowNull Then
            Call Me.AppendColumnChange(column)
            scriptBuilder.Append(vbCrLf)
        End If
        scriptBuilder.Append(vbCrLf)

        Me.AppendColumnDescription(column)

    End Sub

    ' Appends the description of a column as an extended property
    Private Sub AppendColumnDescription( _
            ByVal column As ColumnDefinition)

        scriptBuilder.Append(vbCrLf)
        ' The extended property is attached at three levels: user dbo, then the table, then the
        ' column.
        scriptBuilder.Append("exec sp_addextendedproperty N'MS_Description', N'")
        scriptBuilder.Append(column.Description.Replace("'", "''"))
        scriptBuilder.Append("',N'user',N'dbo',N'table',N'")
        scriptBuilder.Append(column.UpdateScriptTable.tableName)
        scriptBuilder.Append("',N'column',N'")
        scriptBuilder.Append(column.ColumnName)
        scriptBuilder.Append("'")
        scriptBuilder.Append(vbCrLf)
        Call Me.AppendBatchSeparator()
        scriptBuilder.Append(vbCrLf)

    End Sub

    ' Appends a value, formatting a date/time where needed
    Friend Overrides Sub AppendTypedValue( _
            ByVal value As String, ByVal formatName As String)

        Dim valueDate As Date

        Select Case formatName
            ' Only this format is converted. Style 112 reads yyyymmdd, so month and day are padded
            ' to two digits, with month 3 written as "03". Every other format is appended
            ' verbatim.
            Case "YYYYMMDD"
                valueDate = Me.ParseVersionDate(value)
                scriptBuilder.Append("CONVERT(datetime,'" & valueDate.Year & valueDate.Month.ToString.PadLeft(2, "0"c) & _
                valueDate.Day.ToString.PadLeft(2, "0"c) & "',112)")
            Case Else
                scriptBuilder.Append(value)
        End Select

    End Sub

End Class
