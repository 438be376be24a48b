''' <summary>
''' Shows the documents held in a record's qualified "ContractDocuments" list as an editable list,
''' one row per document node. The constructor switches on edit mode and appends a view column and a
''' delete column. For each row, BuildGroup builds a hidden file name field, description and version
''' text fields, and two value cells for when the document was loaded and by whom. GetItems supplies
''' the rows from the source record, while the entry-row, data-bound and refresh hooks contribute
''' nothing.
''' </summary>
Friend NotInheritable Class DocumentListView
	Inherits ListViewBase

	Public Sub New(ByVal title As String, ByVal record As DataNode, ByVal context As SessionContext, ByVal screen As ScreenBase)
		MyBase.New(title, EntityList.QualifyListName("ContractDocuments"), record, True, True, context, screen)
		Me._isEditMode = True
		Me.AddColumn(New ListViewBase.ColumnDefinition("View", "View Document", "VIEWDOC", True, True, ListViewBase.ColumnKind.ViewRecord))
		Me.AddColumn(New ListViewBase.ColumnDefinition("Delete", "Remove Document", "DELETE", True, True, ListViewBase.ColumnKind.NoType))
	End Sub

	''' <summary>
	''' Cells go into the collection in the order they are added, with the hidden file name first.
	''' </summary>
	Protected Overrides Function BuildGroup(ByVal a As DataNode, ByVal b As String) As Microsoft.VisualBasic.Collection

		Dim c As Microsoft.VisualBasic.Collection
		Dim hfk, hfi, hfv As TextFieldControl

		c = New Microsoft.VisualBasic.Collection

		' The file name column is kept in the row but hidden from view.
		hfk = New TextFieldControl("File Name", DataNode.QualifyWithHash("doc_document", "filename"), a, True, 100, Me.Context, Me.Scripts)
		hfk.IsVisible = False
		hfk.ResetWidth()

		c.Add(hfk)

		hfi = New TextFieldControl("Description", DataNode.QualifyWithHash("doc_document", "description"), a, True, 50, Me.Context, Me.Scripts)
		' Unit from an integer is in pixels.
		hfi.SetWidth(New System.Web.UI.WebControls.Unit(225))

		c.Add(hfi)

		hfv = New TextFieldControl("Version", DataNode.QualifyWithHash("doc_document", "versionno"), a, True, 10, Me.Context, Me.Scripts)
		hfv.SetWidth(New System.Web.UI.WebControls.Unit(80))
		c.Add(hfv)

		' The two load details use ContractValueCell rather than text fields, passing False and 0
		' where the text fields above pass True and a length.
		c.Add(New ContractValueCell("When Loaded", DataNode.QualifyWithHash("doc_document", "dtloaded"), a, False, 0, Me.Context, Me.Scripts))

		c.Add(New ContractValueCell("Loaded By", DataNode.QualifyWithHash("doc_document", "loadedby"), a, False, 0, Me.Context, Me.Scripts))

		Return c

	End Function

	Protected Overrides Function GetFirstContent() As DataNode
		' This list has no entry row.
		Return Nothing
	End Function

	''' <summary>
	''' This hook and OnRefresh are overridden with empty bodies, so this view runs no code of its
	''' own after binding or on refresh.
	''' </summary>
	Protected Overrides Sub OnDataBound()
	End Sub

	Protected Overrides Sub OnRefresh()
	End Sub

	Public Overrides Function GetItems() As System.Collections.IEnumerable
		' Rows are ordered by the listkey field of the source record.
		Return Me.GetSourceRecord().GetSortedBy(DataNode.QualifyWithHash("dummy", "listkey"), True)
	End Function

End Class
