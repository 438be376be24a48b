' Exposes one contract's texts, roles and schedules to the C1Report engine as a flat recordset
' with two string columns, TextType and TextValue. ApplyFilter pulls the contract id out of the
' filter string, finds that contract, and builds the _entries array from each enabled child list
' in sort_order. The navigation methods then move an integer cursor over that array, and
' GetFieldValue reads the entry under the cursor. ApplyFilter must run before EOF, MoveLast or
' GetFieldValue, because _entries stays Nothing until then.
Imports C1.C1Report

Friend NotInheritable Class ContractTextRecordset
    Implements IC1ReportRecordset

    ''' <summary>
    ''' Parallel arrays: the name at each index matches the type at the same index, and
    ''' GetFieldValue receives the index into them.
    ''' </summary>
    Private _fieldNames As String() = New String(1) {"TextType", "TextValue"}
    Private _fieldTypes As Type() = New Type(1) {GetType(String), GetType(String)}
    ''' <summary>
    ''' Starts at -1, before the first row, so BOF is False until a move sets the cursor to 0.
    ''' </summary>
    Private _position As Integer = -1
    Private _contracts As EntityList
    Private _contract As DataNode
    ''' <summary>
    ''' Key/value rows for the current contract, rebuilt on every ApplyFilter call.
    ''' </summary>
    Private _entries As FieldEntry()
    Private _includeTexts As Boolean = True
    Private _includeRoles As Boolean = True
    Private _includeSchedules As Boolean = True

    Public Sub New(ByVal contracts As EntityList, ByVal includeTexts As Boolean, ByVal includeRoles As Boolean, ByVal includeSchedules As Boolean)
        _contracts = contracts
        _includeTexts = includeTexts
        _includeRoles = includeRoles
        _includeSchedules = includeSchedules
    End Sub

    Public Sub ApplyFilter(ByVal filter As String) Implements IC1ReportRecordset.ApplyFilter
        ' Strips the column token, the equals sign and the quotes, leaving the bare id; for
        ' example "[Contract_Id] = '42'" becomes "42".
        Dim contractKey As String = filter.Replace("[Contract_Id]", "").Replace("=", "").Replace("'", "").Trim()
        Dim contractId As Integer
        Dim entries As ArrayList = New ArrayList()

        ' An empty key or one that does not parse as an Integer skips every list, so _entries
        ' becomes an empty array and the report gets zero rows.
        If contractKey.Length > 0 And Integer.TryParse(contractKey, contractId) Then
            ' The lookup uses the stripped string, not the parsed number.
            _contract = _contracts.GetByKey(contractKey).GetRecord()

            If _includeTexts Then
                ' Text rows pair the decoded text_type_id with the row's source tag.
                For Each textRow As DataFieldBase In CType(_contract.FindItem(EntityList.QualifyListName("ContractTextFields"), False).GetValue(), EntityList).GetSortedBy(DataNode.QualifyVirtual("cm_contract_text", "sort_order"), True)
                    entries.Add(New FieldEntry(textRow.GetRecord().GetDecodedString("text_type_id"), textRow.GetRecord().GetSourceTag()))
                Next
            End If

            If _includeRoles Then
                For Each roleRow As DataFieldBase In CType(_contract.FindItem(EntityList.QualifyListName("ContractRoles"), False).GetValue(), EntityList).GetSortedBy(DataNode.QualifyVirtual("cm_contract_role", "sort_order"), True)
                    ' Role rows differ from the other two lists: their value is the decoded
                    ' role_ref, not the source tag.
                    entries.Add(New FieldEntry(roleRow.GetRecord().GetDecodedString("role_type_id"), roleRow.GetRecord().GetDecodedString("role_ref")))
                Next
            End If

            If _includeSchedules Then
                For Each scheduleRow As DataFieldBase In CType(_contract.FindItem(EntityList.QualifyListName("ContractSchedules"), False).GetValue(), EntityList).GetSortedBy(DataNode.QualifyVirtual("wf_schedule", "sort_order"), True)
                    entries.Add(New FieldEntry(scheduleRow.GetRecord().GetDecodedString("sched_type_id"), scheduleRow.GetRecord().GetSourceTag()))
                Next
            End If
        End If

        ' The final order is texts, then roles, then schedules, each group in its own sort_order.
        _entries = CType(entries.ToArray(GetType(FieldEntry)), FieldEntry())
    End Sub

    ''' <summary>
    ''' Sort requests are ignored; the row order is fixed by ApplyFilter.
    ''' </summary>
    Public Sub ApplySort(ByVal sort As String) Implements IC1ReportRecordset.ApplySort
    End Sub

    Public Function BOF() As Boolean Implements IC1ReportRecordset.BOF
        Return _position = 0
    End Function

    Public Function EOF() As Boolean Implements IC1ReportRecordset.EOF
        ' True one past the last row; with zero entries, EOF is True right after MoveFirst.
        Return _position = _entries.Length
    End Function

    Public Function GetBookmark() As Integer Implements IC1ReportRecordset.GetBookmark
        Return _position
    End Function

    Public Function GetFieldNames() As String() Implements IC1ReportRecordset.GetFieldNames
        Return _fieldNames
    End Function

    Public Function GetFieldTypes() As Type() Implements IC1ReportRecordset.GetFieldTypes
        Return _fieldTypes
    End Function

    ''' <summary>
    ''' Index 0 gives the entry's Key and index 1 gives its Value.
    ''' </summary>
    Public Function GetFieldValue(ByVal index As Integer) As Object Implements IC1ReportRecordset.GetFieldValue
        Dim value As Object
        Dim fieldName As String = _fieldNames(index)
        If fieldName = "TextType" Then
            value = _entries(_position).Key
        ElseIf fieldName = "TextValue" Then
            value = _entries(_position).Value
        Else
            value = ""
        End If
        Return value
    End Function

    Public Sub MoveFirst() Implements IC1ReportRecordset.MoveFirst
        SetBookmark(0)
    End Sub

    Public Sub MoveLast() Implements IC1ReportRecordset.MoveLast
        ' With an empty array this sets the cursor to -1.
        SetBookmark(_entries.Length - 1)
    End Sub

    Public Sub MoveNext() Implements IC1ReportRecordset.MoveNext
        SetBookmark(_position + 1)
    End Sub

    Public Sub MovePrevious() Implements IC1ReportRecordset.MovePrevious
        SetBookmark(_position - 1)
    End Sub

    ''' <summary>
    ''' Bookmarks are raw indexes into _entries and are stored exactly as passed.
    ''' </summary>
    Public Sub SetBookmark(ByVal bookmark As Integer) Implements IC1ReportRecordset.SetBookmark
        _position = bookmark
    End Sub

    ''' <summary>
    ''' One report row holding a type label and its text.
    ''' </summary>
    Private NotInheritable Class FieldEntry
        Public Key As String
        Public Value As String

        Public Sub New(ByVal entryKey As String, ByVal entryValue As String)
            Key = entryKey
            Value = entryValue
        End Sub
    End Class
End Class
