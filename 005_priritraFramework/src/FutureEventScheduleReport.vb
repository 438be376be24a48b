''' <summary>
''' Builds a report of contract events in a window that starts today and spans a given number of
''' days. The constructor fixes the window and keeps the contract search. GetC1Doc assembles the
''' report definition as XML (record source query, page layout, year/month/day grouping and field
''' placement) and parses it. After loading, OnReportLoaded swaps the recordset for one built from
''' the search and the same dates, and GetParameterInfo writes those dates into the header.
''' </summary>
Friend NotInheritable Class FutureEventScheduleReport
	Inherits ReportPageBase

	''' <summary>
	''' Contract search whose results feed the report's recordset in OnReportLoaded.
	''' </summary>
	Protected _scheduleSource As EntityList
	''' <summary>
	''' Window length in days, with today counted as day one.
	''' </summary>
	Protected _daysAhead As Integer
	''' <summary>
	''' Window bounds are fixed at construction. The same two fields feed both the recordset and the
	''' header text, so the two describe the same range.
	''' </summary>
	Protected _startDate As Date
	Protected _endDate As Date

	''' <summary>
	''' The caption passed to the base comes from the day count, so 14 gives "14 Days Future Event
	''' Schedule".
	''' </summary>
	Public Sub New(ByVal prsFutureEvents As ContractSearch, ByVal pintFutureDays As Integer, ByVal pobjLayoutType As SessionContext)
		'create a schedule of events in the near future
		MyBase.New(pintFutureDays.ToString & " Days Future Event Schedule", pobjLayoutType)
		_scheduleSource = prsFutureEvents
		_daysAhead = pintFutureDays

		' Today() carries no time part, so the window starts at midnight of the current day.
		_startDate = Today()
		' Subtracting one keeps the range inclusive, so 7 days starting on day D end on D+6. A
		' count of 0 puts the end one day before the start.
		_endDate = _startDate.AddDays(_daysAhead - 1)
	End Sub

	'create the xml for the report
	Protected Overrides Function GetC1Doc() As System.Xml.XmlDocument
		Dim strXml As String

		' The builder holds the whole report definition, not only SQL. AppendLine's line breaks
		' fall between elements, where the parser ignores them, and inside RecordSource, where
		' they keep the SQL clauses apart.
		Dim strSql As New System.Text.StringBuilder
		' The column aliases in this SELECT are the names that the calculated fields below refer
		' to (ContractId, title, EventYear, EventMonthName, EventDate and so on). Renaming an
		' alias means updating every field that uses it.
		strSql.AppendLine("<?xml version=""1.0""?>" &
			"<Reports>" &
					"<!--Report *** Future Event Schedule ***-->" &
					"<Report version=""2.5.20061.194"">" &
							"<Name>Future Event Schedule</Name>" &
							"<ReportInfo>" &
									"<Author>Alex</Author>" &
							"</ReportInfo>" &
							"<DataSource>" &
									"<ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString>" &
									"<RecordSource>" &
											"SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName, NOW AS EventDate, 'Reminder Event' AS EventType, 'This is the message for the event' AS EventMessage, 2006 AS EventYear, 1 AS EventMonth, 'January' AS EventMonthName,  5 AS EventDay, 'Alex Sample' AS EventOwner")
		' These are comma joins that the WHERE conditions turn into inner joins. A contract
		' lacking any related row, including its schedule row, drops out of this query.
		strSql.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
		strSql.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")
		strSql.AppendLine("AND C.other_party_id = ORG.organisation_id")
		' Each contract is matched to schedule rows whose source_ref is its id, whose source_ns
		' names the contract id column and whose sched_type_id is 1. Each matched row's
		' first_event_date becomes StartDate.
		strSql.AppendLine("AND C.contract_id = STARTDATE.source_ref")
		strSql.AppendLine("AND STARTDATE.source_ns = 'http://www.priritra.com/ns/data/cm_contract#contract_id'")
		strSql.AppendLine("AND STARTDATE.sched_type_id = 1")
		strSql.AppendLine("AND C.status_type_id = ST.status_type_id")
		strSql.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
		' Groups nest year, then month, then day, each sorted on its column. EventDay only makes
		' sense inside its month, so the order of the three Group elements matters. The group
		' footers are hidden.
		strSql.AppendLine("</RecordSource></DataSource>" &
							"<Layout>" &
									"<Width>10545</Width>" &
									"<MarginLeft>750</MarginLeft>" &
									"<MarginTop>500</MarginTop>" &
									"<MarginRight>750</MarginRight>" &
									"<MarginBottom>500</MarginBottom>" &
									"<Orientation>1</Orientation>" &
									"<PaperSize>9</PaperSize>" &
							"</Layout>" &
							"<Font>" &
									"<Name>Verdana</Name>" &
									"<Size>9</Size>" &
							"</Font>" &
							"<Groups>" &
									"<Group>" &
											"<Name>Year</Name>" &
											"<GroupBy>EventYear</GroupBy>" &
											"<Sort>1</Sort>" &
											"<KeepTogether>2</KeepTogether>" &
									"</Group>" &
									"<Group>" &
											"<Name>Month</Name>" &
											"<GroupBy>EventMonth</GroupBy>" &
											"<Sort>1</Sort>" &
											"<KeepTogether>2</KeepTogether>" &
									"</Group>" &
									"<Group>" &
											"<Name>Date</Name>" &
											"<GroupBy>EventDay</GroupBy>" &
											"<Sort>1</Sort>" &
											"<KeepTogether>2</KeepTogether>" &
									"</Group>" &
							"</Groups>" &
							"<Sections>" &
									"<Section>" &
											"<Name>Detail</Name>" &
											"<Type>0</Type>" &
											"<Height>1140</Height>" &
									"</Section>" &
									"<Section>" &
											"<Name>Header</Name>" &
											"<Type>1</Type>" &
											"<BackColor>11829830</BackColor>" &
									"</Section>" &
									"<Section>" &
											"<Name>Footer</Name>" &
											"<Type>2</Type>" &
											"<Height>600</Height>" &
									"</Section>" &
									"<Section>" &
											"<Name>PageHeader</Name>" &
											"<Type>3</Type>" &
											"<Height>1275</Height>" &
									"</Section>" &
									"<Section>" &
											"<Name>PageFooter</Name>" &
											"<Type>4</Type>" &
											"<Height>285</Height>" &
									"</Section>" &
									"<Section>" &
											"<Name>Year_Header</Name>" &
											"<Type>5</Type>" &
											"<Height>390</Height>" &
											"<BackColor>8421504</BackColor>" &
									"</Section>" &
									"<Section>" &
											"<Name>Year_Footer</Name>" &
											"<Type>6</Type>" &
											"<Visible>0</Visible>" &
									"</Section>" &
									"<Section>" &
											"<Name>Month_Header</Name>" &
											"<Type>7</Type>" &
											"<Height>390</Height>" &
											"<BackColor>13882323</BackColor>" &
									"</Section>" &
									"<Section>" &
											"<Name>Month_Footer</Name>" &
											"<Type>8</Type>" &
											"<Visible>0</Visible>" &
									"</Section>" &
									"<Section>" &
											"<Name>Date_Header</Name>" &
											"<Type>9</Type>" &
											"<Height>585</Height>" &
									"</Section>" &
									"<Section>" &
											"<Name>Date_Footer</Name>" &
											"<Type>10</Type>" &
											"<Visible>0</Visible>" &
									"</Section>" &
							"</Sections>")
		' Each field's Section value is the Type number of a section declared above: 0 Detail, 2
		' Footer, 3 PageHeader, 4 PageFooter, and 5, 7 and 9 the year, month and date group
		' headers.
		strSql.AppendLine("<Fields>")
		' The first detail column shows the contract id and shares left edge 0 and width 1200 with
		' the "Contract Id" caption.
		strSql.AppendLine("<Field>" &
									"<Name>Field1</Name>" &
									"<Section>0</Section>" &
									"<Text>ContractId</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Width>1200</Width>" &
									"<Height>285</Height>" &
									"<Align>2</Align>" &
									"<Font>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' The title heads the right-hand column at left 6405. OtherPartyName and summary stack
		' beneath it at tops 285 and 570, and CanGrow lets long text lengthen the row.
		strSql.AppendLine("<Field>" &
									"<Name>Field3</Name>" &
									"<Section>0</Section>" &
									"<Text>title</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>6405</Left>" &
									"<Width>4140</Width>" &
									"<Height>285</Height>" &
									"<Align>0</Align>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' The page header's top line is split in two: this literal fills the left 5265, and the
		' report name starts at 5265.
		strSql.AppendLine("<Field>" &
									"<Name>CompanyName</Name>" &
									"<Section>3</Section>" &
									"<Text>pririTra Limited</Text>" &
									"<Width>5265</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<BackColor>16777215</BackColor>" &
									"<BackStyle>1</BackStyle>" &
									"<ForeColor>8673024</ForeColor>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>11.25</Size>" &
									"</Font>" &
							"</Field>")
		' Because it is Calculated, the Text is evaluated as an expression for the report's name
		' rather than printed as written.
		strSql.AppendLine("<Field>" &
									"<Name>Field21</Name>" &
									"<Section>3</Section>" &
									"<Text>Report.ReportName</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>5265</Left>" &
									"<Width>5265</Width>" &
									"<Height>285</Height>" &
									"<Align>8</Align>" &
									"<BackColor>16777215</BackColor>" &
									"<BackStyle>1</BackStyle>" &
									"<ForeColor>8673024</ForeColor>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>12</Size>" &
									"</Font>" &
							"</Field>")
		' Full-width rule at top 420 under the title line, across the 10545 layout width.
		strSql.AppendLine("<Field>" &
									"<Name>Field20</Name>" &
									"<Section>3</Section>" &
									"<Top>420</Top>" &
									"<Width>10545</Width>" &
									"<BorderStyle>1</BorderStyle>" &
									"<LineWidth>50</LineWidth>" &
									"<BorderColor>8673024</BorderColor>" &
									"<LineSlant>1</LineSlant>" &
							"</Field>")
		' The three page-footer fields sit edge to edge: 0+3135, 3135+4560 and 7695+2850, ending
		' exactly at the layout width of 10545.
		strSql.AppendLine("<Field>" &
									"<Name>companyLink</Name>" &
									"<Section>4</Section>" &
									"<Text>pririTra Contract Manager</Text>" &
									"<Width>3135</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<BackColor>8673024</BackColor>" &
									"<BackStyle>1</BackStyle>" &
									"<ForeColor>16777215</ForeColor>" &
									"<MarginLeft>50</MarginLeft>" &
							"</Field>")
		' The &amp; entities become & once parsed, giving output such as "Page 2 of 5".
		strSql.AppendLine("<Field>" &
									"<Name>Field16</Name>" &
									"<Section>4</Section>" &
									"<Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>3135</Left>" &
									"<Width>4560</Width>" &
									"<Height>285</Height>" &
									"<Align>7</Align>" &
									"<BackColor>8673024</BackColor>" &
									"<BackStyle>1</BackStyle>" &
									"<ForeColor>16777215</ForeColor>" &
									"<MarginRight>50</MarginRight>" &
							"</Field>")
		' Now formatted as Short Date prints the day the report is rendered, not the window
		' bounds.
		strSql.AppendLine("<Field>" &
									"<Name>Field17</Name>" &
									"<Section>4</Section>" &
									"<Text>Now</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Format>Short Date</Format>" &
									"<Left>7695</Left>" &
									"<Width>2850</Width>" &
									"<Height>285</Height>" &
									"<Align>8</Align>" &
									"<BackColor>8673024</BackColor>" &
									"<BackStyle>1</BackStyle>" &
									"<ForeColor>16777215</ForeColor>" &
									"<MarginRight>50</MarginRight>" &
							"</Field>")
		' The year group header shows EventYear in bold at top 50.
		strSql.AppendLine("<Field>" &
									"<Name>Field5</Name>" &
									"<Section>5</Section>" &
							"</Field>" &
							"<Field>" &
									"<Name>Field7</Name>" &
									"<Section>5</Section>" &
									"<Text>EventYear</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Top>50</Top>" &
									"<Width>8790</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<MarginLeft>30</MarginLeft>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>9</Size>" &
									"</Font>" &
							"</Field>")
		' The month heading also prints the year, so the same month in two years of one window
		' stays distinguishable.
		strSql.AppendLine("<Field>" &
									"<Name>Field10</Name>" &
									"<Section>7</Section>" &
									"<Text>EventMonthName + "" "" + EventYear</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Top>50</Top>" &
									"<Width>8790</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<MarginLeft>30</MarginLeft>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>9</Size>" &
									"</Font>" &
							"</Field>")
		' Shared top for the four column captions, so they stay on one row; changing it moves all
		' four together.
		Dim intTop As Integer = 900
		strSql.AppendLine("<Field>" &
									"<Name>Field2</Name>" &
									"<Section>3</Section>" &
									"<Text>Contract Id</Text>" &
									"<Top>" & intTop.ToString & "</Top>" &
									"<Width>1200</Width>" &
									"<Height>420</Height>" &
									"<Align>5</Align>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' Caption left edges match the detail fields beneath them: 1275 for event and message,
		' 4410 for owner and 6405 for the contract column.
		strSql.AppendLine("<Field>" &
									"<Name>Field4</Name>" &
									"<Section>3</Section>" &
									"<Text>Event / Message</Text>" &
									"<Left>1275</Left>" &
									"<Top>" & intTop.ToString & "</Top>" &
									"<Width>3000</Width>" &
									"<Height>420</Height>" &
									"<Align>3</Align>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		strSql.AppendLine("<Field>" &
									"<Name>Field11</Name>" &
									"<Section>3</Section>" &
									"<Text>Event Owner</Text>" &
									"<Left>4410</Left>" &
									"<Top>" & intTop.ToString & "</Top>" &
									"<Width>1575</Width>" &
									"<Height>420</Height>" &
									"<Align>3</Align>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		strSql.AppendLine("<Field>" &
									"<Name>Field12</Name>" &
									"<Section>3</Section>" &
									"<Text>Contract Title / Other Party / Summary</Text>" &
									"<Left>6405</Left>" &
									"<Top>" & intTop.ToString & "</Top>" &
									"<Width>3990</Width>" &
									"<Height>420</Height>" &
									"<Align>3</Align>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' Second line of the contract column, one detail line height (285) below the title.
		strSql.AppendLine("<Field>" &
									"<Name>Field8</Name>" &
									"<Section>0</Section>" &
									"<Text>OtherPartyName</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>6405</Left>" &
									"<Top>285</Top>" &
									"<Width>4140</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' The event type sits on the first line and the message, in italics, on the second, both
		' at left 1275.
		strSql.AppendLine("<Field>" &
									"<Name>Field6</Name>" &
									"<Section>0</Section>" &
									"<Text>EventType</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>1275</Left>" &
									"<Width>3000</Width>" &
									"<Height>285</Height>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>" &
							"<Field>" &
									"<Name>fldEventMessage</Name>" &
									"<Section>0</Section>" &
									"<Text>EventMessage</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>1275</Left>" &
									"<Top>285</Top>" &
									"<Width>3000</Width>" &
									"<Height>285</Height>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Italic>-1</Italic>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>")
		' Adds the date group header (long-form EventDate with a thin rule at top 135), the owner
		' detail column and the italic summary. Also adds the ParameterInfo line whose {0} and {1}
		' GetParameterInfo replaces, the second header rule at 800, and the report footer text.
		strSql.AppendLine("<Field>" &
									"<Name>Field13</Name>" &
									"<Section>9</Section>" &
									"<Text>EventDate</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Format>Long Date</Format>" &
									"<Top>200</Top>" &
									"<Width>3555</Width>" &
									"<Height>285</Height>" &
									"<MarginLeft>30</MarginLeft>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>9</Size>" &
									"</Font>" &
							"</Field>" &
							"<Field>" &
									"<Name>Field14</Name>" &
									"<Section>9</Section>" &
									"<Top>135</Top>" &
									"<Width>10545</Width>" &
									"<BorderStyle>1</BorderStyle>" &
									"<LineWidth>25</LineWidth>" &
									"<LineSlant>1</LineSlant>" &
							"</Field>" &
							"<Field>" &
									"<Name>Field15</Name>" &
									"<Section>0</Section>" &
									"<Text>EventOwner</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>4410</Left>" &
									"<Width>1860</Width>" &
									"<Height>285</Height>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>" &
							"<Field>" &
									"<Name>fldSummary</Name>" &
									"<Section>0</Section>" &
									"<Text>summary</Text>" &
									"<Calculated>-1</Calculated>" &
									"<Left>6405</Left>" &
									"<Top>570</Top>" &
									"<Width>4140</Width>" &
									"<Height>285</Height>" &
									"<Align>6</Align>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Italic>-1</Italic>" &
											"<Name>Verdana</Name>" &
											"<Size>8.25</Size>" &
									"</Font>" &
							"</Field>" &
							"<Field>" &
									"<Name>ParameterInfo</Name>" &
									"<Section>3</Section>" &
									"<Text>Events dated {0} to {1}</Text>" &
									"<Top>460</Top>" &
									"<Width>10545</Width>" &
									"<Height>285</Height>" &
									"<Align>7</Align>" &
									"<CanGrow>-1</CanGrow>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>9</Size>" &
									"</Font>" &
							"</Field>" &
							"<Field>" &
									"<Name>Field22</Name>" &
									"<Section>3</Section>" &
									"<Top>800</Top>" &
									"<Width>10545</Width>" &
									"<BorderStyle>1</BorderStyle>" &
									"<LineWidth>50</LineWidth>" &
									"<BorderColor>8673024</BorderColor>" &
									"<LineSlant>1</LineSlant>" &
							"</Field>" &
							"<Field>" &
									"<Name>Field19</Name>" &
									"<Section>2</Section>" &
									"<Text>End of Report</Text>" &
									"<Top>50</Top>" &
									"<Width>1710</Width>" &
									"<Height>285</Height>" &
									"<Font>" &
											"<Bold>-1</Bold>" &
											"<Name>Verdana</Name>" &
											"<Size>9</Size>" &
									"</Font>" &
							"</Field>")
		strSql.AppendLine("</Fields>")
		strSql.AppendLine("</Report></Reports>")
		strXml = strSql.ToString

		Dim docReport As New System.Xml.XmlDocument
		' The closing tags must pair with the Reports, Report and Fields openings above; LoadXml
		' throws an XmlException if the assembled text is not well-formed.
		docReport.LoadXml(strXml)
		Return docReport
	End Function


#Region "Standard Report Component Overrides"

	Protected Overrides Function GetTemplateName() As String
		' Same text as the Name element in the generated definition.
		Return "Future Event Schedule"
	End Function

	Protected Overrides Function GetParameterInfo() As String
		' This reads the ParameterInfo field from the loaded report, so it depends on that field
		' name in the definition. With a 7-day window starting on day D, the header becomes
		' "Events dated D to D+6" in short date form.
		Dim strInfo As String = _report.Fields("ParameterInfo").Text
		strInfo = strInfo.Replace("{0}", _startDate.ToShortDateString)
		Return strInfo.Replace("{1}", _endDate.ToShortDateString)
	End Function

	Protected Overrides Sub OnReportLoaded()
		' This replaces the recordset defined by the RecordSource query with one built from the
		' contract search over the same window, so the rows shown come from the search.
		_report.DataSource.Recordset = New ContractReportRecordset(_scheduleSource, _startDate, _endDate)
	End Sub

#End Region

End Class
