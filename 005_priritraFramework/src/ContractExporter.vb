Imports System.IO
Imports System.Xml

''' <summary>
''' Writes contracts to XML in one of two ways: a single combined document, or a folder per contract
''' holding its attached files and contract.xml.
''' </summary>
Friend NotInheritable Class ContractExporter
	''' <summary>
	''' Dump out the data for the given contract lists to XML
	''' </summary>
	Public Function ExportContracts(ByVal targetFolder As String, ByVal cmp As DbConnectionSettings, ByVal contractsData() As EntityList) As XmlDocument
		' All lists go under one <export> root. An empty array returns just the empty root.
		Dim doc As XmlDocument = New XmlDocument()
		doc.LoadXml("<export></export>")
		For Each contractData As EntityList In contractsData
			AddContractDataToExportDoc(targetFolder, cmp, contractData, doc)
		Next
		Return doc
	End Function

	Private Sub AddContractDataToExportDoc(ByVal targetFolder As String, ByVal cmp As DbConnectionSettings, ByVal contractData As EntityList, ByVal doc As XmlDocument)
		' Get the root element and write subsequent node under that node
		Dim root As XmlElement = doc.DocumentElement
		' Each list serialises its own XML, which is appended as a child of the root.
		root.AppendChild(contractData.ToXml(doc.DocumentElement))
	End Sub

	''' <summary>
	''' Export all the contracts to files under the given folder
	''' </summary>
	''' <param name="folder"></param>
	''' <param name="cmp"></param>
	Public Function ExportAllContracts(ByVal folder As String, ByVal cmp As DbConnectionSettings) As Integer
		' Ensure that the publish folder exists
		If Not Directory.Exists(folder) Then
			' CreateDirectory also creates any missing parent folders.
			Dim dir As DirectoryInfo = Directory.CreateDirectory(folder)
		End If

		' Load the contracts and export each of them
		Dim contracts As New ContractSearch(0, cmp, EntityList.QualifyListName("AllContracts"))
		contracts.Load()
		For Each contract As ContractRecord In contracts
			ExportContractFiles(CType(contract.GetRecord(), Contract2), folder, cmp)
		Next
		' The count is the number of contracts loaded by the search, all of which were passed to
		' ExportContractFiles.
		Return contracts.Count
	End Function

	Public Sub ExportContractFiles(ByVal contract As Contract2, ByVal publishFolder As String, ByVal cmp As DbConnectionSettings)

		' Set up the location to save data for this contract
		Dim exportDir As String = publishFolder & "\" & contract.GetPath()
		' Each contract gets its own subfolder named by its path. For example, folder C:\pub and
		' path 42 give C:\pub\42.
		If Not Directory.Exists(exportDir) Then
			Directory.CreateDirectory(exportDir)
		End If

		' Delete any existing files for this contract
		Dim di As New DirectoryInfo(exportDir)
		' Old files are removed first so documents no longer attached don't remain. Subfolders are
		' left alone.
		For Each file As FileInfo In di.GetFiles()
			file.Delete()
		Next

		' Then export the attached documents
		Dim documents As DocumentListing = CType(contract.GetItemValue(EntityList.QualifyListName("ContractDocuments")), DocumentListing)
		For Each doc As DocumentTable In documents
			' Documents are written before contract.xml. If a document write throws, contract.xml
			' is not written for this contract.
			ExportDocumentFile(CType(doc.GetRecord(), DocumentEntity), exportDir)
		Next

		' Write out the basic data into a file
		Dim contractXmlFname As String = exportDir & "\contract.xml"
		Dim xmlData As XmlDocument = GetXmlContractData(contract)
		xmlData.Save(contractXmlFname)
	End Sub

	' Construct a file name for the document and create the file in the target folder
	Public Sub ExportDocumentFile(ByVal document As DocumentEntity, ByVal targetFolder As String)
		Dim savedDocData() As Byte
		' The name is the document path, a hyphen, then the stored file name stripped of any
		' directory part. For example, 17 and report.pdf give 17-report.pdf.
		Dim savedDocFileName As String = targetFolder & "\" & document.GetPath() & "-" & Path.GetFileName(document.GetRawValue("filename").ToString())
		' A document with no stored content produces no file, but it is still listed in
		' contract.xml.
		If document.HasNamedValue("document") Then
			savedDocData = CType(document.GetRawValue("document"), Byte())
			File.WriteAllBytes(savedDocFileName, savedDocData)
		End If
	End Sub

	' Convert a contract's data into an XMLDocument
	Private Function GetXmlContractData(ByVal contract As Contract2) As XmlDocument
		Dim cDocument As XmlDocument = New XmlDocument()
		cDocument.LoadXml("<contract></contract>")
		' Write out the ID of the contract
		AddElem(cDocument.DocumentElement, "contract_id", contract.GetPath())
		' Write out the title of the contract
		AddElem(cDocument.DocumentElement, "title", contract.GetText("title"))
		' Write out the working summary of the contract
		AddElem(cDocument.DocumentElement, "summary", contract.GetText("summary").ToString())

		' Decoded values, not raw ids, are written for the party and status.
		AddElem(cDocument.DocumentElement, "other_party", contract.GetDecodedString("other_party_id"))
		AddElem(cDocument.DocumentElement, "status", contract.GetDecodedString("status_type_id"))
		' The master_contract_id element is omitted entirely when the contract has no such value.
		If contract.HasNamedValue("master_contract_id") Then
			AddElem(cDocument.DocumentElement, "master_contract_id", contract.GetRawValue("master_contract_id").ToString())
		End If

		' As well as the defined data items there are lots of user defined things

		' User defined fields
		Dim textsNode As XmlNode = AddElem(cDocument.DocumentElement, "userdefinedfields")
		Dim texts As ContractText2 = CType(contract.GetItemValue(EntityList.QualifyListName("ContractTextFields")), ContractText2)
		For Each textRow As ContractText In texts
			Dim text As ContractTextField2 = CType(textRow.GetRecord(), ContractTextField2)
			Dim combinedTextNode As XmlNode = AddElem(textsNode, "userdefinedfield")
			AddElem(combinedTextNode, "name", text.GetDecodedString("text_type_id"))
			AddElem(combinedTextNode, "value", text.GetSourceTag())
		Next

		' Roles
		Dim rolesNode As XmlNode = AddElem(cDocument.DocumentElement, "roles")
		Dim roles As ContractRoleCollection = CType(contract.GetItemValue(EntityList.QualifyListName("ContractRoles")), ContractRoleCollection)
		For Each roleRow As ContractRoleRecord In roles
			Dim role As ContractRoleEntity = CType(roleRow.GetRecord(), ContractRoleEntity)
			Dim roleNode As XmlNode = AddElem(rolesNode, "role")
			AddElem(roleNode, "name", role.GetDecodedString("role_type_id"))
			AddElem(roleNode, "assignee", role.GetDecodedString("role_ref"))
			AddElem(roleNode, "assignee_type", role.GetDecodedString("role_ns"))
		Next

		' Schedules
		Dim schedulesNode As XmlNode = AddElem(cDocument.DocumentElement, "schedules")
		Dim schedules As Contract3 = CType(contract.GetItemValue(EntityList.QualifyListName("ContractSchedules")), Contract3)
		For Each scheduleRow As ContractCollection In schedules
			Dim schedule As ContractTypeScheduleRecord = CType(scheduleRow.GetRecord(), ContractTypeScheduleRecord)
			Dim scheduleNode As XmlNode = AddElem(schedulesNode, "schedule")
			AddElem(scheduleNode, "name", schedule.GetDecodedString("sched_type_id"))
			AddElem(scheduleNode, "description", CType(schedule, ScheduleEntity).GetSourceTag())
		Next

		' Documents
		Dim documentsNode As XmlNode = AddElem(cDocument.DocumentElement, "documents")
		Dim documents As DocumentListing = CType(contract.GetItemValue(EntityList.QualifyListName("ContractDocuments")), DocumentListing)
		For Each docRow As DocumentTable In documents
			Dim document As DocumentEntity = CType(docRow.GetRecord(), DocumentEntity)
			Dim documentNode As XmlNode = AddElem(documentsNode, "document")
			' Uses the same path-hyphen prefix as ExportDocumentFile so entries can be matched to
			' exported files.
			AddElem(documentNode, "document_id", document.GetPath())
			AddElem(documentNode, "filename", document.GetPath() & "-" & document.GetText("filename"))
			AddElem(documentNode, "description", document.GetText("description"))
			AddElem(documentNode, "versionno", document.GetText("versionno"))
			AddElem(documentNode, "dateloaded", document.GetDecodedString("dtloaded"))
			AddElem(documentNode, "loadedby", document.GetDecodedString("loadedby"))
		Next

		Return cDocument
	End Function

	''' <summary>
	''' Appends an empty element with no namespace and returns it so children can be added.
	''' </summary>
	Private Function AddElem(ByVal Parent As XmlNode, ByVal LName As String) As XmlNode
		Dim ret As XmlNode
		ret = Parent.AppendChild(Parent.OwnerDocument.CreateNode(XmlNodeType.Element, LName, ""))
		Return ret
	End Function

	Private Sub AddElem(ByVal Parent As XmlNode, ByVal LName As String, ByVal lContents As String)
		Dim elem As XmlNode
		elem = Parent.AppendChild(Parent.OwnerDocument.CreateNode(XmlNodeType.Element, LName, ""))
		' InnerText escapes markup characters, so contents are stored as plain text.
		elem.InnerText = lContents
	End Sub
End Class
