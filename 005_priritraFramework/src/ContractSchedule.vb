''' <summary>
''' A computed field that shows a contract's earliest upcoming schedule event. It reads
''' next_event_date from each entry in the record's ContractSchedules list and returns the smallest
''' as a DateTimeValue. When the record has no contract_id, no such list, or no schedule with a
''' date, it returns the text "None".
''' </summary>
Friend NotInheritable Class ContractSchedule

	Inherits CachedFieldBase

	Public Sub New(ByVal name As String)
		MyBase.New(name, False)
	End Sub

	Protected Overrides Function GetCacheKey(ByVal record As DataNode) As String
		' The cache key comes only from the field name and does not depend on the record.
		Return FieldName
	End Function

	Protected Overrides Function CreateField(ByVal record As DataNode) As EntityField
		Dim earliestDate As Date
		Dim found As Boolean = False

		If record.HasNamedValue("contract_id") Then

			If record.HasValue(EntityList.QualifyListName("ContractSchedules")) Then

				Dim schedules As EntityList = CType(record.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
				For Each schedule As DataFieldBase In schedules
					If schedule.GetRecord().HasNamedValue("next_event_date") Then
						' The first dated schedule seeds earliestDate, and later ones replace it
						' only if they are earlier. For example, schedules due in five days and in
						' two days yield the two-day date.
						If found Then
							Dim nextDate As Date
							nextDate = CType(schedule.GetRecord().GetRawValue("next_event_date"), Date)
							If nextDate < earliestDate Then earliestDate = nextDate
						Else
							earliestDate = CType(schedule.GetRecord().GetRawValue("next_event_date"), Date)
							found = True
						End If
					End If
				Next
			End If

			If found Then
				Return New DateTimeValue(FieldName, earliestDate)
			End If

		End If

		Return New TextProperty(FieldName, "None")

	End Function

	Public Overrides Function GetValueText() As String
		Return DateTimeValue.FormatShortDate(CType(GetValue(), Date))
	End Function

End Class
