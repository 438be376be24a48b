' Builds a printable cover sheet for one contract, plus a small field that shows help icons on
' edit screens. The report class loads the contract either by id through a search or from a data
' node the caller already has. It keeps the contract as a one-entry list and records whether it
' carries a master contract id. GetC1Doc emits a C1Report XML definition with a main report and a
' properties subreport, whose rows shift with the edition and that master flag. OnReportLoaded
' binds both reports to recordsets built from the same list. The help field renders image tags
' whose click shows the item's help texts in a browser alert.
Imports priritra.Framework.WebAppManager

''' <summary>
''' Both constructors fill the same three pieces of state that later calls read: the contract list
''' used by OnReportLoaded, the single contract record, and the master flag used by GetC1Doc.
''' </summary>
Friend NotInheritable Class ContractCoverSheetReport
    Inherits ReportPageBase

    ''' <summary>
    ''' The one contract record the report is about; its fields decide the master flag.
    ''' </summary>
    Private m_InstanceDef As DataNode
    ''' <summary>
    ''' List holding only the reported contract; both recordsets bound in OnReportLoaded are built
    ''' from it.
    ''' </summary>
    Protected _report2 As EntityList

    Protected _contractId As Integer

    ''' <summary>
    ''' True only when the contract record has a master_contract_id value; it adds the Master
    ''' Contract row to the layout.
    ''' </summary>
    Private m_bfAssociateContractToMaster As Boolean = False

#Region "Constructors"

    ''' <summary>
    ''' Loads the contract from storage, limiting the search to the current user by passing the
    ''' sec_user_id option.
    ''' </summary>
    Public Sub New(ByVal contractID As Integer, ByVal Metadata As SessionContext)
        MyBase.New("Contract File Cover Sheet", Metadata)

        'Work out if we are to 
        'enable or disable master contract functionalities
        _contractId = contractID

        ' The search is filtered to a single contract id before loading, so the list holds at most
        ' that contract.
        Dim rsProperties As New ContractSearch(CType(_owner.Options.GetRawValue("sec_user_id"), Integer), _owner.GetCurrentConnection(), EntityList.QualifyListName("Contract"))

        rsProperties.FilterContractId(_contractId)
        rsProperties.Load()

        _report2 = rsProperties

        ' List entries are keyed by the id as text, so the integer id is converted to a string for
        ' the lookup.
        m_InstanceDef = rsProperties.GetByKey(contractID.ToString).GetRecord()

        'MasterContractFlag
        m_bfAssociateContractToMaster = m_InstanceDef.HasNamedValue("master_contract_id")

    End Sub

    ''' <summary>
    ''' Builds the report from a data node already in memory, with no lookup in storage.
    ''' </summary>
    Public Sub New(ByVal information As DataNode, ByVal Metadata As SessionContext)
        MyBase.New("Contract File Cover Sheet", Metadata)

        'Work out if we are to 
        'enable or disable master contract functionalities
        Dim ds As New ObjectDefinition(information)

        ' A node with no contract_id gets -1, so the integer conversion below always has a value
        ' to read.
        If Not ds.HasNamedValue("contract_id") Then
            'means that there is no ContractId Value
            ds.SetValue("contract_id", -1)
        End If
        _contractId = CType(ds.GetRawValue("contract_id"), Integer)

        ' Wraps the single node in a list so the rest of the class can treat it like the list
        ' loaded by the other constructor.
        Dim rsProperties As New XmlListEntity(_owner.GetCurrentConnection(), EntityList.QualifyListName("Contract"), "cm_contract")
        ' The list key is the qualified name of contract_id, so the added node is indexed by its
        ' contract id.
        rsProperties.SetListKeyNamespace(ds.GetQualifiedName("contract_id"))
        rsProperties.AddItem(ds)

        _report2 = rsProperties
        m_InstanceDef = ds

        'MasterContractFlag
        m_bfAssociateContractToMaster = ds.HasNamedValue("master_contract_id")
    End Sub

#End Region


    Protected Overrides Function GetTemplateName() As String
        Return "Contract Cover Sheet"
    End Function

    ''' <summary>
    ''' Runs once the definition has been loaded, and supplies rows from the contract list rather
    ''' than from the query text in the definition.
    ''' </summary>
    Protected Overrides Sub OnReportLoaded()
        'Must link to the subreport
        Dim propertiesSectionReport As C1.C1Report.C1Report = _report.Fields("PropertiesSubreport").Subreport

        ' The subreport is reached through the PropertiesSubreport field, so that field name has
        ' to match the one emitted in GetC1Doc.
        propertiesSectionReport.DataSource.Recordset = New ContractTextRecordset(Me._report2, True, True, True)

        MyBase._report.DataSource.Recordset = New ContractRecordset(_report2)
    End Sub


    ''' <summary>
    ''' Positions and sizes in the definition are in twips. Rows under the ID header are placed with
    ''' a running top value, so optional rows push every later row down.
    ''' </summary>
    Protected Overrides Function GetC1Doc() As System.Xml.XmlDocument

        Dim definitionBuilder As New System.Text.StringBuilder

        ' Each calculated field below names a column alias from this query, such as ContractId,
        ' title or OtherPartyName.
        definitionBuilder.AppendLine("<?xml version=""1.0""?><Reports><!--Report *** Contract Cover Sheet ***--><Report version=""2.5.20061.194""><Name>Contract Cover Sheet</Name><ReportInfo><Author>Jamie</Author></ReportInfo><DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>PARAMETERS [CONTRACTID] INT;")
        definitionBuilder.AppendLine("SELECT C.contract_id AS ContractId, C.title, 'Test' AS ContractStatus, C.summary, CT.contr_type_descr AS ContractType, ST.status_descr AS STATUS, BU.sec_group_descr AS BusinessUnit, STARTDATE.first_event_date AS StartDate, ORG.name AS OtherPartyName, 'ABC Limited' AS CompanyName")
        definitionBuilder.AppendLine("FROM CM_contract AS C, CM_Contract_Type AS CT, CO_Organisation AS ORG, WF_Schedule AS STARTDATE, CM_Status_Type AS ST, SEC_group AS BU")
        definitionBuilder.AppendLine("WHERE C.contract_type_id = CT.contract_type_id")

        definitionBuilder.AppendLine("AND C.other_party_id = ORG.organisation_id")

        definitionBuilder.AppendLine("AND C.contract_id = STARTDATE.source_ref")
        definitionBuilder.AppendLine("AND STARTDATE.source_ns = 'http://www.priritra.com/ns/data/cm_contract#contract_id'")
        definitionBuilder.AppendLine("AND STARTDATE.sched_type_id = 1")
        definitionBuilder.AppendLine("AND C.status_type_id = ST.status_type_id")
        definitionBuilder.AppendLine("AND C.bus_unit_id = BU.sec_group_id")
        definitionBuilder.AppendLine("AND C.Contract_id = [CONTRACTID]")
        ' The section Type numbers defined here (0 Detail, 1 Header, 2 Footer, 3 PageHeader, 4
        ' PageFooter) are what each field's Section element refers to.
        definitionBuilder.AppendLine("</RecordSource></DataSource><Layout><Width>10545</Width><MarginLeft>750</MarginLeft><MarginTop>500</MarginTop><MarginRight>750</MarginRight><MarginBottom>500</MarginBottom><Orientation>1</Orientation><PaperSize>9</PaperSize></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups /><Sections><Section><Name>Detail</Name><Type>0</Type><Height>5130</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Visible>0</Visible></Section><Section><Name>PageHeader</Name><Type>3</Type><Height>420</Height></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>285</Height></Section></Sections>")

        definitionBuilder.AppendLine("<Fields>")
        definitionBuilder.AppendLine("<Field><Name>Field1</Name><Section>0</Section><Text>Contract ID#</Text><Left>285</Left><Top>135</Top><Width>2700</Width><Height>420</Height><Align>7</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>18</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>ContractId</Name><Section>0</Section><Text>ContractId</Text><Calculated>-1</Calculated><Left>3135</Left><Top>135</Top><Width>3855</Width><Height>420</Height><Align>7</Align><Font><Name>Verdana</Name><Size>18</Size></Font></Field>")
        ' The barcode and the caption under it use the same expression, so the printed text
        ' matches the encoded value, such as CTRCTID42 for contract 42.
        definitionBuilder.AppendLine("<Field><Name>Barcode</Name><Section>0</Section><Text>""CTRCTID"" + contractId</Text><Calculated>-1</Calculated><BarCode>1</BarCode><Left>7260</Left><Top>135</Top><Width>2715</Width><Height>285</Height><Align>7</Align></Field>")
        definitionBuilder.AppendLine("<Field><Name>ContractId1</Name><Section>0</Section><Text>""CTRCTID"" + ContractId</Text><Calculated>-1</Calculated><Left>6840</Left><Top>420</Top><Width>3570</Width><Height>285</Height><Align>1</Align><Font><Name>Verdana</Name><Size>8.25</Size></Font></Field>")

        ' Each row is 400 twips below the one before. With both optional rows: Title 1200,
        ' Business Unit 1600, Type 2000, Other Party 2400, Master 2800, Start 3200, Status 3600,
        ' Summary 4000. Without them, Type moves up to 1600.
        Dim top As Integer = 1200

        definitionBuilder.AppendLine("<Field><Name>Field4</Name><Section>0</Section><Text>Title</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>Title</Name><Section>0</Section><Text>title</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")

        ' The Business Unit row is emitted only for the enterprise edition. When it is left out,
        ' no gap remains, because top is only advanced inside this block.
        If _owner.Policy.IsEnterpriseEdition() Then
            top += 400
            definitionBuilder.AppendLine("<Field><Name>Field15</Name><Section>0</Section><Text>Business Unit</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
            definitionBuilder.AppendLine("<Field><Name>BusinessUnit</Name><Section>0</Section><Text>BusinessUnit</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")
        End If
        ' This step is taken whether or not the Business Unit row was added, so Type always lands
        ' 400 below the row above it.
        top += 400

        definitionBuilder.AppendLine("<Field><Name>Field12</Name><Section>0</Section><Text>Type</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>ContractType</Name><Section>0</Section><Text>ContractType</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")
        top += 400

        definitionBuilder.AppendLine("<Field><Name>Field6</Name><Section>0</Section><Text>Other Party</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>OtherPartyName</Name><Section>0</Section><Text>OtherPartyName</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")

        ' The Master Contract row appears only when the loaded record carries a master contract
        ' id. Its value comes from a MasterContractDescription column, which the query above does
        ' not produce.
        If m_bfAssociateContractToMaster Then
            top += 400
            definitionBuilder.AppendLine("<Field><Name>MasterContractTitle</Name><Section>0</Section><Text>Master Contract</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
            definitionBuilder.AppendLine("<Field><Name>MasterContractDescription</Name><Section>0</Section><Text>MasterContractDescription</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")
        End If

        top += 400

        definitionBuilder.AppendLine("<Field><Name>Field10</Name><Section>0</Section><Text>Start Date</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>StartDate</Name><Section>0</Section><Text>StartDate</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")
        top += 400

        definitionBuilder.AppendLine("<Field><Name>Field18</Name><Section>0</Section><Text>Status</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        definitionBuilder.AppendLine("<Field><Name>ContractStatus</Name><Section>0</Section><Text>ContractStatus</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Font><Name>Verdana</Name><Size>12</Size></Font></Field>")
        top += 400

        definitionBuilder.AppendLine("<Field><Name>Field8</Name><Section>0</Section><Text>Summary</Text><Left>135</Left><Top>" & top.ToString & "</Top><Width>1995</Width><Height>285</Height><Align>0</Align><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>")
        ' CanGrow and CanShrink let the summary take as many lines as its text needs.
        definitionBuilder.AppendLine("<Field><Name>ContractSummary</Name><Section>0</Section><Text>summary</Text><Calculated>-1</Calculated><Left>2280</Left><Top>" & top.ToString & "</Top><Width>8265</Width><Height>285</Height><Align>0</Align><CanGrow>-1</CanGrow><CanShrink>-1</CanShrink></Field>")

        ' A double step leaves room for the summary before the separator line; for example, a
        ' summary at 4000 puts the line at 4800.
        top += 800

        ' A full-width horizontal line that separates the contract fields from the properties
        ' subreport.
        definitionBuilder.AppendLine("<Field><Name>Field23</Name><Section>0</Section><Top>" & top.ToString & "</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>30</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field>")

        top += 100
        ' The subreport name must match the Name of the second Report element in this document.
        ' The Text builds the filter that links child rows to this contract; for ContractId 42 it
        ' evaluates to [Contract_Id] = '42'. The &amp; entities are needed because the expression
        ' sits inside XML.
        definitionBuilder.AppendLine("<Field><Name>PropertiesSubreport</Name><Section>0</Section><Text>""[Contract_Id] = '"" &amp; [ContractId] &amp; ""'""</Text><Calculated>-1</Calculated><Top>" & top.ToString & "</Top><Width>10545</Width><Height>525</Height><CanGrow>-1</CanGrow><Subreport>Custom Properties Detail</Subreport></Field>")

        ' Footer fields (section 4) show the product label, the current date and the page count.
        ' The page header (section 3) shows the report name and a company label.
        definitionBuilder.AppendLine("<Field><Name>companyLink</Name><Section>4</Section><Text>pririTra Contract Manager</Text><Width>3135</Width><Height>285</Height><Align>6</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginLeft>50</MarginLeft></Field>" & _
                      "<Field><Name>Field17</Name><Section>4</Section><Text>Now</Text><Calculated>-1</Calculated><Format>Short Date</Format><Left>7695</Left><Width>2850</Width><Height>285</Height><Align>8</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field>" & _
                      "<Field><Name>Field21</Name><Section>3</Section><Text>Report.ReportName</Text><Calculated>-1</Calculated><Left>5265</Left><Width>5265</Width><Height>285</Height><Align>8</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>12</Size></Font></Field>" & _
                      "<Field><Name>CompanyName</Name><Section>3</Section><Text>pririTra Limited</Text><Width>5265</Width><Height>285</Height><Align>6</Align><BackColor>16777215</BackColor><BackStyle>1</BackStyle><ForeColor>8673024</ForeColor><Font><Bold>-1</Bold><Name>Verdana</Name><Size>11.25</Size></Font></Field>")

        ' Two thick lines at top 0 and 705 frame the ID header row, which runs from 135 to 555.
        definitionBuilder.AppendLine("<Field><Name>Field20</Name><Section>0</Section><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field>")
        definitionBuilder.AppendLine("<Field><Name>Field22</Name><Section>0</Section><Top>705</Top><Width>10545</Width><BorderStyle>1</BorderStyle><LineWidth>50</LineWidth><BorderColor>8673024</BorderColor><LineSlant>1</LineSlant></Field>")

        definitionBuilder.AppendLine("<Field><Name>Field16</Name><Section>4</Section><Text>""Page "" &amp; [Page] &amp; "" of "" &amp; [Pages]</Text><Calculated>-1</Calculated><Left>3135</Left><Width>4560</Width><Height>285</Height><Align>7</Align><BackColor>8673024</BackColor><BackStyle>1</BackStyle><ForeColor>16777215</ForeColor><MarginRight>50</MarginRight></Field>")

        definitionBuilder.AppendLine("</Fields>")

        ' The second report is the subreport. Its Name has to equal the Subreport value of the
        ' PropertiesSubreport field for the two to link.
        definitionBuilder.AppendLine("</Report><!--Report *** Custom Properties Detail ***--><Report version=""2.5.20061.194""><Name>Custom Properties Detail</Name><ReportInfo><Author>Jamie</Author></ReportInfo><DataSource><ConnectionString>Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Program Files\Common Files\pririTra\CM2S\Data\NewAccessDb6.mdb;Persist Security Info=False</ConnectionString><RecordSource>SELECT 1 AS ValueType, C.Contract_id AS Contract_id, TTYPE.text_type_title AS TextType, VAL.text_value AS TextValue, SEQ.SortingOrder")
        definitionBuilder.AppendLine("FROM CM_Contract AS C, CM_contract_text AS VAL, CM_text_type AS TTYPE, CM_Contract_type_text AS SEQ")
        definitionBuilder.AppendLine("WHERE TTYPE.text_type_id = VAL.text_type_id")
        definitionBuilder.AppendLine("AND C.Contract_id = VAL.contract_id")
        definitionBuilder.AppendLine("AND C.contract_type_id = SEQ.contract_type_id")
        definitionBuilder.AppendLine("AND SEQ.text_type_id = TTYPE.text_type_id")
        definitionBuilder.AppendLine("UNION")
        ' The UNION adds role holders as ValueType 2 after the contract texts (ValueType 1). The
        ' role holder's full name is placed in TextValue, so both kinds of row print through the
        ' same two fields.
        definitionBuilder.AppendLine("SELECT 2 AS ValueType, C.Contract_id AS Contract_id, RTYPE.role_type_title AS TextType,(U.firstnames + ' ' + U.Surname ) AS TextValue, SEQ.SortingOrder")
        definitionBuilder.AppendLine("FROM CM_Contract AS C, CM_contract_role AS VAL, CM_role_type AS RTYPE, CM_Contract_type_role AS SEQ, SEC_User As U")
        definitionBuilder.AppendLine("WHERE RTYPE.role_type_id = VAL.role_type_id")
        definitionBuilder.AppendLine("AND C.Contract_id = VAL.contract_id")
        definitionBuilder.AppendLine("AND C.contract_type_id = SEQ.contract_type_id")
        definitionBuilder.AppendLine("AND SEQ.role_type_id = RTYPE.role_type_id")

        definitionBuilder.AppendLine("AND VAL.role_ns = 'http://www.priritra.com/ns/data/sec_user#user_id'")
        ' role_ref is text, so the numeric user id is turned into a trimmed string before the two
        ' are compared.
        definitionBuilder.AppendLine("AND VAL.role_ref = LTRIM(STR(U.user_id))")

        ' Sorting by ValueType and then SortingOrder lists all texts before all roles, each in the
        ' order set for the contract type.
        definitionBuilder.AppendLine("ORDER BY ValueType,SortingOrder</RecordSource></DataSource><Layout><Width>10560</Width><MarginLeft>750</MarginLeft><MarginTop>750</MarginTop><MarginRight>750</MarginRight><MarginBottom>750</MarginBottom><Orientation>1</Orientation></Layout><Font><Name>Verdana</Name><Size>9</Size></Font><Groups /><Sections><Section><Name>Detail</Name><Type>0</Type><Height>500</Height></Section><Section><Name>Header</Name><Type>1</Type><BackColor>11829830</BackColor></Section><Section><Name>Footer</Name><Type>2</Type><Visible>0</Visible></Section><Section><Name>PageHeader</Name><Type>3</Type></Section><Section><Name>PageFooter</Name><Type>4</Type><Height>5</Height></Section></Sections><Fields><Field><Name>TextTypeCtl</Name><Section>0</Section><Text>TextType</Text><Calculated>-1</Calculated><Left>135</Left><Top>135</Top><Width>2715</Width><Height>300</Height><Align>0</Align><CanGrow>-1</CanGrow><Font><Bold>-1</Bold><Name>Verdana</Name><Size>9</Size></Font></Field><Field><Name>TextValueCtl</Name><Section>0</Section><Text>TextValue</Text><Calculated>-1</Calculated><Left>2895</Left><Top>105</Top><Width>7650</Width><Height>300</Height><Align>0</Align><CanGrow>-1</CanGrow></Field></Fields></Report></Reports>")

        Dim _def As New System.Xml.XmlDocument()
        ' LoadXml throws if the built string is not well-formed XML, so any text added to the
        ' definition must keep its markup valid.
        _def.LoadXml(definitionBuilder.ToString)
        Return _def

    End Function

End Class

''' <summary>
''' An edit field that shows help icons in place of an input and takes no value back from the form.
''' </summary>
Friend NotInheritable Class HelpIconControl
    Inherits EditField
    Protected _displayOrder As Integer

    Public Sub New(ByVal title As String, ByVal itemDef As DataNode, ByVal metadata As SessionContext, ByVal security As ScreenBase)
        ' The field's name is the qualified form of the item's own name, so it lines up with the
        ' item it describes.
        MyBase.New(title, DataNode.QualifyName(itemDef.GetName2()), itemDef, False, metadata, security)
    End Sub
    ''' <summary>
    ''' The source name is always shown behind a help icon. The default name gets a second icon only
    ''' when it is not empty.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal c As System.Web.UI.WebControls.WebControl)
        Dim cont As New System.Web.UI.WebControls.Literal
        Dim helpText As String = Entity.GetSourceName()
        ' The help text is placed inside a single-quoted JavaScript string within a double-quoted
        ' HTML attribute, so it is escaped for both contexts through ToAlertArgument.
        cont.Text = "<IMG src=""skins/" & WebAppSkin.SkinName() & "/helpme.gif"" onclick=""alert('" & ToAlertArgument(helpText) & "');"">"

        Dim extHelpText As String = Entity.GetDefaultName()
        If (Not String.IsNullOrEmpty(extHelpText)) Then
            Dim lit As System.Web.UI.WebControls.Literal = cont
            lit.Text &= "<IMG src=""skins/" & WebAppSkin.SkinName() & "/externallyvisible.gif"" onclick=""alert('" & ToAlertArgument(extHelpText) & "');"">"
        End If
        c.Controls.Add(cont)
    End Sub
    ''' <summary>
    ''' Returns an empty string for Nothing, so a missing help text shows an empty alert instead of
    ''' throwing.
    ''' </summary>
    Private Shared Function ToAlertArgument(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        ' Backslashes are escaped first so the escapes added after them are not doubled. CRLF is
        ' replaced before lone CR or LF so it becomes one \n and not two.
        Dim script As String = text.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(Chr(13) & Chr(10), "\n").Replace(Chr(13), "\n").Replace(Chr(10), "\n")
        ' HTML encoding runs last because the browser decodes the attribute before running the
        ' script. For example, a"b becomes a\"b and then a\&quot;b, and the script sees a\"b.
        Return System.Web.HttpUtility.HtmlEncode(script)
    End Function
    ''' <summary>
    ''' The editor area shows only the help icons.
    ''' </summary>
    Protected Overrides Sub RenderEditor(ByVal wc As System.Web.UI.WebControls.WebControl)
        Me.ApplyStyle(wc)

    End Sub
    ''' <summary>
    ''' Nothing is read from the request because the control renders no input that could be posted.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal hr As System.Web.HttpRequest)
    End Sub
End Class
