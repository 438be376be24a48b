''' <summary>
''' Presents a form for uploading one file against a contract and queues it as a new document row
''' linked to that contract. The constructor prepares a blank document record with its link key,
''' namespace, load time and loading user, and binds the contract as the form's record.
''' InitializeScreen places an upload control that fills that record's document field and a path
''' field. Once a document value exists, OnInitialize2 adds the document table to the contract's
''' ContractDocuments list and stores the bare file name taken from the uploaded path.
''' </summary>
Friend NotInheritable Class ContractFileUpload
    Inherits NamedFormBase

    Protected _uploadRequest As ScheduleType2
    Protected _contractSource As Contract3

    Protected _documentList As EntityList

    Protected _fileRequest As ScheduleType2


    Protected _fileFactory As DocumentTable
    Protected _uploadRecord As DocumentEntity

    Public Sub New(ByVal contract As DataNode, ByVal context As SessionContext, ByVal parent As EditScreen)
        MyBase.New("Upload a file for this contract", "UPLOADFILE", contract, context, parent)
        ValidateOnUpdate = False

        _fileFactory = New DocumentTable(contract.Owner)
        _uploadRecord = CType(CObj(_fileFactory.GetRecord), DocumentEntity)

        ' The allocator fills source_ref from the contract's contract_id, which ties the new
        ' document row to this contract.
        _uploadRecord.AddListEntry(New UniqueKeyAllocator(_uploadRecord, DataNode.QualifyWithHash("cm_contract", "contract_id"), _uploadRecord.GetQualifiedName("source_ref")))
        _uploadRecord.SetValue("source_ns", DataNode.QualifyWithHash("cm_contract", "contract_id"))

        _uploadRecord.AddChild(New DateFieldValue(_uploadRecord.GetQualifiedName("dtloaded"), Now))
        _uploadRecord.SetValue("loadedby", Session.Options.GetRawValue("user_id"))

        BindRecord(contract)


    End Sub

    Public Overrides Sub InitializeScreen()
        Dim prompt As String = "Browse for the file you wish to load"
        Dim fieldName As String = _uploadRecord.GetQualifiedName("document")

        Dim pathField As String = DataNode.QualifyWithHash("dummy", "filepath")
        Dim record As DocumentEntity = _uploadRecord
        Dim upload As New FileUploadControl(prompt, fieldName, pathField, record, Session, Me)
        upload.SetActive(False)

        upload.SetWidth(New System.Web.UI.WebControls.Unit(300))
        AddField(upload)

    End Sub

    Public Overrides Sub OnInitialize2()
        If _uploadRecord.HasNamedValue("document") = True Then
            If Record.HasValue(EntityList.QualifyListName("ContractDocuments")) = True Then

                Dim documents As EntityList = CType(Record.GetItemValue(EntityList.QualifyListName("ContractDocuments")), EntityList)
                documents.AddEntity(_fileFactory)

                'now set the filename
                Dim parts() As String = _uploadRecord.GetStringOrEmpty(DataNode.QualifyWithHash("dummy", "filepath")).Replace("\", "/").Split("/".ToCharArray)
                ' Backslashes become slashes so both path styles split alike: C:\docs\a.pdf gives
                ' a.pdf, and a bare name is kept whole.
                Dim fileName As String = ""
                If parts.Length > 0 Then
                    fileName = parts(parts.GetUpperBound(0))
                End If
                _uploadRecord.SetValue("filename", fileName)

            End If
        End If


    End Sub


End Class
