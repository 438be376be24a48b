' Holds three pieces: a contract listing report that supplies its own layout document and sort
' order, a resolver that picks a number or display formatter for each data node, and a record type
' for the event type table. The report keeps the search it is given and wraps it in a
' ContractRecordset once the base signals that the report has loaded. GetC1Doc supplies the layout
' as an XmlDocument. Compare orders rows by business unit, then contract type, then contract id,
' which mirrors the business unit and contract type grouping in the layout.
Imports System.Text

'****************************************************
'
' important Note:  run the c1mk tool after any changes here, else server won't find them.
'
'****************************************************

#Region "Contract Listing"

''' <summary>
''' Contract report that also acts as an IComparer; its ordering follows the same business unit and
''' contract type keys as the layout's groups.
''' </summary>
Friend NotInheritable Class ContractListingReport
    Inherits ReportPageBase
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Held from construction until OnReportLoaded, where it becomes the report's recordset. It is
    ''' typed as EntityList, although the constructor accepts only a ContractSearch.
    ''' </summary>
    Protected _recordSource As EntityList

    ''' <summary>
    ''' The title passed to the base matches the value returned by GetTemplateName and the Name
    ''' element inside GetC1Doc.
    ''' </summary>
    Sub New(ByVal rs As ContractSearch, ByVal contract_iReport As SessionContext)
        MyBase.New("Contract Listing", contract_iReport)
        _recordSource = rs
    End Sub

    Protected Overrides Sub OnReportLoaded()
        ' Builds a ContractRecordset over the stored search, passing this report along, and
        ' assigns it as the report data source's recordset.
        _report.DataSource.Recordset = New ContractRecordset(_recordSource, Me)
    End Sub

    Protected Overrides Function GetTemplateName() As String
        Return "Contract Listing"
    End Function


    ''' <summary>
    ''' Builds the whole report definition as one XML string and then parses it. Any edit must keep
    ''' the markup well formed, because LoadXml throws an XmlException on malformed input. Doubled
    ''' quotes in the VB literals become single quote characters in the XML.
    ''' </summary>
    Protected Overrides Function GetC1Doc() As System.Xml.XmlDocument
        Dim sb As New System.Text.StringBuilder
        ' Each AppendLine adds a line break, and that break is what separates the SQL clauses.
        ' Appending without it would run words such as CompanyName and FROM together.
        sb.AppendLine("<?xml version=""1.0""?><Reports><!--Report *** Contract Listing ***--><Report version=""2.5.20061.194""><Name>Contract Listing</Name><ReportInfo><Author>Alex Sample</Author></ReportInfo><DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName")
        sb.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
        sb.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")
        sb.AppendLine("AND C.other_party_id = ORG.organisation_id")
        sb.AppendLine("AND C.contract_id = STARTDATE.source_ref")
        sb.AppendLine("AND STARTDATE.source_ns = 'http://www.priritra.com/ns/data/cm_contract#contract_id'")
        ' Only schedule rows with this type id are joined. Under these inner joins, a contract
        ' with no such row drops out of the report, and a contract with several such rows appears
        ' once per row.
        sb.AppendLine("AND STARTDATE.sched_type_id = 1")
        sb.AppendLine("AND C.status_type_id = ST.status_type_id")
        sb.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
        ' Three groups are declared, and the last one repeats ContractType. Each group gets a
        ' header and a footer section whose Type follows the group's position: 5 and 6 for
        ' business unit, 7 and 8 for contract type, and 9 and 10 for the second contract type
        ' group, whose footer is hidden. Only the first group has a Sort element.
        sb.AppendLine("</RecordSource></DataSource><Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups><Group><Name>BusinessUnit</Name><GroupBy>BusinessUnit</GroupBy><Sort>1</Sort></Group><Group><Name>ContractType</Name><GroupBy>ContractType</GroupBy></Group><Group><Name>ContractType Second</Name><GroupBy>ContractType</GroupBy></Group></Groups><Sections><Section><Name>Detail</Name><Type>0</Type><Height>285</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Height>390</Height></Section><Section><Name>PageHeader</Name><Type>3</Type><Height>555</Height></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>285</Height></Section><Section><Name>BusinessUnit_Header</Name><Type>5</Type><Height>390</Height><BackColor>8421504</BackColor></Section><Section><Name>BusinessUnit_Footer</Name><Type>6</Type><Height>600</Height></Section><Section><Name>ContractType_Header</Name><Type>7</Type><Height>390</Height><BackColor>13882323</BackColor></Section><Section><Name>ContractType_Footer</Name><Type>8</Type><Height>525</Height></Section><Section><Name>ContractType Second_Header</Name><Type>9</Type><Height>535</Height></Section><Section><Name>ContractType Second_Footer</Name><Type>10</Type><Visible>0</Visible></Section></Sections>")
        sb.AppendLine("<Fields>")
        ' Each field's Section value is the Type of the section that holds it. Section 0 holds
        ' detail rows, 3 the page header, 4 the page footer, and 9 the column headings repeated
        ' under every contract type. Sections 8, 6 and 2 hold the Count(*) totals per contract
        ' type, per business unit and for the whole report. Headings in section 9 share Left
        ' offsets with the detail fields in section 0 (1300, 4300, 7300, 9345), so moving a column
        ' means changing both. In calculated Text, &amp; is the escaped concatenation operator.
        sb.AppendLine("<Field><Name>Field1</Name><Section>0</Section><Text>ContractId</Text><Calculated>-1</Calculated><Width>1200</Width><Height>285</Height><Align>8</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field3</Name><Section>0</Section><Text>title</Text><Calculated>-1</Calculated><Left>1300</Left><Width>2990</Width><Height>285</Height><Align>6</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>CompanyName</Name><Section>3</Section><Text>pririTra Limited</Text><Width>5265</Width><Height>285</Height><Align>6</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>11.25</Size></Font></Field><Field><Name>Field21</Name><Section>3</Section><Text>Report.ReportName</Text><Calculated>-1</Calculated><Left>5265</Left><Width>5265</Width><Height>285</Height><Align>8</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field><Field><Name>Field20</Name><Section>3</Section><Top>420</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field><Field><Name>companyLink</Name><Section>4</Section><Text>pririTra Contract Manager</Text><Width>3135</Width><Height>285</Height><Align>6</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginLeft>50</MarginLeft></Field><Field><Name>Field16</Name><Section>4</Section><Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text><Calculated>-1</Calculated><Left>3135</Left><Width>4560</Width><Height>285</Height><Align>7</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field17</Name><Section>4</Section><Text>Now</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>7695</Left><Width>2850</Width><Height>285</Height><Align>8</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field><Field><Name>Field5</Name><Section>5</Section></Field><Field><Name>Field7</Name><Section>5</Section><Text>BusinessUnit</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field6</Name><Section>5</Section><Text>Business Unit:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>Field10</Name><Section>7</Section><Text>ContractType</Text><Calculated>-1</Calculated><Left>1605</Left><Top>45</Top><Width>8790</Width><Height>285</Height><Align>6</Align></Field><Field><Name>Field9</Name><Section>7</Section><Text>Contract Type:</Text><Top>50</Top><Width>1600</Width><Height>285</Height><Align>6</Align><MarginLeft>30</MarginLeft><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>Field2</Name><Section>9</Section><Text>Contract Id</Text><Top>50</Top><Width>1200</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field4</Name><Section>9</Section><Text>Title</Text><Left>1300</Left><Top>50</Top><Width>2985</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field8</Name><Section>0</Section><Text>OtherPartyName</Text><Calculated>-1</Calculated><Left>4300</Left><Width>2990</Width><Height>285</Height><Align>6</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field12</Name><Section>9</Section><Text>Other Party</Text><Left>4300</Left><Top>50</Top><Width>2985</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field13</Name><Section>0</Section><Text>ContractStatus</Text><Calculated>-1</Calculated><Left>7300</Left><Width>1990</Width><Height>285</Height><Align>6</Align><CanGrow>-1</CanGrow><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field14</Name><Section>9</Section><Text>Status</Text><Left>7300</Left><Top>50</Top><Width>1995</Width><Height>420</Height><Align>3</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field15</Name><Section>9</Section><Text>Start Date</Text><Left>9345</Left><Top>50</Top><Width>1200</Width><Height>420</Height><Align>5</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field18</Name><Section>0</Section><Text>StartDate</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>9345</Left><Width>1200</Width><Height>285</Height><Align>8</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field><Field><Name>Field11</Name><Section>8</Section><Text>=Count(*)</Text><Calculated>-1</Calculated><Left>9540</Left><Top>150</Top><Width>1005</Width><Height>285</Height><Align>8</Align><BackColor>13882323</BackColor><BackStyle>1</BackStyle><MarginRight>30</MarginRight><Font><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field22</Name><Section>8</Section><Text>""Number of contracts with type "" + ContractType + "":""</Text><Calculated>-1</Calculated><Left>3555</Left><Top>150</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>13882323</BackColor><BackStyle>1</BackStyle><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field19</Name><Section>6</Section><Text>""Number of contracts in "" + BusinessUnit + "":""</Text><Calculated>-1</Calculated><Left>3555</Left><Top>150</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>8421504</BackColor><BackStyle>1</BackStyle><Font><Bold>-1</Bold><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field23</Name><Section>6</Section><Text>=Count(*)</Text><Calculated>-1</Calculated><Left>9540</Left><Top>150</Top><Width>1005</Width><Height>285</Height><Align>8</Align><BackColor>8421504</BackColor><BackStyle>1</BackStyle><MarginRight>30</MarginRight><Font><Name>Verdana</Name><Size>8</Size></Font></Field><Field><Name>Field24</Name><Section>2</Section><Text>""Total number of contracts:""</Text><Calculated>-1</Calculated><Left>3555</Left><Top>50</Top><Width>6000</Width><Height>285</Height><Align>8</Align><BackColor>0</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>Field25</Name><Section>2</Section><Text>=Count(*)</Text><Calculated>-1</Calculated><Left>9540</Left><Top>50</Top><Width>1005</Width><Height>285</Height><Align>8</Align><BackColor>0</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>30</MarginRight><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field>")
        sb.AppendLine("</Fields></Report></Reports>")
        Dim xml As New Xml.XmlDocument
        xml.LoadXml(sb.ToString)
        Return xml
    End Function

    ''' <summary>
    ''' Orders two rows by business unit, then contract type, then contract id. If either argument
    ''' is not a DataFieldBase, the result stays 0, so such pairs compare as equal. Both TypeOf
    ''' tests always run because And does not short-circuit.
    ''' </summary>
    Public Function Compare(ByVal objX As Object, ByVal objY As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim i As Integer = 0
        If TypeOf objX Is DataFieldBase And TypeOf objY Is DataFieldBase Then
            Dim row1 As DataNode = CType(objX, DataFieldBase).GetRecord()
            Dim row2 As DataNode = CType(objY, DataFieldBase).GetRecord()
            Dim cBU1 As String = row1.GetDecodedString("bus_unit_id")
            Dim cBU2 As String = row2.GetDecodedString("bus_unit_id")
            ' The string keys are compared with VB's < and >, which follow the Option Compare
            ' setting in effect. Under a binary comparison, digit strings sort as text: "10" comes
            ' before "9", because the first characters '1' and '9' are compared first.
            If cBU1 < cBU2 Then
                i = -1
            ElseIf cBU1 > cBU2 Then
                i = 1
            Else
                Dim cCT1 As String = row1.GetDecodedString("contract_type_id")
                Dim cCT2 As String = row2.GetDecodedString("contract_type_id")
                If cCT1 < cCT2 Then
                    i = -1
                ElseIf cCT1 > cCT2 Then
                    i = 1
                Else
                    ' contract_id is converted with CInt only when both string keys tie, and CInt
                    ' throws for a value that cannot convert. The integer comparison puts 7 before
                    ' 12, unlike the string keys.
                    Dim IContract_id1 As Integer = CInt(row1.GetRawValue("contract_id"))
                    Dim IContract_id2 As Integer = CInt(row2.GetRawValue("contract_id"))
                    If IContract_id1 < IContract_id2 Then
                        i = -1
                    ElseIf IContract_id1 > IContract_id2 Then
                        i = 1
                    End If
                End If
            End If
        End If
        Return i
    End Function

End Class

#End Region



Friend NotInheritable Class FormatSelector
    Inherits ValueResolver

    Public Sub New(ByVal strNull As String)
        MyBase.New(strNull)
    End Sub

    ''' <summary>
    ''' Chooses a resolver from the node's own data. A display_format value wins. Otherwise the
    ''' numeric formatter is used only when significant_figures and decimal_places are both present,
    ''' and the display name formatter covers every other case. For example, significant_figures 4
    ''' with decimal_places null falls through to DisplayNameFormatter. A new resolver is built on
    ''' every call.
    ''' </summary>
    Public Function CreateFormatter(ByVal c As DataNode) As ValueResolver
        Dim fp As ValueResolver

        If c.HasNamedValue("display_format") Then
            ' The format value is not read here; the ReferenceTextField receives this resolver's
            ' Label and the qualified name of display_format.
            fp = New ReferenceTextField(Label, c.GetQualifiedName("display_format"))
        Else
            Dim nSigFig As Nullable(Of Decimal) = c.GetNullableDecimal("significant_figures")
            Dim nDP As Nullable(Of Decimal) = c.GetNullableDecimal("decimal_places")
            ' And evaluates both HasValue checks. Here the numeric formatter is built with True,
            ' whereas Resolve builds it with False and an empty string.
            If nSigFig.HasValue And nDP.HasValue Then
                fp = New NumericFormatField2(Me.Label, nSigFig, nDP, True)
            Else
                fp = New DisplayNameFormatter(Me.Label)
            End If
        End If
        Return fp
    End Function


    'always exports a decimal of the bloody right precision.
    Public Overrides Function ResolveCore(ByVal c As DataNode) As String
        ' Delegates to a formatter chosen afresh on each call, so display_format is honoured on
        ' this path.
        Return CreateFormatter(c).ResolveCore(c)
    End Function


    ''' <summary>
    ''' Unlike ResolveCore, this path never looks at display_format. A node that has a display
    ''' format but lacks either numeric setting goes to DisplayNameFormatter. A node with both
    ''' numeric settings goes to NumericFormatField2 even when it also has a display format.
    ''' </summary>
    Public Overrides Function Resolve(ByVal c As DataNode) As String
        Dim fpReport As ValueResolver

        Dim nSigFig As Nullable(Of Decimal) = c.GetNullableDecimal("significant_figures")
        Dim nDP As Nullable(Of Decimal) = c.GetNullableDecimal("decimal_places")
        If nSigFig.HasValue And nDP.HasValue Then
            fpReport = New NumericFormatField2(Me.Label, nSigFig, nDP, False, "")
        Else
            fpReport = New DisplayNameFormatter(Me.Label)
        End If

        Return fpReport.Resolve(c)
    End Function
End Class

''' <summary>
''' Record for the wf_event_type table, built either from a data reader or with no reader. The
''' records its factory methods create are EventTypeRecord2 instances, not this class.
''' </summary>
Friend NotInheritable Class EventTypeRecord
    Inherits DataFieldBase

    Public Sub New(ByVal dbDef As DbConnectionSettings, ByVal oReader As IDataReader)
        MyBase.New(dbDef, "wf_event_type", oReader)
    End Sub

    Public Sub New(ByVal dbDef As DbConnectionSettings)
        MyBase.New(dbDef, "wf_event_type")
    End Sub
    ''' <summary>
    ''' Both factory methods pass the inherited Connection value to the EventTypeRecord2 they
    ''' create.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New EventTypeRecord2(Connection)
    End Function


    Protected Overrides Function CreateRecord(ByVal rs As System.Data.IDataReader) As DataNode
        Return New EventTypeRecord2(Connection, rs)
    End Function

    ''' <summary>
    ''' Names event_type_id as the key column, qualified with the wf_event_type table through
    ''' QualifyWithHash.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("wf_event_type", "event_type_id")
    End Function
End Class
