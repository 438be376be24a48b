Imports System.Text
Imports System.Xml

#If Not PocketPC Then
''' <summary>
''' Report entity displaying contracts with a custom numeric field as a sum grouped by business unit and contract type
''' </summary>
Friend NotInheritable Class ContractTotalsComparer
	Inherits ReportPageBase
	Implements IComparer

	''' <summary>
	''' Requires the custom field identifying the relevant contracts
	''' </summary>
	''' <param name="search">The contracts to report on</param>
	''' <param name="customfield">The custom field with which to identify all relevant contracts</param>
	Public Sub New(ByVal search As ContractSearch, ByVal customfield As UserDefinedTextField, ByVal context As SessionContext)
		' The base title is built from GetSourceTag in the same way as m_title below, so both
		' match as long as GetSourceTag returns the same text on each call.
		MyBase.New(String.Format("Contract Totals - {0}", customfield.GetSourceTag()), context)

		' The search is kept in the EntityList field and is read only in OnReportLoaded, where it
		' feeds the recordset. It must therefore be set here, before the report is loaded.
		ReportSource = search
		' The custom field must hold an integer value. That value becomes the recordset's custom
		' numeric field id in OnReportLoaded.
		ContractTypeId = customfield.FindIntValue().Value
		' TypeTitle feeds two places: the report title and the {CUSTOMFIELD} placeholder in
		' GetC1Doc. For example, a source tag of "Value" gives the title "Contract Totals - Value"
		' and the column heading "Value" above the detail values.
		TypeTitle = customfield.GetSourceTag()
		m_title = String.Format("Contract Totals - {0}", TypeTitle)
		' Used as the Format of the detail value and all three totals.
		NumericFormat = customfield.GetText("display_format")
	End Sub

	''' <summary>
	''' The steps run in this order: build a recordset over the search, copy the custom field's
	''' integer onto it, and only then give it to the report's data source. The template's fields
	''' bind to column names such as ContractId, title, BusinessUnit, ContractType and
	''' CustomNumericValue.
	''' </summary>
	Protected Overrides Sub OnReportLoaded()
		Dim values As ContractRecordset
		' Me is passed with the search; this class is also the IComparer for these records.
		values = New ContractRecordset(ReportSource, Me)

		' Set before the recordset is handed to the report.
		values._customNumericFieldId = ContractTypeId
		' Assigning last means the report never sees a recordset whose custom numeric field id is
		' still unset.
		_report.DataSource.Recordset = values
	End Sub

	''' <summary>
	''' The return value is the display title, not a file name. GetC1Doc escapes it into the
	''' definition's Name element.
	''' </summary>
	Protected Overrides Function GetTemplateName() As String
		' The title is also written as the report Name, which the page header shows through
		' Report.ReportName.
		Return m_title
	End Function

	''' <summary>
	''' Builds the whole report definition as text, swaps in the two placeholders, then parses the
	''' result. LoadXml throws an XmlException if the final text is not well-formed. Each call
	''' returns a new document.
	''' </summary>
	Protected Overrides Function GetC1Doc() As XmlDocument

		' AppendLine puts a line break after each piece. This keeps the SQL clauses of the
		' RecordSource from running together, for example the column list and FROM.
		Dim template As New StringBuilder

		' Section numbers are positional: 0 detail, 1 header, 2 footer, 3 page header, 4 page
		' footer, then a header and footer for each group in order (5 and 6 for BusinessUnit, 7
		' and 8 for ContractType, 9 and 10 for ContractType Second). Each Field's Section refers
		' to these numbers.
		template.AppendLine("<?xml version=""1.0""?><Reports><!--Report *** Contract Totals - {CUSTOMFIELD} ***--><Report version=""2.0.20082.50031""><Name>" & System.Security.SecurityElement.Escape(GetTemplateName()) & "</Name><ReportInfo><Author>Alex Writer</Author></ReportInfo><DataSource><ConnectionString>Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=cmdev12;Data Source=.</ConnectionString><RecordSource>SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName, 1 AS CustomNumericValue")
		' The six tables are joined by the WHERE conditions that follow, so these are inner joins.
		' A contract lacking a matching type, other party, start schedule row, status or business
		' unit does not appear in the query's rows.
		template.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
		template.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")
		template.AppendLine("AND C.other_party_id = ORG.organisation_id")
		template.AppendLine("AND C.contract_id = STARTDATE.source_ref")
		template.AppendLine("AND STARTDATE.source_ns = 'http://www.i-jalvotra.com/ns/data/cm_contract#contract_id'")
		template.AppendLine("AND STARTDATE.sched_type_id = 1")
		template.AppendLine("AND C.status_type_id = ST.status_type_id")
		template.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
		' The BusinessUnit group has a Sort setting and the two ContractType groups do not. The
		' second ContractType group repeats the first on the same column. Its header (section 9)
		' holds the column headings, so the headings are printed again under each contract type,
		' and its footer is hidden. Three fields hold =Sum(CustomNumericValue): one in the type
		' footer (8), one in the unit footer (6) and one in the report footer (2). Each sums over
		' its own scope. For example, a unit with type X values 5 and 7 and type Y value 3 shows
		' 12 and 3, then 15.
		template.AppendLine("</RecordSource></DataSource><Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups><Group><Name>BusinessUnit</Name><GroupBy>BusinessUnit</GroupBy><Sort>1</Sort></Group><Group><Name>ContractType</Name><GroupBy>ContractType</GroupBy></Group><Group><Name>ContractType Second</Name><GroupBy>ContractType</GroupBy></Group></Groups><Sections><Section><Name>Detail</Name><Type>0</Type><Height>285</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Height>390</Height></Section><Section><Name>PageHeader</Name><Type>3</Type><Height>555</Height></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>285</Height></Section><Section><Name>BusinessUnit_Header</Name><Type>5</Type><Height>390</Height><BackColor>8421504</BackColor></Section><Section><Name>BusinessUnit_Footer</Name><Type>6</Type><Height>600</Height></Section><Section><Name>ContractType_Header</Name><Type>7</Type><Height>390</Height><BackColor>13882323</BackColor></Section><Section><Name>ContractType_Footer</Name><Type>8</Type><Height>525</Height></Section><Section><Name>ContractType Second_Header</Name><Type>9</Type><Height>535</Height></Section><Section><Name>ContractType Second_Footer</Name><Type>10</Type><Visible>0</Visible></Section></Sections><Fields><Field><Name>contractIdValue</Name><Section>0</Section><Text>ContractId</Text><Calculated>-1</Calculated><Width>1100</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>contractTitleValue</Name><Section>0</Section><Text>title</Text><Calculated>-1</Calculated><Left>1150</Left><Width>2600</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>CompanyName</Name><Section>3</Section><Text>i-Jalvotra Limited</Text><Width>5265</Width><Height>285</Height><Align>6</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>11.25</Size></Font></Field><Field><Name>Field21</Name><Section>3</Section><Text>Report.ReportName</Text><Calculated>-1</Calculated><Left>5265</Left><Width>5265</Width><Height>285</Height><Align>8</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field20</Name><Section>3</Section><Top>420</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>companyLink</Name><Section>4</Section><Text>i-Jalvotra Contract Manager</Text><Width>3135</Width><Height>285</Height><Align>6</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginLeft>50</MarginLeft></Field><Field><Name>Field16</Name><Section>4</Section><Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text><Calculated>-1</Calculated><Left>3135</Left><Width>4560</Width><Height>285</Height><Align>7</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field17</Name><Section>4</Section><Text>Now</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>7695</Left><Width>2850</Width><Height>285</Height><Align>8</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field5</Name><Section>5</Section></Field><Field><Name>Field7</Name><Section>5</Section><Text>BusinessUnit</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field6</Name><Section>5</Section><Text>Business Unit:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>Field10</Name><Section>7</Section><Text>ContractType</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field9</Name><Section>7</Section><Text>Contract Type:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>contractIdTitle</Name><Section>9</Section><Text>Contract #</Text><Top>10</Top><Width>1100</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>contractTitleTitle</Name><Section>9</Section><Text>Title</Text><Left>1150</Left><Top>10</Top><Width>2600</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>otherPartyNameValue</Name><Section>0</Section><Text>OtherPartyName</Text><Calculated>-1</Calculated><Left>3800</Left><Width>2600</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>otherPartyNameTitle</Name><Section>9</Section><Text>Other Party</Text><Left>3800</Left><Top>10</Top><Width>2600</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field15</Name><Section>9</Section><Text>Start Date</Text><Left>6450</Left><Top>10</Top><Width>1200</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field18</Name><Section>0</Section><Text>StartDate</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>6450</Left><Width>1200</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>UserDefinedFieldTitle</Name><Section>9</Section><Text>{CUSTOMFIELD}</Text><Left>7800</Left><Top>10</Top><Width>2000</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>detailValue</Name><Section>0</Section><Text>CustomNumericValue</Text><Calculated>-1</Calculated><Left>7800</Left><Width>2000</Width><Height>285</Height><Align>2</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font><Format>{NUMERICFORMAT}</Format></Field><Field><Name>groupSumByType</Name><Section>8</Section><Text>=Sum(CustomNumericValue)</Text><Format>{NUMERICFORMAT}</Format><Calculated>-1</Calculated><Left>7800</Left><Top>135</Top><Width>2000</Width><Height>285</Height><Align>8</Align><BackColor>13882323</BackColor><BackStyle>1</BackStyle><MarginRight>30</MarginRight><Font><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field22</Name><Section>8</Section><Text>""Total for contracts with type "" + ContractType + "":""</Text><Calculated>-1</Calculated><Left>1650</Left><Top>135</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>13882323</BackColor><BackStyle>1</BackStyle><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field19</Name><Section>6</Section><Text>""Total for contracts in business unit "" + BusinessUnit + "":""</Text><Calculated>-1</Calculated><Left>1650</Left><Top>135</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>8421504</BackColor><BackStyle>1</BackStyle><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>groupSumByBusinessUnit</Name><Section>6</Section><Text>=Sum(CustomNumericValue)</Text><Format>{NUMERICFORMAT}</Format><Calculated>-1</Calculated><Left>7800</Left><Top>135</Top><Width>2000</Width><Height>285</Height><Align>8</Align><BackColor>8421504</BackColor><BackStyle>1</BackStyle><MarginRight>30</MarginRight><Font><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field24</Name><Section>2</Section><Text>""Total for all contracts:""</Text><Calculated>-1</Calculated><Left>1650</Left><Top>60</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>0</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>totalSum</Name><Section>2</Section><Text>=Sum(CustomNumericValue)</Text><Format>{NUMERICFORMAT}</Format><Calculated>-1</Calculated><Left>7800</Left><Top>60</Top><Width>2000</Width><Height>285</Height><Align>8</Align><BackColor>0</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>30</MarginRight><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field></Fields></Report></Reports>")
		' Replace changes every occurrence in the text, including the XML comment on the first
		' line. {NUMERICFORMAT} appears four times: the detail value and the three sums. Escape
		' turns characters such as & and < into entities, so a tag "A&B" is written as A&amp;B and
		' read back as A&B.
		Dim report As New XmlDocument
		' TypeTitle and NumericFormat are escaped as XML text before they are spliced in.
		report.LoadXml(template.ToString().Replace("{CUSTOMFIELD}", System.Security.SecurityElement.Escape(TypeTitle)).Replace("{NUMERICFORMAT}", System.Security.SecurityElement.Escape(NumericFormat)))

		' The caller gets the parsed document, with both placeholders already filled in.
		Return report
	End Function

	''' <summary>
	''' Orders records by business unit, then contract type, then contract id, matching the report's
	''' group order. If either argument is not a DataFieldBase, the result is 0 (equal).
	''' </summary>
	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
		' The result starts at 0. It stays 0 when either argument fails the type test, and also
		' when all three keys tie.
		Dim compareResult As Integer = 0
		' And evaluates both TypeOf tests, unlike AndAlso. Neither test has side effects, so the
		' outcome is the same.
		If TypeOf x Is DataFieldBase And TypeOf y Is DataFieldBase Then
			' The keys come from the record behind each field, not from the field object itself.
			Dim recordA As DataNode = DirectCast(x, DataFieldBase).GetRecord()
			Dim recordB As DataNode = DirectCast(y, DataFieldBase).GetRecord()

			' Sort by business unit name.
			Dim unitA As String = recordA.GetDecodedString("bus_unit_id")
			' Units and types are compared as decoded text, while contract ids are compared as
			' numbers further down.
			Dim unitB As String = recordB.GetDecodedString("bus_unit_id")
			' The VB string operators treat Nothing as an empty string, so records with no unit
			' sort first. Ordering follows the project's Option Compare setting.
			If unitA < unitB Then
				' Once the units differ, the contract types are never read. For example, (Sales,
				' Lease) against (Admin, Service) returns 1 because "Admin" sorts before "Sales".
				compareResult = -1
			ElseIf unitA > unitB Then
				compareResult = 1
			Else
				' The contract type is consulted only for records in the same unit. This mirrors
				' how the type groups nest inside the unit groups.
				Dim typeA As String = recordA.GetDecodedString("contract_type_id")
				Dim typeB As String = recordB.GetDecodedString("contract_type_id")
				If typeA < typeB Then
					compareResult = -1
				ElseIf typeA > typeB Then
					compareResult = 1
				Else
					' Ties on unit and type are broken by contract id. CInt throws if contract_id
					' is DBNull or not numeric.
					Dim aid As Integer = CInt(recordA.GetRawValue("contract_id"))
					' Because the ids are compared as Integer, 9 sorts before 10. As text, "10"
					' would come first.
					Dim bid As Integer = CInt(recordB.GetRawValue("contract_id"))
					' Only -1, 0 or 1 is ever returned, never the size of the difference.
					If aid < bid Then
						compareResult = -1
					ElseIf aid > bid Then
						compareResult = 1
					End If
				End If
			End If
		End If
		' Records with equal unit, type and contract id come back as equal. That can happen when
		' the same contract appears in more than one record.
		Return compareResult
	End Function

	''' <summary>
	''' Set only in the constructor and read by GetTemplateName. GetC1Doc reaches it through
	''' GetTemplateName when filling the Name element.
	''' </summary>
	Private m_title As String
	''' <summary>
	''' The search that OnReportLoaded passes into the ContractRecordset constructor.
	''' </summary>
	Protected ReportSource As EntityList
	''' <summary>
	''' Despite its name, this holds the custom field's integer value. OnReportLoaded copies it into
	''' the recordset's _customNumericFieldId.
	''' </summary>
	Protected ContractTypeId As Integer
	''' <summary>
	''' The custom field's source tag. It is used for the title and, after XML escaping, for the
	''' {CUSTOMFIELD} placeholder.
	''' </summary>
	Protected TypeTitle As String
	''' <summary>
	''' The custom field's "display_format" text. After XML escaping it becomes the Format of the
	''' detail value and of each sum field.
	''' </summary>
	Protected NumericFormat As String
End Class
#End If
