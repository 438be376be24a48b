''' <summary>
''' Builds a cached field that holds a contract's schedule start date. It reads the record's
''' qualified ContractSchedules list, takes the entry keyed "2", and uses its next event date, or
''' its first event date if there is no next one. If the record has no contract_id, no schedule
''' list, no entry "2" or neither date, the field is the text "Unknown" instead of a date.
''' </summary>
Friend NotInheritable Class ContractScheduleField
    Inherits CachedFieldBase
    Public Sub New(ByVal pPicklistName As String)
        MyBase.New(pPicklistName, False)
    End Sub

    ''' <summary>
    ''' Returns only the field name, so the key is the same whatever record is passed in.
    ''' </summary>
    Protected Overrides Function GetCacheKey(ByVal co As DataNode) As String
        Return FieldName
    End Function

    Protected Overrides Function CreateField(ByVal contentRecord As DataNode) As EntityField
        Dim start_date As Date
        Dim found As Boolean = False
        If contentRecord.HasNamedValue("contract_id") Then

            If contentRecord.HasValue(EntityList.QualifyListName("ContractSchedules")) Then

                Dim recs As EntityList = CType(contentRecord.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)

                If recs.ContainsKey("2") Then
                    Dim card As DataNode = recs.GetByKey("2").GetRecord()
                    If card.HasNamedValue("next_event_date") Then
                        start_date = CDate(card.GetRawValue("next_event_date"))
                        found = True
                    ElseIf card.HasNamedValue("first_event_date") Then
                        start_date = CDate(card.GetRawValue("first_event_date"))
                        found = True
                    End If
                End If
            End If

        End If
        If found Then
            Return New DateTimeValue(FieldName, start_date)
        Else
            Return New TextProperty(FieldName, "Unknown")
        End If

    End Function

    Public Overrides Function GetValueText() As String
        Return DateTimeValue.FormatShortDate(CDate(GetValue()))

    End Function
End Class
