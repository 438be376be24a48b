' Builds a contract detail report for one chosen custom text field or one chosen schedule type,
' depending on which constructor is used. The constructor records the kind, the item's integer id
' and its label. OnReportLoaded then gives the id to a new ContractRecordset as its matching
' filter, passing this report in as well, and installs that recordset on the report. GetC1Doc
' supplies the report definition as an XML document built from a fixed template, with the label
' substituted into the title and one column heading. Compare orders records by business unit, then
' contract type, then contract id.
Imports System.Xml
Imports System.Text
Imports System.Security


Partial Friend NotInheritable Class ContractDetailReport
    Inherits ReportPageBase
    Implements IComparer

#Region "Member variables"
    ''' <summary>
    ''' Set by the constructor to CustomField or NextEvent; OnReportLoaded uses it to choose which
    ''' recordset filter receives _contractId.
    ''' </summary>
    Private _reportKind As ReportKind
    ''' <summary>
    ''' Full report title: a custom field labelled Region gives "Contract Detail - Region", and a
    ''' schedule type labelled Renewal gives "Next Event - Renewal". GetTemplateName returns it, and
    ''' it is written, escaped, into the template's Name element.
    ''' </summary>
    Private _title As String
    ''' <summary>
    ''' The ContractSearch given to the constructor, passed on to the ContractRecordset built in
    ''' OnReportLoaded.
    ''' </summary>
    Protected _session As EntityList
    ''' <summary>
    ''' Holds the id of the chosen custom field or schedule type, read through FindIntValue, and
    ''' becomes the recordset filter value.
    ''' </summary>
    Protected _contractId As Integer
    ''' <summary>
    ''' Source tag of the chosen item, used in the title and substituted for the {CUSTOMFIELD}
    ''' placeholder in the template.
    ''' </summary>
    Protected _contractLabel As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Custom-field variant: the same formatted title goes to the base class and to _title, so the
    ''' base title and GetTemplateName agree.
    ''' </summary>
    Public Sub New(ByVal searchTable As ContractSearch, ByVal customFieldIn As UserDefinedTextField, ByVal cp As SessionContext)
        MyBase.New(String.Format("Contract Detail - {0}", customFieldIn.GetSourceTag()), cp)

        _session = searchTable
        _contractId = customFieldIn.FindIntValue().Value
        _contractLabel = customFieldIn.GetSourceTag()

        _title = String.Format("Contract Detail - {0}", _contractLabel)
        _reportKind = ReportKind.CustomField

    End Sub

    ''' <summary>
    ''' Schedule-type variant; it mirrors the custom-field constructor but uses the "Next Event - "
    ''' title and marks the kind NextEvent.
    ''' </summary>
    Public Sub New(ByVal searchTable As ContractSearch, ByVal scheduleTypeIn As ScheduleType, ByVal cp As SessionContext)
        MyBase.New(String.Format("Next Event - {0}", scheduleTypeIn.GetSourceTag()), cp)

        _session = searchTable
        _contractId = scheduleTypeIn.FindIntValue().Value
        _contractLabel = scheduleTypeIn.GetSourceTag()

        _title = String.Format("Next Event - {0}", _contractLabel)
        _reportKind = ReportKind.NextEvent

    End Sub
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Creates a new recordset each time the report loads. Exactly one filter field is set, so a
    ''' custom-field report leaves _scheduleId untouched and a next-event report leaves
    ''' _customTextFieldId untouched.
    ''' </summary>
    Protected Overrides Sub OnReportLoaded()
        Dim recordset As New ContractRecordset(_session, Me)

        If _reportKind = ReportKind.CustomField Then
            recordset._customTextFieldId = _contractId
        Else
            recordset._scheduleId = _contractId
        End If
        _report.DataSource.Recordset = recordset
    End Sub

    Protected Overrides Function GetTemplateName() As String
        Return _title
    End Function

    ''' <summary>
    ''' Assembles the whole report definition as one string (header, name, data source SQL, layout,
    ''' groups, sections and fields) and parses it. LoadXml throws XmlException on text that is not
    ''' well-formed, which is why both inserted labels pass through SecurityElement.Escape.
    ''' </summary>
    Protected Overrides Function GetC1Doc() As XmlDocument
        Dim doc As XmlDocument
        Dim sb As New StringBuilder()
        ' The header keeps the {CUSTOMFIELD} placeholder inside an XML comment; it is replaced at
        ' the end, together with the column heading.
        Dim header As String = "<?xml version=""1.0""?><Reports><!--Report *** Contract Detail - {CUSTOMFIELD} ***--><Report version=""2.0.20082.50031""><Name>"

        ' The template name is escaped where it is spliced in, so a label such as A&B becomes
        ' A&amp;B and the Name element stays well-formed.
        sb.AppendLine(String.Concat(header, SecurityElement.Escape(GetTemplateName()), "</Name><ReportInfo><Author>Alex Morgan</Author></ReportInfo><DataSource><ConnectionString>Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=cmdev12;Data Source=.</ConnectionString><RecordSource>SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName, 1 AS CustomFieldValue"))
        ' Each AppendLine ends its SQL fragment with a line break. That break is what separates
        ' CustomFieldValue from FROM, and each WHERE condition from the next; a plain Append would
        ' fuse the tokens.
        sb.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
        sb.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")
        sb.AppendLine("AND C.other_party_id = ORG.organisation_id")
        sb.AppendLine("AND C.contract_id = STARTDATE.source_ref")
        sb.AppendLine("AND STARTDATE.source_ns = 'http://www.priritra.com/ns/data/cm_contract#contract_id'")
        sb.AppendLine("AND STARTDATE.sched_type_id = 1")
        sb.AppendLine("AND C.status_type_id = ST.status_type_id")
        sb.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
        ' Layout, groups, sections and fields come from one literal. The doubled quotes in the
        ' page-number field yield the report expression "Page " & [Page] & " of " & [Pages], with
        ' & written as &amp; so the XML stays valid. The UserDefinedFieldTitle heading carries the
        ' second {CUSTOMFIELD} placeholder.
        sb.AppendLine("</RecordSource></DataSource><Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups><Group><Name>BusinessUnit</Name><GroupBy>BusinessUnit</GroupBy><Sort>1</Sort></Group><Group><Name>ContractType</Name><GroupBy>ContractType</GroupBy></Group><Group><Name>ContractType Second</Name><GroupBy>ContractType</GroupBy></Group></Groups><Sections><Section><Name>Detail</Name><Type>0</Type><Height>285</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Height>30</Height><Visible>0</Visible></Section><Section><Name>PageHeader</Name><Type>3</Type><Height>555</Height></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>285</Height></Section><Section><Name>BusinessUnit_Header</Name><Type>5</Type><Height>390</Height><BackColor>8421504</BackColor></Section><Section><Name>BusinessUnit_Footer</Name><Type>6</Type><Visible>0</Visible></Section><Section><Name>ContractType_Header</Name><Type>7</Type><Height>390</Height><BackColor>13882323</BackColor></Section><Section><Name>ContractType_Footer</Name><Type>8</Type><Visible>0</Visible></Section><Section><Name>ContractType Second_Header</Name><Type>9</Type><Height>535</Height></Section><Section><Name>ContractType Second_Footer</Name><Type>10</Type><Visible>0</Visible></Section></Sections><Fields><Field><Name>contractIdValue</Name><Section>0</Section><Text>ContractId</Text><Calculated>-1</Calculated><Width>1100</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>contractTitleValue</Name><Section>0</Section><Text>title</Text><Calculated>-1</Calculated><Left>1150</Left><Width>2600</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>CompanyName</Name><Section>3</Section><Text>pririTra Limited</Text><Width>4305</Width><Height>285</Height><Align>6</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><CanGrow>-1</CanGrow><Font><Bold>-1</Bold><Name>Verdana</Name><Size>11.25</Size></Font></Field><Field><Name>Field21</Name><Section>3</Section><Text>Report.ReportName</Text><Calculated>-1</Calculated><Left>4320</Left><Width>6210</Width><Height>285</Height><Align>8</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><CanGrow>-1</CanGrow><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field20</Name><Section>3</Section><Top>420</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>companyLink</Name><Section>4</Section><Text>pririTra Contract Manager</Text><Width>3135</Width><Height>285</Height><Align>6</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginLeft>50</MarginLeft></Field><Field><Name>Field16</Name><Section>4</Section><Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text><Calculated>-1</Calculated><Left>3135</Left><Width>4560</Width><Height>285</Height><Align>7</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field17</Name><Section>4</Section><Text>Now</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>7695</Left><Width>2850</Width><Height>285</Height><Align>8</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field5</Name><Section>5</Section></Field><Field><Name>Field7</Name><Section>5</Section><Text>BusinessUnit</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field6</Name><Section>5</Section><Text>Business Unit:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>Field10</Name><Section>7</Section><Text>ContractType</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field9</Name><Section>7</Section><Text>Contract Type:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>contractIdTitle</Name><Section>9</Section><Text>Contract #</Text><Top>10</Top><Width>1100</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>contractTitleTitle</Name><Section>9</Section><Text>Title</Text><Left>1150</Left><Top>10</Top><Width>2600</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>otherPartyNameValue</Name><Section>0</Section><Text>OtherPartyName</Text><Calculated>-1</Calculated><Left>3800</Left><Width>2600</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>otherPartyNameTitle</Name><Section>9</Section><Text>Other Party</Text><Left>3800</Left><Top>10</Top><Width>2600</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field15</Name><Section>9</Section><Text>Start Date</Text><Left>6450</Left><Top>10</Top><Width>1200</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field18</Name><Section>0</Section><Text>StartDate</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>6450</Left><Width>1200</Width><Height>285</Height><Align>2</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>UserDefinedFieldTitle</Name><Section>9</Section><Text>{CUSTOMFIELD}</Text><Left>7800</Left><Top>10</Top><Width>2600</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>detailValue</Name><Section>0</Section><Text>CustomTextValue</Text><Calculated>-1</Calculated><Left>7800</Left><Width>2600</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field></Fields></Report></Reports>")
        doc = New XmlDocument()
        ' Replace runs over the whole built text, so both placeholders (in the header comment and
        ' in the column heading) receive the escaped label.
        doc.LoadXml(sb.ToString().Replace("{CUSTOMFIELD}", SecurityElement.Escape(_contractLabel)))
        Return doc
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Orders records on three levels: business unit id, then contract type id, then contract id.
    ''' It returns 0 when either argument is not a DataFieldBase, so such items compare equal to
    ''' anything.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim rv As Integer = 0
        Dim tcA As DataNode, tcB As DataNode

        ' And evaluates both TypeOf tests, and both must pass before either record is read.
        If TypeOf a Is DataFieldBase And TypeOf b Is DataFieldBase Then

            tcA = CType(a, DataFieldBase).GetRecord()
            tcB = CType(b, DataFieldBase).GetRecord()

            ' Compare by sort levels

            Dim sBusUnitIdA As String = tcA.GetDecodedString("bus_unit_id")
            Dim sBusUnitIdB As String = tcB.GetDecodedString("bus_unit_id")
            ' Business unit ids are compared as strings, so "10" sorts before "9". Only an exact
            ' tie falls through to the contract type level.
            If sBusUnitIdA < sBusUnitIdB Then
                rv = -1
            ElseIf sBusUnitIdA > sBusUnitIdB Then
                rv = 1
            Else
                ' Second level, reached only when the business units tie; these ids are also
                ' compared as strings.
                Dim sContractTypeIdA As String = tcA.GetDecodedString("contract_type_id")
                Dim sContractTypeIdB As String = tcB.GetDecodedString("contract_type_id")
                If sContractTypeIdA < sContractTypeIdB Then
                    rv = -1
                ElseIf sContractTypeIdA > sContractTypeIdB Then
                    rv = 1
                Else
                    ' Last level compares contract_id numerically. CType converts the raw value to
                    ' Integer, and a Nothing value becomes 0.
                    Dim iContractIdA As Integer = CType(tcA.GetRawValue("contract_id"), Integer)
                    Dim iContractIdB As Integer = CType(tcB.GetRawValue("contract_id"), Integer)
                    If (iContractIdA < iContractIdB) Then
                        rv = -1
                    ElseIf (iContractIdA > iContractIdB) Then
                        rv = 1
                    End If
                End If
            End If

        End If

        ' rv is still 0 when all three keys match.
        Return rv

    End Function
#End Region

End Class
