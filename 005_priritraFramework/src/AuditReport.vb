' Produces a printable audit report for a single item, with the item's audit history shown as a
' subreport. The constructor stores the item reference, the entity name and the report title. It
' also prepares an AuditQuery limited to that reference in the named audit source. When the base
' class signals that the report has loaded, OnReportLoaded gives the main report and the Audit
' History subreport recordsets built from those stored values. GetC1Doc supplies the layout of
' both reports as one XML document, and it takes the main report's name from GetTemplateName.
Imports C1.C1Report
Imports System.Text

#Region " AuditReport "

Friend NotInheritable Class AuditReport
	Inherits ReportPageBase

	''' <summary>
	''' Holds the audit entries for the item. The constructor builds it once, and it is only wrapped
	''' in a recordset for the subreport when the report loads.
	''' </summary>
	Protected _auditList As EntityList
	''' <summary>
	''' Holds the pnIdDefn value. It filters the audit query and is also handed to the main report's
	''' recordset, so the header and the history come from the same reference.
	''' </summary>
	Protected _auditRef As Integer
	''' <summary>
	''' Holds the entity name passed to the constructor, which is forwarded unchanged to the main
	''' report's recordset.
	''' </summary>
	Protected _auditKey As String
	Protected _auditName As String
	''' <summary>
	''' Holds the caller's report name, which is used both in the base title and as the title value
	''' of the main recordset.
	''' </summary>
	Protected _reportTitle As String

	''' <summary>
	''' pnIdDefn identifies the audited item, pstrActualDbName selects the source of the audit rows,
	''' and pstrReportName is the display name used in the titles.
	''' </summary>
	Public Sub New( _
	  ByVal pnIdDefn As Integer, _
	  ByVal pstrEntityName As String, _
	  ByVal pstrActualDbName As String, _
	  ByVal pstrReportName As String, _
	  ByVal pobjSession As SessionContext)

		' The base title is the report name followed by a suffix, so a name of Contract gives
		' Contract Audit Report.
		MyBase.New(pstrReportName & " Audit Report", pobjSession)

		_auditRef = pnIdDefn
		_auditKey = pstrEntityName
		_reportTitle = pstrReportName

		' Both filters are set before the query is stored, so _auditList is already limited to
		' this item when OnReportLoaded wraps it.
		Dim sel As New AuditQuery( _
			_owner.GetCurrentConnection(), _
			EntityList.QualifyListName("AuditList"))
		sel.SetAuditSource(pstrActualDbName)
		sel.SetAuditReference(pnIdDefn)
		_auditList = sel

	End Sub

	''' <summary>
	''' Binds the data once the template is in place. The name Audit History must match the field in
	''' the main report that carries the Subreport element. The fields in the XML read
	''' str_audit_time, audit_type and user_name in the subreport, and item_id, item_description,
	''' extended_report_name and audit_Ref in the main report.
	''' </summary>
	Protected Overrides Sub OnReportLoaded()

		'Set subreport datasources
		Dim sr As C1Report

		sr = _report.Fields("Audit History").Subreport
		sr.DataSource.Recordset = New AuditLogRecordset(_auditList)

		' The main report's detail fields for ID, description and title read from this recordset,
		' which is built from the values stored by the constructor.
		_report.DataSource.Recordset = New ItemReportRecordset(_auditRef, _auditKey, _auditName, _reportTitle)

	End Sub

	''' <summary>
	''' GetC1Doc writes this value into the main report's Name element, so changing it also renames
	''' the embedded report.
	''' </summary>
	Protected Overrides Function GetTemplateName() As String

		Return "Audit Report"

	End Function


	''' <summary>
	''' Builds the definitions in memory and parses them into an XmlDocument. The document has a
	''' Reports root that holds the main report and then the Audit History subreport. LoadXml throws
	''' an XmlException if an edit to the literals leaves the text malformed.
	''' </summary>
	Protected Overrides Function GetC1Doc() As System.Xml.XmlDocument
		Dim sb As New StringBuilder
		' Opens the Reports root element, which the final AppendLine closes; both Report elements
		' must sit between the two.
		sb.AppendLine("<?xml version=""1.0""?><Reports>")

		' Quotes inside the literal are doubled for VB, and & is written as &amp; for XML; both
		' must stay escaped. The layout width of 10545 plus the two 750 margins gives 12045 in the
		' layout's units. The Audit History field's text builds a filter on audit_Ref.
		sb.AppendLine("  <!--Report *** Audit Report ***-->  <Report version=""2.5.20061.194"">    <Name>" & Me.GetTemplateName() & "</Name>    <ReportInfo><Author>Prinomex</Author>    </ReportInfo>    <DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>PARAMETERS [CONTRACTID] INT;SELECT 1 AS item_id, 'Test Item' AS item_description, 'TestEntity' AS entity_name, 'Test Screen' AS extended_report_name</RecordSource>    </DataSource>    <Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize>    </Layout>    <Font><Name>Verdana</Name><Size>9</Size>    </Font>    <Groups />    <Sections><Section>  <Name>Detail</Name>  <Type>0</Type>  <Height>2415</Height></Section><Section>  <Name>Header</Name>  <Type>1</Type>  <BackColor>11829830</BackColor></Section><Section>  <Name>Footer</Name>  <Type>2</Type>  <Visible>0</Visible></Section><Section>  <Name>PageHeader</Name>  <Type>3</Type>  <Height>420</Height></Section><Section>  <Name>PageFooter</Name>  <Type>4</Type>  <Height>285</Height></Section>    </Sections>    <Fields><Field>  <Name>extended_report_name</Name>  <Section>0</Section>  <Text>extended_report_name</Text>  <Calculated>-1</Calculated>  <Left>135</Left>  <Top>135</Top>  <Width>10125</Width>  <Height>420</Height>  <Align>7</Align>  <Font>    <Name>Verdana</Name>    <Size>18</Size>  </Font></Field><Field>  <Name>Field4</Name>  <Section>0</Section>  <Text>ID</Text>  <Left>135</Left>  <Top>840</Top>  <Width>1995</Width>  <Height>285</Height>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>12</Size>  </Font></Field><Field>  <Name>item_id</Name>  <Section>0</Section>  <Text>item_id</Text>  <Calculated>-1</Calculated>  <Left>2280</Left>  <Top>840</Top>  <Width>8265</Width>  <Height>285</Height>  <Font>    <Name>Verdana</Name>    <Size>12</Size>  </Font><Align>0</Align></Field><Field>  <Name>Field4</Name>  <Section>0</Section>  <Text>Description</Text>  <Left>135</Left>  <Top>1200</Top>  <Width>1995</Width>  <Height>285</Height>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>12</Size>  </Font></Field><Field><Align>0</Align><Name>item_description</Name>  <Section>0</Section>  <Text>item_description</Text>  <Calculated>-1</Calculated>  <Left>2280</Left>  <Top>1200</Top>  <Width>8265</Width>  <Height>285</Height>  <Font>    <Name>Verdana</Name>    <Size>12</Size>  </Font></Field><Field>  <Name>Audit History</Name>  <Section>0</Section>  <Text>""[audit_Ref] = "" &amp; [audit_Ref] &amp; """"</Text>  <Calculated>-1</Calculated>  <Top>1815</Top>  <Width>10545</Width>  <Height>525</Height>  <CanGrow>-1</CanGrow>  <Subreport>Audit History</Subreport></Field><Field>  <Name>companyLink</Name>  <Section>4</Section>  <Text>pririTra Contract Manager</Text>  <Width>3135</Width>  <Height>285</Height>  <Align>6</Align>  <BackColor>8673024</BackColor>  <BackStyle>1</BackStyle>  <ForeColor>16777215</ForeColor>  <MarginLeft>50</MarginLeft></Field><Field>  <Name>Field17</Name>  <Section>4</Section>  <Text>Now</Text>  <Calculated>-1</Calculated>  <Format>Short Date</Format>  <Left>7695</Left>  <Width>2850</Width>  <Height>285</Height>  <Align>8</Align>  <BackColor>8673024</BackColor>  <BackStyle>1</BackStyle>  <ForeColor>16777215</ForeColor>  <MarginRight>50</MarginRight></Field><Field>  <Name>Field21</Name>  <Section>3</Section>  <Text>Report.ReportName</Text>  <Calculated>-1</Calculated>  <Left>5265</Left>  <Width>5265</Width>  <Height>285</Height>  <Align>8</Align>  <BackColor>16777215</BackColor>  <BackStyle>1</BackStyle>  <ForeColor>8673024</ForeColor>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>12</Size>  </Font></Field><Field>  <Name>CompanyName</Name>  <Section>3</Section>  <Text>pririTra Limited</Text>  <Width>5265</Width>  <Height>285</Height>  <Align>6</Align>  <BackColor>16777215</BackColor>  <BackStyle>1</BackStyle>  <ForeColor>8673024</ForeColor>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>11.25</Size>  </Font></Field><Field>  <Name>Field20</Name>  <Section>0</Section>  <Width>10545</Width>  <BorderStyle>1</BorderStyle>  <LineWidth>50</LineWidth>  <BorderColor>8673024</BorderColor>  <LineSlant>1</LineSlant></Field><Field>  <Name>Field22</Name>  <Section>0</Section>  <Top>705</Top>  <Width>10545</Width>  <BorderStyle>1</BorderStyle>  <LineWidth>50</LineWidth>  <BorderColor>8673024</BorderColor>  <LineSlant>1</LineSlant></Field><Field>  <Name>Field23</Name>  <Section>0</Section>  <Top>1605</Top>  <Width>10545</Width>  <BorderStyle>1</BorderStyle>  <LineWidth>30</LineWidth>  <BorderColor>8673024</BorderColor>  <LineSlant>1</LineSlant></Field><Field>  <Name>Field16</Name>  <Section>4</Section>  <Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text>  <Calculated>-1</Calculated>  <Left>3135</Left>  <Width>4560</Width>  <Height>285</Height>  <Align>7</Align>  <BackColor>8673024</BackColor>  <BackStyle>1</BackStyle>  <ForeColor>16777215</ForeColor>  <MarginRight>50</MarginRight></Field>    </Fields>  </Report>")
		' Defines the subreport, whose Name must stay Audit History to match the Subreport element
		' of the main report's Audit History field. The header captions sit at the same Left
		' offsets as the detail columns (570, 3135 and 5985), so moving a column means moving its
		' caption too.
		sb.AppendLine("<!--Report *** Audit History ***--><Report version=""2.5.20061.194"">    <Name>Audit History</Name>    <ReportInfo><Author>Prinomex</Author>    </ReportInfo>    <DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>SELECT audit_time, audit_type, user_name"")FROM vw_app_auditORDER BY audit_time DESC</RecordSource>    </DataSource>    <Layout><Width>10365</Width><MarginLeft>750</MarginLeft><MarginTop>750</MarginTop><MarginRight>750</MarginRight><MarginBottom>750</MarginBottom><Orientation>1</Orientation>    </Layout>    <Font><Name>Verdana</Name><Size>9</Size>    </Font>    <Groups />    <Sections><Section>  <Name>Detail</Name>  <Type>0</Type>  <Height>405</Height></Section><Section>  <Name>Header</Name>  <Type>1</Type>  <Height>420</Height>  <BackColor>8673024</BackColor></Section><Section>  <Name>Footer</Name>  <Type>2</Type>  <Visible>0</Visible></Section><Section>  <Name>PageHeader</Name>  <Type>3</Type></Section><Section>  <Name>PageFooter</Name>  <Type>4</Type>  <Height>5</Height></Section>    </Sections>    <Fields><Field>  <Name>Field2</Name>  <Section>0</Section>  <Text>str_audit_time</Text>  <Calculated>-1</Calculated>  <Left>570</Left>  <Top>15</Top>  <Width>2280</Width>  <Height>285</Height>  <Align>2</Align>  <Font>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field><Field>  <Name>Field3</Name>  <Section>0</Section>  <Text>audit_type</Text>  <Calculated>-1</Calculated><Top>15</Top><Left>3135</Left><Width>2565</Width>  <Height>285</Height>  <Align>0</Align>  <CanGrow>-1</CanGrow>  <Font>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field><Field>  <Name>Field4</Name>  <Section>0</Section>  <Text>user_name</Text>  <Calculated>-1</Calculated><Top>15</Top>  <Left>5985</Left>  <Width>3855</Width>  <Height>285</Height>  <Align>0</Align>  <CanGrow>-1</CanGrow>  <Font>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field><Field>  <Name>Field7</Name>  <Section>1</Section>  <Text>Audit Date</Text>  <Left>570</Left>  <Width>2280</Width>  <Height>285</Height>  <Align>8</Align>  <ForeColor>16777215</ForeColor>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field><Field>  <Name>Field8</Name>  <Section>1</Section>  <Text>Type</Text>  <Left>3135</Left>  <Width>2145</Width>  <Height>285</Height>  <Align>6</Align>  <ForeColor>16777215</ForeColor>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field><Field>  <Name>Field9</Name>  <Section>1</Section>  <Text>User Name</Text>  <Left>5985</Left>  <Width>2565</Width>  <Height>285</Height>  <Align>6</Align>  <ForeColor>16777215</ForeColor>  <Font>    <Bold>-1</Bold>    <Name>Verdana</Name>    <Size>8.25</Size>  </Font></Field>    </Fields>  </Report>")

		sb.AppendLine("</Reports>")

		Dim xmlDoc As New Xml.XmlDocument
		' The returned document carries both reports, and nothing else in this class changes it
		' after parsing.
		xmlDoc.LoadXml(sb.ToString)

		Return xmlDoc
	End Function


End Class

#End Region
