''' <summary>
''' Sends a stored document to the browser as a download.
''' </summary>
Friend NotInheritable Class DocumentHandler
    Inherits ScreenFunctionPanel

    Public Sub New(ByVal objNode As DataNode, ByVal objParent As ScreenBase, ByVal objSession As SessionContext)
        MyBase.New("Document", objNode, objParent, objSession)
    End Sub

    ''' <summary>
    ''' Instead of adding controls to the container, this writes the record's stored bytes straight
    ''' to the HTTP response as a file download. It then closes the response and lowers
    ''' Session.Depth by one.
    ''' </summary>
    Protected Overrides Sub AddMainContent(ByVal objContainer As System.Web.UI.WebControls.WebControl)
        Dim bytData As Byte()
        Dim strFileName As String
        Dim strParts As String()
        Dim strExtension As String
        Dim strContentType As String
        Dim objResponse As System.Web.HttpResponse = objContainer.Page.Response
        strFileName = Record.GetRawValue("filename").ToString()
        ' The extension is the text after the last dot, upper-cased. "report.final.pdf" gives
        ' "PDF". "README" gives "", and "archive." also gives "" because Split returns an empty
        ' last part.
        strParts = strFileName.Split(".".ToCharArray())
        strExtension = ""
        If strParts.Length > 1 Then
            strExtension = strParts(strParts.Length - 1).ToUpper()
        End If

        Select Case strExtension
            Case "AI", "EPS", "PS"
                strContentType = "application/postscript"
            Case "AIF", "AIFF", "AIFC"
                strContentType = "audio/x-aiff"
            Case "AVI"
                strContentType = "video/avi"
            Case "DOC"
                strContentType = "application/msword"
            Case "GIF"
                strContentType = "image/gif"
            Case "HTML", "HTM"
                strContentType = "text/html"
            Case "JPG", "JPEG"
                strContentType = "image/jpeg"
            Case "MPGA", "MP2", "MP3"
                strContentType = "audio/mpeg"
            Case "MPEG", "MPG", "MPE"
                strContentType = "video/mpeg"
            Case "PDF"
                strContentType = "application/pdf"
            Case "PPT"
                strContentType = "application/ppt"
            Case "RTF"
                strContentType = "text/rtf"
            Case "TIFF", "TIF"
                strContentType = "image/tiff"
            Case "TXT", "TEXT", "ASC"
                strContentType = "text/plain"
            Case "WAV"
                strContentType = "audio/wav"
            Case "XLS"
                strContentType = "application/msexcel"
            Case "XML"
                strContentType = "text/xml"
            Case "ZIP"
                strContentType = "application/zip"
            ' An extension not in the list becomes "application/" plus the upper-cased extension,
            ' so "DOCX" becomes "application/DOCX". A name with no extension is sent as
            ' "application/octet-stream".
            Case Else
                If strExtension.Length > 0 Then
                    strContentType = "application/" & strExtension
                Else
                    strContentType = "application/octet-stream"
                End If
        End Select

        ' Discards any body content buffered so far, so the download contains only the document
        ' bytes.
        objResponse.ClearContent()
        ' The document column must hold a Byte array. Any other type makes CType throw, and a null
        ' value makes the Length call below throw.
        bytData = CType(Record.GetItemValue(Record.GetQualifiedName("document")), Byte())
        objResponse.AppendHeader("content-length", bytData.Length.ToString())
        objResponse.ContentType = strContentType
        ' "attachment" makes the browser save the file rather than show it. The stored file name
        ' is placed inside double quotes.
        objResponse.AddHeader("Content-Disposition", "attachment; filename=""" & strFileName & """")
        objResponse.BinaryWrite(bytData)
        objResponse.Flush()
        ' Flush sends the bytes, and Close then ends the response, so nothing written later
        ' reaches the browser.
        objResponse.Close()
        Session.Depth -= 1
    End Sub

    Protected Overrides Sub HandleOtherAction(ByVal objRequest As System.Web.HttpRequest, _
                                              ByVal objResponse As System.Web.HttpResponse, _
                                              ByVal strAction As String, _
                                              ByVal strKey As String, _
                                              ByVal strValue As String)
        ' Actions other than the download are passed to the parent screen, which becomes the
        ' session template and handles the request. With no parent, the request is ignored.
        If Parent IsNot Nothing Then
            Session.SetTemplate(Parent)
            Session.GetTemplate().HandleRequest(objRequest, objResponse)
        End If
    End Sub
End Class
