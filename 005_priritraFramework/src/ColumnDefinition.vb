' Tracks one table column while a series of update commands is applied to it. Each ApplyUpdate
' call first moves UpdateState according to the command and its current state, then overwrites the
' column's attributes from the command's parameters. Because each transition depends on the
' earlier state, calls must come in command order: Add then Drop gives Unchanged, while Drop on an
' existing column gives Dropped. The private helpers turn parameter text into enum values or unit
' names, falling back to defaults for text they do not know.
Imports pririTra.Framework.DataManager

Friend Class ColumnDefinition

    Public UpdateScriptTable As DMDDUpdateScriptTable
    Public UpdateState As ColumnKind = ColumnKind.Unchanged
    Public ColumnName As String
    Public DataType As ColumnType2
    Public Length As Integer
    Public IsMaxLength As Boolean = False
    Public DecimalPlaces As Integer = 0
    Public AllowNull As Boolean
    Public Description As String
    Public MaxDateTimePart As DateTimePart
    Public MinDateTimePart As DateTimePart
    Public MaxDateTimeUnit As String
    Public MinDateTimeUnit As String
    Public OriginalColumnName As String
    Public Changes As New Collection
    Public IsFlagged As Boolean = False
    Public Remarks As String = ""
    Public IsIndexed As Boolean = False
    Public BeforeModifyColumns() As String
    Public AfterModifyColumns() As String

    Friend Sub New(ByVal celDMDD As DMDDUpdateScriptTable, ByVal vColumnName As String)
        UpdateScriptTable = celDMDD
        ColumnName = vColumnName
        ' Keeping the first name lets a later Drop restore it after any renames.
        OriginalColumnName = vColumnName
    End Sub

    Friend Sub ApplyUpdate(ByVal crcRDT As DatabaseUpdate)

        ' These three fields are overwritten on every call, whatever the command type.
        Me.IsFlagged = crcRDT.HasDefaultValue
        Me.Remarks = crcRDT.DefaultValue
        Me.IsIndexed = crcRDT.DefaultValueQuoted

        Select Case crcRDT.ObjectType
            Case NodeKind.Column
                Select Case crcRDT.CommandType
                    Case UpdateAction.Add
                        UpdateState = ColumnKind.Added
                    Case UpdateAction.Drop
                        ' A drop cancels a pending add, so the column returns to Unchanged instead
                        ' of being recorded as Dropped.
                        If UpdateState = ColumnKind.Added Then
                            UpdateState = ColumnKind.Unchanged
                        Else
                            UpdateState = ColumnKind.Dropped
                        End If
                        ' Reverting to the original name means a rename followed by a drop is
                        ' recorded against the name the column had at the start.
                        ColumnName = Me.OriginalColumnName
                    Case UpdateAction.Rename
                        ' An added or already renamed column takes the new name. An unchanged or
                        ' modified column is marked Renamed and also takes the new name. A dropped
                        ' column ignores the rename.
                        Select Case UpdateState
                            Case ColumnKind.Added, ColumnKind.Renamed
                                ColumnName = crcRDT.NewName
                            Case ColumnKind.Unchanged, ColumnKind.Modified
                                UpdateState = ColumnKind.Renamed
                                ColumnName = crcRDT.NewName
                            Case ColumnKind.Dropped
                            Case Else
                        End Select
                    Case UpdateAction.Modify
                        ' Only Added and Dropped survive a Modify; Unchanged and Renamed columns
                        ' become Modified.
                        If UpdateState <> ColumnKind.Added And UpdateState <> ColumnKind.Dropped Then
                            UpdateState = ColumnKind.Modified
                        End If
                    Case Else
                End Select

        End Select

        ' A numeric length such as "50" sets Length to 50 and clears IsMaxLength. "max" in any
        ' letter case sets IsMaxLength and leaves Length as it was. Any other text changes neither
        ' field.
        If IsNumeric(crcRDT.GetParameter("length")) Then
            Length = CInt(crcRDT.GetParameter("length"))
            IsMaxLength = False
        Else
            If crcRDT.GetParameter("length").ToUpper = "MAX" Then
                IsMaxLength = True
            End If
        End If

        ' Non-numeric text leaves the previous DecimalPlaces in place.
        If IsNumeric(crcRDT.GetParameter("decimalplaces")) Then
            DecimalPlaces = CInt(crcRDT.GetParameter("decimalplaces"))
        End If

        ' Only an exact uppercase "N" forbids nulls; any other value, including "n" or empty text,
        ' allows them.
        If crcRDT.GetParameter("allownull") = "N" Then
            AllowNull = False
        Else
            AllowNull = True
        End If

        Description = crcRDT.GetParameter("description")
        ' Unknown type text falls through ParseColumnType without a Return, so DataType gets the
        ' enum's default value.
        DataType = Me.ParseColumnType(crcRDT.GetParameter("type"))
        ' A missing or unrecognised unit gives Year for the maximum part and Second for the
        ' minimum part.
        MaxDateTimePart = Me.GetDateTimePart(crcRDT.GetParameter("datetimemax"), True)
        MinDateTimePart = Me.GetDateTimePart(crcRDT.GetParameter("datetimemin"), False)

        MaxDateTimeUnit = Me.GetDateTimeUnit(crcRDT.GetParameter("datetimemax"), True)
        MinDateTimeUnit = Me.GetDateTimeUnit(crcRDT.GetParameter("datetimemin"), False)

        ' Trigger column lists are kept only when the resulting state is Modified; every other
        ' state gets empty arrays.
        If UpdateState = ColumnKind.Modified Then
            BeforeModifyColumns = crcRDT.GetTriggerValues("beforemodifycolumn")
            AfterModifyColumns = crcRDT.GetTriggerValues("aftermodifycolumn")
        Else
            BeforeModifyColumns = New String() {}
            AfterModifyColumns = New String() {}
        End If

    End Sub

    ''' <summary>
    ''' Matching is case-insensitive because the text is upper-cased before comparison.
    ''' </summary>
    Private Function ParseColumnType(ByVal vTypeText As String) As ColumnType2
        Select Case vTypeText.ToUpper
            Case "CHAR"
                Return ColumnType2.[Char]
            Case "TEXT"
                Return ColumnType2.Text
            Case "DATE"
                Return ColumnType2.[Date]
            Case "DATETIME"
                Return ColumnType2.DateTime
            Case "INTEGER"
                Return ColumnType2.[Integer]
            Case "IDENTITY"
                Return ColumnType2.Identity
            Case "FILE"
                Return ColumnType2.File
            Case "DECIMAL"
                Return ColumnType2.[Decimal]
            Case "VARCHAR"
                Return ColumnType2.VarChar
            Case "VARBINARY"
                Return ColumnType2.VarBinary
        End Select
    End Function

    ''' <summary>
    ''' The accepted units and defaults match GetDateTimePart, so the unit name and the part enum
    ''' stay in step for the same input.
    ''' </summary>
    Private Function GetDateTimeUnit(ByVal vTypeText As String, ByVal default_date As Boolean) As String

        Select Case vTypeText.ToUpper
            Case "YEAR", "MONTH", "DAY", "HOUR", "MINUTE", "SECOND"
                Return vTypeText.ToUpper
            Case Else
                If default_date Then
                    Return "YEAR"
                Else
                    Return "SECOND"
                End If
        End Select
    End Function

    Private Function GetDateTimePart(ByVal vTypeText As String, ByVal default_date As Boolean) As DateTimePart

        Select Case vTypeText.ToUpper
            Case "YEAR"
                Return DateTimePart.Year
            Case "MONTH"
                Return DateTimePart.Month
            Case "DAY"
                Return DateTimePart.Day
            Case "HOUR"
                Return DateTimePart.Hour
            Case "MINUTE"
                Return DateTimePart.Minute
            Case "SECOND"
                Return DateTimePart.Second
            Case Else
                If default_date Then
                    Return DateTimePart.Year
                Else
                    Return DateTimePart.Second
                End If
        End Select

    End Function

End Class
