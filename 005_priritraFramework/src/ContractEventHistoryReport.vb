' Builds a two-level report: a master section with one contract's header details, and a nested
' subreport that lists schedule events. Each constructor sets ContractId and fills ReportSource.
' One runs a ContractSearch filtered to a single id; the other wraps caller-supplied criteria in
' an XML-backed list. GetC1Doc supplies the layout XML holding both report definitions, and
' GetTemplateName selects the master by its Name. OnReportLoaded then points both the master and
' the subreport at recordsets built over the same ReportSource, so ReportSource has to be set
' before that hook reads it.
Imports C1.C1Report

Friend NotInheritable Class ContractEventHistoryReport
    Inherits ReportPageBase

    ''' <summary>
    ''' Single list that both recordsets in OnReportLoaded wrap. Either constructor assigns it, and
    ''' nothing else in the class changes it.
    ''' </summary>
    Protected ReportSource As EntityList
    ''' <summary>
    ''' Id of the contract being reported. The criteria constructor yields -1 when the criteria
    ''' carry no contract_id.
    ''' </summary>
    Protected ContractId As Integer

    ''' <summary>
    ''' Fetches the contract through a search rather than taking the data from the caller. The
    ''' search result becomes the shared ReportSource.
    ''' </summary>
    Public Sub New(ByVal selectedContractId As Integer, ByVal priorScreen As SessionContext)
        MyBase.New("Contract Event History", priorScreen)
        ContractId = selectedContractId

        ' The search is scoped to the current user by sec_user_id, read from the owner's options.
        ' It runs on the owner's current connection against the qualified "Contract" list.
        Dim historySource As ContractSearch = New ContractSearch(CInt(_owner.Options.GetRawValue("sec_user_id")), _owner.GetCurrentConnection(), EntityList.QualifyListName("Contract"))
        ' The id filter is applied before Load, so the loaded result is what ReportSource ends up
        ' holding.
        historySource.FilterContractId(ContractId)
        historySource.Load()

        ReportSource = historySource
    End Sub

    ''' <summary>
    ''' Builds the source from caller-supplied criteria instead of a search. The criteria node is
    ''' wrapped as an ObjectDefinition and added as an item of an XML-backed "cm_contract" list.
    ''' </summary>
    Public Sub New(ByVal criteria As DataNode, ByVal priorScreen As SessionContext)
        MyBase.New("Contract Event History", priorScreen)
        Dim listItem As ObjectDefinition = New ObjectDefinition(criteria)

        ' A missing contract_id is written back as -1 so that the CInt below always has a value.
        ' For example, criteria without contract_id give ContractId = -1, and the added item also
        ' carries contract_id -1.
        If Not (listItem.HasNamedValue("contract_id")) Then
            listItem.SetValue("contract_id", -1)
        End If

        ContractId = CInt(listItem.GetRawValue("contract_id"))

        ' The list's key namespace is taken from the item's own qualified contract_id name, so the
        ' list key and the added item agree.
        Dim recordSource As XmlListEntity = New XmlListEntity(_owner.GetCurrentConnection(), EntityList.QualifyListName("Contract"), "cm_contract")
        recordSource.SetListKeyNamespace(listItem.GetQualifiedName("contract_id"))
        ' Unlike the other constructor, no Load call follows here. The criteria item added here is
        ' the data the recordsets are built over.
        recordSource.AddItem(listItem)
        Me.ReportSource = recordSource
    End Sub

    ''' <summary>
    ''' Rebinds both reports to recordsets over ReportSource, replacing the SQL data sources
    ''' declared in the template XML. EventRecordset feeds the subreport's event rows, and
    ''' ContractRecordset feeds the master's contract fields.
    ''' </summary>
    Protected Overrides Sub OnReportLoaded()
        ' "PropertiesSubreport" must match the sub-report field's Name in GetC1Doc. Renaming
        ' it in one place breaks the lookup here.
        CType(_report.Fields("PropertiesSubreport").Subreport, C1Report).DataSource.Recordset = New EventRecordset(Me.ReportSource)
        ' Both recordsets wrap the same ReportSource, so the master and the subreport draw on one
        ' list.
        _report.DataSource.Recordset = New ContractRecordset(Me.ReportSource)
    End Sub

    ''' <summary>
    ''' Kept equal to the master report's Name in GetC1Doc. The XML also holds a second report,
    ''' "Contract History Detail".
    ''' </summary>
    Protected Overrides Function GetTemplateName() As String
        Return "Contract Event History"
    End Function

    ''' <summary>
    ''' Returns the layout as an XmlDocument holding two Report elements: the master "Contract Event
    ''' History" and the subreport "Contract History Detail". The master's PropertiesSubreport field
    ''' names the subreport in its Subreport element and supplies the link expression.
    ''' </summary>
    Protected Overrides Function GetC1Doc() As System.Xml.XmlDocument
        Dim reportDefinition As System.Xml.XmlDocument
        ' AppendLine ends each piece with a line break. Inside the RecordSource SQL these breaks
        ' separate the clauses, so dropping them would run keywords into the preceding text.
        Dim contractRptDefn As New System.Text.StringBuilder()

        ' Edits to this literal must keep VB's doubled quotes and XML escaping (&amp; for &), or
        ' LoadXml throws an XmlException.
        contractRptDefn.AppendLine("<?xml version=""1.0""?><Reports><!--Report *** Contract Event History ***--><Report version=""2.5.20061.194""><Name>Contract Event History</Name><ReportInfo><Author>Report Author</Author></ReportInfo><DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\i-Jalvotra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>PARAMETERS [CONTRACTID] INT;")
        ' ContractStatus and CompanyName are literal constants in the query, not columns. The
        ' other columns come from the joined contract, type, status, business unit, organisation
        ' and start-date schedule rows.
        contractRptDefn.AppendLine("SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName")
        contractRptDefn.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
        contractRptDefn.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")
        contractRptDefn.AppendLine("AND C.other_party_id = ORG.organisation_id")
        ' The start date is the schedule row whose source_ref equals the contract id, whose
        ' source_ns matches the contract id namespace string, and whose sched_type_id is 1.
        ' Because these are inner-join conditions, a contract without such a row returns no master
        ' row.
        contractRptDefn.AppendLine("AND C.contract_id = STARTDATE.source_ref")
        contractRptDefn.AppendLine("AND STARTDATE.source_ns = 'http://www.i-jalvotra.com/ns/data/cm_contract#contract_id'")
        contractRptDefn.AppendLine("AND STARTDATE.sched_type_id = 1")
        contractRptDefn.AppendLine("AND C.status_type_id = ST.status_type_id")
        contractRptDefn.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
        ' [CONTRACTID] is the parameter declared by the PARAMETERS clause at the start of this
        ' RecordSource.
        contractRptDefn.AppendLine("AND C.Contract_id = [CONTRACTID]")
        ' Closes the master SQL and holds the master layout, then opens the subreport's
        ' RecordSource. The PropertiesSubreport text is a calculated expression that builds the
        ' subreport filter from the current ContractId. For example, ContractId 42 evaluates to
        ' [ContractRef] = '42', which keeps only events whose ContractRef is 42. The page footer
        ' shows "Page n of m" through [Page] and [Pages], and the page header shows
        ' Report.ReportName.
        contractRptDefn.AppendLine("</RecordSource></DataSource><Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups /><Sections><Section><Name>Detail</Name><Type>0</Type><Height>4395</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Visible>0</Visible></Section><Section><Name>PageHeader</Name><Type>3</Type><Height>420</Height></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>285</Height></Section></Sections><Fields><Field><Name>Field1</Name><Section>0</Section><Text>Contract ID#</Text><Left>285</Left><Top>135</Top><Width>2700</Width><Height>420</Height><Align>7</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>18</Size></Font></Field><Field><Name>ContractId</Name><Section>0</Section><Text>ContractId</Text><Calculated>-1</Calculated><Left>3135</Left><Top>135</Top><Width>3855</Width><Height>420</Height><Align>7</Align><Font><Name>Verdana</Name><Size>18</Size></Font></Field><Field><Name>Field4</Name><Section>0</Section><Text>Title</Text><Left>135</Left><Top>1140</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Title</Name><Section>0</Section><Text>title</Text><Calculated>-1</Calculated><Left>2280</Left><Top>1140</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field15</Name><Section>0</Section><Text>Business Unit</Text><Left>135</Left><Top>1560</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>BusinessUnit</Name><Section>0</Section><Text>BusinessUnit</Text><Calculated>-1</Calculated><Left>2280</Left><Top>1560</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field12</Name><Section>0</Section><Text>Type</Text><Left>135</Left><Top>1980</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>ContractType</Name><Section>0</Section><Text>ContractType</Text><Calculated>-1</Calculated><Left>2280</Left><Top>1980</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field6</Name><Section>0</Section><Text>Other Party</Text><Left>135</Left><Top>2415</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>OtherPartyName</Name><Section>0</Section><Text>OtherPartyName</Text><Calculated>-1</Calculated><Left>2280</Left><Top>2415</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field10</Name><Section>0</Section><Text>Start Date</Text><Left>135</Left><Top>2835</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>StartDate</Name><Section>0</Section><Text>StartDate</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>2280</Left><Top>2835</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field18</Name><Section>0</Section><Text>Status</Text><Left>135</Left><Top>3270</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>ContractStatus</Name><Section>0</Section><Text>ContractStatus</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>2280</Left><Top>3270</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>PropertiesSubreport</Name><Section>0</Section><Text>""[ContractRef] = '"" &amp; [ContractId] &amp; ""'""</Text><Calculated>-1</Calculated><Top>3840</Top><Width>10545</Width><Height>525</Height><CanGrow>-1</CanGrow><Subreport>Contract History Detail</Subreport></Field><Field><Name>companyLink</Name><Section>4</Section><Text>i-Jalvotra Contract Manager</Text><Width>3135</Width><Height>285</Height><Align>6</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginLeft>50</MarginLeft></Field><Field><Name>Field17</Name><Section>4</Section><Text>Now</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>7695</Left><Width>2850</Width><Height>285</Height><Align>8</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field21</Name><Section>3</Section><Text>Report.ReportName</Text><Calculated>-1</Calculated><Left>5265</Left><Width>5265</Width><Height>285</Height><Align>8</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>CompanyName</Name><Section>3</Section><Text>i-Jalvotra Limited</Text><Width>5265</Width><Height>285</Height><Align>6</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>11.25</Size></Font></Field><Field><Name>Field20</Name><Section>0</Section><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>Field22</Name><Section>0</Section><Top>705</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>Field23</Name><Section>0</Section><Top>3705</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>30</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>Field16</Name><Section>4</Section><Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text><Calculated>-1</Calculated><Left>3135</Left><Width>4560</Width><Height>285</Height><Align>7</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field></Fields></Report><!--Report *** Contract History Detail ***--><Report version=""2.5.20061.194""><Name>Contract History Detail</Name><ReportInfo><Author>Report Author</Author></ReportInfo><DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\i-Jalvotra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>SELECT wf_schedule.source_ref AS ContractRef, event_id, event_date, actual_event_time, 'Schedule Type' AS sched_type,")
        ' reminder_info and sched_type are fixed literal strings, so every event row shows the
        ' same text in those columns.
        contractRptDefn.AppendLine("'This is the reminder info' AS reminder_info")
        ' No contract id appears in this SQL. Events are limited to one contract only by the
        ' ContractRef filter that the master's PropertiesSubreport expression supplies.
        contractRptDefn.AppendLine("FROM wf_sched_event, wf_schedule")
        contractRptDefn.AppendLine("WHERE wf_sched_event.sched_id = wf_Schedule.sched_id")
        contractRptDefn.AppendLine("AND wf_schedule.source_ns = 'http://www.i-jalvotra.com/ns/data/cm_contract#contract_id'")
        ' Orders by event_id descending, so the highest event id is listed first.
        contractRptDefn.AppendLine("ORDER BY event_id DESC")
        ' Holds the subreport layout. Header-section labels sit above detail fields that share
        ' their Left and Width values, forming aligned columns. The #########0 format prints
        ' event_id as a plain integer.
        contractRptDefn.AppendLine("</RecordSource></DataSource><Layout><Width>10560</Width><MarginLeft>750</MarginLeft><MarginTop>750</MarginTop><MarginRight>750</MarginRight><MarginBottom>750</MarginBottom><Orientation>1</Orientation></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups /><Sections><Section><Name>Detail</Name><Type>0</Type><Height>405</Height></Section><Section><Name>Header</Name><Type>1</Type><Height>420</Height><BackColor>8673024</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Visible>0</Visible></Section><Section><Name>PageHeader</Name><Type>3</Type></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>5</Height></Section></Sections><Fields><Field><Name>Field1</Name><Section>0</Section><Text>event_id</Text><Calculated>-1</Calculated><Format>#########0</Format><Top>20</Top><Width>1140</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field2</Name><Section>0</Section><Text>actual_event_time</Text><Calculated>-1</Calculated><Left>1275</Left><Top>20</Top><Width>1575</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field3</Name><Section>0</Section><Text>sched_type</Text><Calculated>-1</Calculated><Left>6975</Left><Top>20</Top><Width>2145</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field4</Name><Section>0</Section><Text>reminder_info</Text><Calculated>-1</Calculated><Left>2985</Left><Top>20</Top><Width>3855</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field5</Name><Section>0</Section><Text>event_date</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>9120</Left><Top>20</Top><Width>1425</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field6</Name><Section>1</Section><Text>Event ID</Text><Width>1140</Width><Height>285</Height><Align>8</Align><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field7</Name><Section>1</Section><Text>Date Processed</Text><Left>1275</Left><Width>1575</Width><Height>285</Height><Align>8</Align><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field8</Name><Section>1</Section><Text>Schedule Name</Text><Left>6975</Left><Width>2145</Width><Height>285</Height><Align>6</Align><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field9</Name><Section>1</Section><Text>Event Details</Text><Left>2985</Left><Width>1710</Width><Height>285</Height><Align>6</Align><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field10</Name><Section>1</Section><Text>Schedule Date</Text><Left>9120</Left><Width>1425</Width><Height>285</Height><Align>8</Align><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field></Fields></Report></Reports>")

        reportDefinition = New System.Xml.XmlDocument
        ' The whole string is parsed in one call, and no handler surrounds it, so a parse failure
        ' reaches the caller of GetC1Doc.
        reportDefinition.LoadXml(contractRptDefn.ToString())
        Return reportDefinition
    End Function

End Class
