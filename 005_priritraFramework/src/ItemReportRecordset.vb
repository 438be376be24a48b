''' <summary>
''' Feeds a C1 report a single record built from the four constructor values, exposed as five fields
''' whose names and types sit in parallel arrays. The cursor starts at -1, before the record;
''' position 0 is the record and the only BOF position, and MoveNext to 1 gives EOF. MoveLast also
''' lands on 0, and filter and sort requests are ignored. GetFieldValue looks the field name up by
''' index, so an index outside 0 to 4 throws; extended_report_name appends a space and Audit Report
''' to the source text, so a source text of Item gives Item Audit Report.
''' </summary>
Friend NotInheritable Class ItemReportRecordset
	Implements C1.C1Report.IC1ReportRecordset

	Private _fieldNames() As String = {"item_id", "item_description", "entity_name", "plain_text_source", "extended_report_name"}

	Private _fieldTypes() As System.Type = {GetType(System.Int32), GetType(System.String), GetType(System.String), GetType(System.String), GetType(System.String)}

	Private _position As Integer = -1

	Private _itemId As Integer

	Private _itemDescription As String

	Private _entityName As String

	Private _sourceText As String

	Public Sub New(ByVal secId As Integer, ByVal a As String, ByVal b As String, ByVal scrTxt As String)
		Me._itemId = secId
		Me._itemDescription = a
		Me._entityName = b
		Me._sourceText = scrTxt
	End Sub

	Public Sub ApplyFilter(ByVal a As String) Implements C1.C1Report.IC1ReportRecordset.ApplyFilter
	End Sub

	Public Sub ApplySort(ByVal a As String) Implements C1.C1Report.IC1ReportRecordset.ApplySort
	End Sub

	Public Function BOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.BOF
		Return Me._position = 0
	End Function

	Public Function EOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.EOF
		Return Me._position = 1
	End Function

	Public Function GetBookmark() As Integer Implements C1.C1Report.IC1ReportRecordset.GetBookmark
		Return Me._position
	End Function

	Public Function GetFieldNames() As String() Implements C1.C1Report.IC1ReportRecordset.GetFieldNames
		Return Me._fieldNames
	End Function

	Public Function GetFieldTypes() As System.Type() Implements C1.C1Report.IC1ReportRecordset.GetFieldTypes
		Return Me._fieldTypes
	End Function

	Public Function GetFieldValue(ByVal a As Integer) As Object Implements C1.C1Report.IC1ReportRecordset.GetFieldValue
		Dim r As Object
		Dim b As String

		b = Me._fieldNames(a)
		Select Case b
			Case "item_id"
				r = Me._itemId
			Case "item_description"
				r = Me._itemDescription
			Case "entity_name"
				r = Me._entityName
			Case "plain_text_source"
				r = Me._sourceText
			Case "extended_report_name"
				r = Me._sourceText & Chr(32) & "Audit Report"
			Case Else
				r = ""
		End Select

		Return r

	End Function

	Public Sub MoveFirst() Implements C1.C1Report.IC1ReportRecordset.MoveFirst
		Me.SetBookmark(0)
	End Sub

	Public Sub MoveLast() Implements C1.C1Report.IC1ReportRecordset.MoveLast
		Me.SetBookmark(0)
	End Sub

	Public Sub MoveNext() Implements C1.C1Report.IC1ReportRecordset.MoveNext
		Me.SetBookmark(Me._position + 1)
	End Sub

	Public Sub MovePrevious() Implements C1.C1Report.IC1ReportRecordset.MovePrevious
		Me.SetBookmark(Me._position - 1)
	End Sub

	Public Sub SetBookmark(ByVal a As Integer) Implements C1.C1Report.IC1ReportRecordset.SetBookmark
		Me._position = a
	End Sub
End Class
