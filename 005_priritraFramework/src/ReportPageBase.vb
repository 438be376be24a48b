''' <summary>
''' Base for pages that stream a C1Report document to the HTTP response. Render first calls
''' LoadReport, which builds the report from the subclass's XML and template name. LoadReport then
''' fills the ParameterInfo, companyLink and CompanyName fields when the report has them, sets a
''' custom page size and calls the OnReportLoaded hook. Next, Render clears the response and sets
''' the MIME type and an inline file name. An empty format becomes PDF; RTF, HTML and XLS, in any
''' case, pick their own output, and anything else renders as PDF. The bytes go out with a
''' Content-Length header before the response closes.
''' </summary>
Friend MustInherit Class ReportPageBase
    Inherits ExportRenderer

    Protected _report As C1.C1Report.C1Report

    Protected MustOverride Function GetC1Doc() As System.Xml.XmlDocument
    Protected MustOverride Function GetTemplateName() As String

    Public Sub New(ByVal name As String, ByVal context As SessionContext)
        MyBase.New(name, context)
    End Sub

    Public Overrides Sub Render(ByVal aResponse As System.Web.HttpResponse, ByVal docFormat As String)
        Dim formats As C1.C1Report.FileFormatEnum = C1.C1Report.FileFormatEnum.PDF

        If String.IsNullOrEmpty(docFormat) Then
            docFormat = "PDF"
        End If

        LoadReport()

        With aResponse
            .ClearContent()
            .ClearHeaders()
            .ContentType = Me.GetMimeType(docFormat)
            .AppendHeader("Content-Disposition", "inline; filename=" & """" & _name & "." + docFormat & """" + ";")
            If TypeOf docFormat Is String Then
                Select Case docFormat.ToUpper
                    Case "RTF"
                        formats = C1.C1Report.FileFormatEnum.RTF
                    Case "HTML"
                        formats = C1.C1Report.FileFormatEnum.HTML
                    Case "XLS"
                        formats = C1.C1Report.FileFormatEnum.Excel
                End Select
            End If

            Dim xstream As New System.IO.MemoryStream()
            _report.RenderToStream(xstream, formats)
            Dim bytes As Byte()
            bytes = xstream.ToArray()

            .AppendHeader("Content-Length", bytes.Length.ToString())
            .BinaryWrite(bytes)
            .Flush()
            .Close()
        End With
    End Sub


    Protected Overridable Sub LoadReport()
        Dim xmlDoc As System.Xml.XmlDocument

        xmlDoc = Me.GetC1Doc

        _report = New C1.C1Report.C1Report
        _report.Load(xmlDoc, Me.GetTemplateName)
        ApplyReportDefaults()
        OnReportLoaded()

    End Sub

    Protected Overridable Function GetParameterInfo() As String
        Return ""
    End Function

    Protected Overridable Sub ApplyReportDefaults()
        If Me._report.Fields.Contains("ParameterInfo") Then
            Dim paramField As C1.C1Report.Field = _
              Me._report.Fields("ParameterInfo")
            paramField.Text = GetParameterInfo()
        End If
        If _report.Fields.Contains("companyLink") Then
            _report.Fields("companyLink").Text = priritra.Framework.WebAppManager.WebAppSkin.getCompany()
            _report.Fields("companyLink").LinkTarget = "http://" & priritra.Framework.WebAppManager.WebAppSkin.getCompany()

        End If
        If _report.Fields.Contains("CompanyName") Then
            _report.Fields("CompanyName").Text = GetCompanyName()
        End If
        Dim paperA4 As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.A4
        Dim paperLetter As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.Letter

        Me._report.Layout.PaperSize = System.Drawing.Printing.PaperKind.Custom
        Me._report.Layout.CustomHeight = 15840.0
        Me._report.Layout.CustomWidth = 11905.51

    End Sub

    Protected Overridable Sub OnReportLoaded()

    End Sub

    Protected Overridable Function GetCompanyName() As String
        Dim clientsettingName As String = (New ClientNameSetting()).Name
        If Me._owner.Policy._configController.hasSetting(clientsettingName) Then
            Return Me._owner.Policy._configController.getSetting(clientsettingName).Value
        Else
            Return ""
        End If
    End Function

End Class
