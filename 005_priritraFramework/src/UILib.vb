'********************************************
' ReportPage
'********************************************
Friend MustInherit Class ReportPage
  Inherits PicklistControl

  ''' <summary>
  ''' Records of Web_App_Report, keyed by Title. They are assigned to _records, so the base picklist
  ''' renders one row per registered report.
  ''' </summary>
  Private reportEntityList As XmlListEntity
  ''' <summary>
  ''' Maps each report name to its renderer. HandleAction and FindReport look renderers up by the
  ''' same name.
  ''' </summary>
  Private reportList As New Hashtable
  Public SelectedKey As String = ""
  Private formatEntity As ObjectDefinition
  ''' <summary>
  ''' Makes sure the four format columns are added only once, on the first registration of a
  ''' ReportPageBase.
  ''' </summary>
  Private reportsShown As Boolean = False
  ''' <summary>
  ''' Holds, for each report name, whether format links appear and whether HTML is offered.
  ''' GetFieldLink reads it.
  ''' </summary>
  Private reportAttributeList As New Dictionary(Of String, FormatOptions)

  Public Sub New(ByVal listname As String, ByVal parentScreen As ScreenBase, ByVal context As SessionContext)
    MyBase.New(ContainerKind.List, listname, parentScreen, context)
    reportEntityList = New XmlListEntity(context.GetCurrentConnection(), EntityList.QualifyListName("Web_App_Report"), "Web_App_Report")
    reportEntityList.SetListKeyNamespace(DataNode.QualifyWithHash("Web_App_Report", "Title"))
    _records = reportEntityList
    AddColumn(FieldKind2.Link, "", "Report")
    _allowAdd = False
    _restrictToAccess = False
    _alternateRows = False
    Form_Load()
    ' Holds a format value that starts as PDF.
    formatEntity = New ObjectDefinition(_records._database, "format")
    formatEntity.SetItemValue("formatvalue", "PDF")
  End Sub

  Public Sub RegisterReport(ByVal report As ExportRenderer)
    RegisterReportEntry(report, True)
  End Sub


  ''' <summary>
  ''' Adds a list record plus entries in both maps, all keyed by report.GetName(). Registering the
  ''' same name twice makes the Hashtable and Dictionary Add calls throw ArgumentException, after
  ''' the record has already joined reportEntityList.
  ''' </summary>
  Public Sub RegisterReportEntry(ByVal report As ExportRenderer, ByVal showOnMenu As Boolean)
    Dim rtab As DmEntityList = New DmEntityList(Session.GetCurrentConnection(), "Web_App_Report")
    Dim reportEntity As ObjectDefinition = CType(rtab.GetRecord(), ObjectDefinition)
    reportEntity.SetItemValue(DataNode.QualifyWithHash("Web_App_Report", "Title"), report.GetName())
    reportEntity.Caption = report.GetName()
    reportEntity.SetPrimaryKeyFields(New String() {"Title"})
    reportEntityList.AddItem(reportEntity)

    Me.reportList.Add(report.GetName(), report)
    Dim reportAttr As New FormatOptions
    ' Only ReportPageBase reports get format links. showOnMenu decides only whether the HTML link
    ' is offered, and RegisterReport always passes True.
    If TypeOf report Is ReportPageBase Then
      If Not reportsShown Then
        AddColumn(FieldKind2.FormatLink, "Pdf", "Pdf")
        AddColumn(FieldKind2.FormatLink, "Html", "Html")
        AddColumn(FieldKind2.FormatLink, "Excel", "Excel")
        AddColumn(FieldKind2.FormatLink, "Rtf", "Rtf")
        reportsShown = True
      End If
      reportAttr.HasFormats = True
      reportAttr.IsHtmlEnabled = showOnMenu
    Else
      reportAttr.HasFormats = False
      reportAttr.IsHtmlEnabled = False
    End If
    reportAttributeList.Add(report.GetName(), reportAttr)
  End Sub

  ''' <summary>
  ''' For "select", key must be a registered name: an unknown key gives Nothing, and GetName then
  ''' throws. Any other method is ignored.
  ''' </summary>
  Protected Overrides Sub HandleAction(ByVal request As System.Web.HttpRequest, ByVal method As String, ByVal key As String, ByVal filter As String)
    Select Case method
      Case "select"
        Dim currentMenuItem As ExportRenderer = CType(reportList(key), ExportRenderer)
        SelectedKey = currentMenuItem.GetName()
      Case "return"
        NavigateBack()
    End Select
  End Sub


  ''' <summary>
  ''' Places the base list in a one-cell table so that, when the page is nested, an Exit button row
  ''' can be added below it.
  ''' </summary>
  Protected Overrides Sub AddScreenContent(ByVal inputControl As System.Web.UI.WebControls.WebControl)
    Dim layoutTable As New System.Web.UI.WebControls.Table, tblRow As System.Web.UI.WebControls.TableRow
    Dim tblCell As System.Web.UI.WebControls.TableCell

    inputControl.Controls.Add(layoutTable)
    tblRow = New System.Web.UI.WebControls.TableRow()
    layoutTable.Rows.Add(tblRow)
    tblCell = New System.Web.UI.WebControls.TableCell()
    tblRow.Cells.Add(tblCell)

    MyBase.AddScreenContent(tblCell)

    If IsNested() Then
      tblRow = New System.Web.UI.WebControls.TableRow()
      layoutTable.Rows.Add(tblRow)
      tblCell = New System.Web.UI.WebControls.TableCell()
      tblRow.Cells.Add(tblCell)
      Dim Link As New ScreenFunctionButton("Exit", "Return to the previous screen", "return", "0")
      tblCell.Controls.Add(Link)
    End If

  End Sub

  Public Function FindReport(ByVal title As String) As ExportRenderer
    'Get the report by the displayed string.
    If reportList.ContainsKey(title) Then
      Return CType(reportList(title), ExportRenderer)
    End If
    Return Nothing
  End Function

  'Override ListItem key to produce a working link.
  Protected Overrides Function GetLinkUrl(ByVal item As DataFieldBase) As String
    ' The record's source tag is used as the report name, the same key that GetFieldLink uses for
    ' reportAttributeList.
    Return "Report.aspx?ReportName=" & item.GetRecord().GetSourceTag()
  End Function

  ''' <summary>
  ''' An empty result means no link. Rtf maps to RTF and Excel to XLS. Html maps to HTML only when
  ''' it is enabled, and any other format stays PDF. For example, Excel for a report tagged Summary
  ''' gives Report.aspx?ReportName=Summary&amp;ReportFormat=XLS. A tag that is not in
  ''' reportAttributeList throws KeyNotFoundException.
  ''' </summary>
  Protected Overrides Function GetFieldLink(ByVal item As DataFieldBase, ByVal format As String) As String
    Dim reportAttr As FormatOptions = reportAttributeList(item.GetRecord().GetSourceTag())
    If Not reportAttr.HasFormats Then
      Return ""
    End If
    Dim reportFormat As String = "PDF"
    Select Case format
      Case "Rtf"
        reportFormat = "RTF"
      Case "Excel"
        reportFormat = "XLS"
      Case "Html"
        If reportAttr.IsHtmlEnabled Then
          reportFormat = "HTML"
        Else
          Return ""
        End If
    End Select
    Return "Report.aspx?ReportName=" + item.GetRecord().GetSourceTag() + "&ReportFormat=" + reportFormat
  End Function


  Private Sub Form_Load()
  End Sub

  Public Function GetReportCount() As Integer
    Return reportList.Count
  End Function

  ''' <summary>
  ''' Per-report link options that RegisterReportEntry sets and GetFieldLink reads.
  ''' </summary>
  Private NotInheritable Class FormatOptions
    Public HasFormats As Boolean
    Public IsHtmlEnabled As Boolean
  End Class 'FormatOptions

End Class


''' <summary>
''' A list item that carries only a key and a description taken from another item's record, and is
''' built under that record's owner.
''' </summary>
Friend NotInheritable Class DescriptionKeyOnlyListItem
  Inherits DataFieldBase

  Public Sub New(ByVal enityItem As DataFieldBase, ByVal descKey As String, ByVal dictColByDescriptionKey As String)
    MyBase.New(enityItem.GetRecord().Owner, "")
    ' The cast expects this item's record to be the ContractReference that CreateEmptyRecord
    ' produces.
    Dim descEntity As ContractReference = CType(Me.GetRecord(), ContractReference)
    descEntity.PopulateKeyAndDescription(enityItem.GetRecord(), descKey, dictColByDescriptionKey)
  End Sub

  Protected Overrides Function CreateEmptyRecord() As DataNode
    Return New ContractReference(Connection)
  End Function

  ''' <summary>
  ''' Always throws, so this item cannot be loaded from a reader and is filled only through its
  ''' constructor.
  ''' </summary>
  Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
    'throw exception since not used
    Throw New Exception("DMDescriptionKeyOnlyListItem does not support the operator: createEntity(ByVal dataReader As System.Data.IDataReader)")
  End Function


  Public Overrides Function GetKeyName() As String
    Return DataNode.QualifyWithHash("", "Key")
  End Function
End Class


''' <summary>
''' Turns a wf_schedule id into the source tag of that schedule row.
''' </summary>
Friend NotInheritable Class ScheduleTextResolver
  Inherits CachedLookup

  Protected columnName As String

  Public Sub New(ByVal tableName As String, ByVal columnName As String)
    MyBase.New(DataNode.QualifyWithHash(tableName, columnName))
    Me.columnName = columnName
  End Sub

  ''' <summary>
  ''' value must convert to Integer. When no row matches, the result is an empty string, and the
  ''' reader is closed in both cases.
  ''' </summary>
  Protected Overrides Function ResolveValue(ByVal value As Object, ByVal node As DataNode) As String
    Dim result As String
    Dim reader As IDataReader
    Dim query As New QueryBuilder(node.Owner)
    reader = query.ReadByNumber("wf_schedule", "sched_id", CInt(value))
    result = ""
    If reader.Read() Then
      Dim schedule As New ScheduleEntity(node.Owner, reader)
      result = schedule.GetSourceTag()
    End If
    reader.Close()
    Return result
  End Function
End Class


''' <summary>
''' Lists doc_document rows. The first constructor orders them by document_id ascending with no
''' filter. The second orders by dtloaded descending and filters on source_ns and source_ref, so the
''' newest documents of one source come first.
''' </summary>
Friend Class DocumentListing
  Inherits EntityList

  Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String)
    MyBase.New(database, xmlNamespace, "doc_document", "document_id", LoadMode.Ascending)
  End Sub

  Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal sourceNamespace As String, ByVal sourceReference As Integer)
    MyBase.New(database, xmlNamespace, "doc_document", "dtloaded", LoadMode.Descending)
    _queryBuilder.AddCondition("source_ns", CompareOperator.Equals, New TextProperty("dummy", sourceNamespace))
    _queryBuilder.AddCondition("source_ref", CompareOperator.Equals, New XmlFieldValue("dummy", sourceReference))
  End Sub

  ''' <summary>
  ''' Adds a further condition on document_id to the query's existing conditions.
  ''' </summary>
  Public Sub FilterByDocumentId(ByVal documentId As Integer)
    _queryBuilder.AddCondition("document_id", CompareOperator.Equals, New XmlFieldValue("dummy", documentId))
  End Sub

  Protected Overrides Function CreateNewEntity() As DataFieldBase
    Return New DocumentTable(_database)
  End Function

  Protected Overrides Function CreateEntity(ByVal dataReader As IDataReader) As DataFieldBase
    Return New DocumentTable(_database, dataReader)
  End Function

  ''' <summary>
  ''' Copies use the two-argument constructor, so they carry neither the source filter nor the
  ''' dtloaded ordering.
  ''' </summary>
  Protected Overrides Function CreateInstance() As EntityList
    Return New DocumentListing(_database, _xmlNamespace)
  End Function

  Public Overrides Function GetListKeyNamespace() As String
    Return DataNode.QualifyWithHash("dummy", "listkey")
  End Function

  Protected Overrides Function UseGuidKeys() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' The columns read for each document, which the DocumentTable reader constructor receives.
  ''' </summary>
  Protected Overrides Function GetSelectColumns() As String()
    Return New String() {"document_id", "source_ns", "source_ref", "filename", "description", "versionno", "dtloaded", "loadedby"}
  End Function
End Class
