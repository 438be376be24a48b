' Exposes static entry points whose parameters are plain Objects. The request, response, session
' and page objects are cast to their System.Web types before they are handed to SessionBootstrap.
' ProcessDatabase runs today's reminder workflow for one application code, printing progress to
' the console and writing any failure to the Windows event log. RenderReport finds the report page
' held in the session and renders the requested report to the response.
Imports priritra.Framework.ConfigurationManager
Imports C1.C1Report
Imports System.Web.HttpContext
Imports System.Web.HttpApplicationState
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Net.HttpWebResponse
Imports System.Math
Imports System.Web.Mail
Imports System.Web
Imports priritra.Framework.ContactManager
Imports priritra.Framework.OrganisationManager
Imports priritra.Framework.InstallationManager
Imports priritra.Framework.ContractLogManager
Imports priritra.Framework.ConfigurationInformationManager
Imports priritra.Framework.UtilitiesInformationManager
Imports priritra.Framework.DataManager
Imports priritra.Framework.TaskManager

Namespace ContractManager
Public Class ContractManagerPublic

    Public Shared Sub ProcessDatabase(ByVal sourceApplicationTextCode As String)
        func_ProcessDatabase(New LanroRexApplication(sourceApplicationTextCode))
    End Sub

    ''' <summary>
    ''' Returns false instead of throwing when the source cannot be created or the entry cannot be
    ''' written. Other_Source_Details is passed to CreateEventSource as the log name.
    ''' </summary>
    Private Shared Function func_LogEvent(ByVal MessageEvent As String, ByVal Source As String, ByVal LogType As EventLogEntryType, ByVal Other_Source_Details As String) As Boolean
        Dim objLog As New EventLog
        Try
            'check if event source exist, if not create it
            If System.Diagnostics.EventLog.SourceExists(Source) = False Then
                System.Diagnostics.EventLog.CreateEventSource(Source, Other_Source_Details)
            End If
            objLog.Source = Source
            objLog.WriteEntry(MessageEvent, LogType)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Sub func_ProcessDatabase(ByVal csObject As LanroRexApplication)
        ' Starts as the success text and is replaced with the error text in Catch, so Finally
        ' prints exactly one of the two.
        Dim strMessageToLog As String = "Processing Finished"
        Try
            ' Owner is read inside the Try, so a failure here is also logged and reported.
            func_writeLine("Workflow processing for the """ & csObject.Owner.Name & """ database")
            Dim ds As New ReminderProcessor(csObject)
            ds.RunForToday()
        Catch ex As Exception
            strMessageToLog = "Error: " & ex.Message
            ' Failures are logged under the source "ContractManager" in the Application log and
            ' are not rethrown, so the caller sees no exception. The Boolean result of the logging
            ' call is ignored.
            func_LogEvent(ex.Message, "ContractManager", EventLogEntryType.Error, "Application")
        Finally
            func_writeLine(strMessageToLog)
        End Try
    End Sub

    Private Shared Sub func_writeLine(ByVal line As String)
        Console.WriteLine(line)
    End Sub

    Public Shared Sub RenderPage(ByVal pageTitle As Object, ByVal sessionState As Object, ByVal pageObject As Object, ByVal requestObject As Object, ByVal responseObject As Object, ByVal applicationState As Object, ByVal contentPanel As Object, ByVal literal1 As Object, ByVal literal2 As Object, ByVal literal3 As Object, ByVal literal4 As Object, ByVal literal5 As Object)
        ' Each argument is cast with CType, so an object of the wrong type raises an
        ' InvalidCastException here, before any session work starts.
        SessionBootstrap.LoadContractSession(CType(pageTitle, System.Web.UI.HtmlControls.HtmlTitle), CType(sessionState, System.Web.SessionState.HttpSessionState), pageObject, CType(requestObject, System.Web.HttpRequest), CType(responseObject, System.Web.HttpResponse), CType(applicationState, System.Web.HttpApplicationState), CType(contentPanel, System.Web.UI.WebControls.Panel), CType(literal1, System.Web.UI.WebControls.Literal), CType(literal2, System.Web.UI.WebControls.Literal), CType(literal3, System.Web.UI.WebControls.Literal), CType(literal4, System.Web.UI.WebControls.Literal), CType(literal5, System.Web.UI.WebControls.Literal))
    End Sub

    Public Shared Sub ProcessRequest(ByVal sessionState As Object, ByVal requestObject As Object, ByVal applicationState As Object)
        SessionBootstrap.InitializeWebSession(CType(sessionState, System.Web.SessionState.HttpSessionState), CType(requestObject, System.Web.HttpRequest), CType(applicationState, System.Web.HttpApplicationState))
    End Sub

    Public Shared Sub ReleaseSession(ByVal sess As HttpSessionState)
        SessionBootstrap.ReleaseSession(sess)
    End Sub


    Public Shared Function RenderReport(ByVal sessionState As Object, ByVal requestObject As Object, ByVal responseObject As Object) As String
        Dim appSession As SessionContext
        Dim currentRequest As System.Web.HttpRequest
        Dim currentResponse As System.Web.HttpResponse
        Dim currentSession As System.Web.SessionState.HttpSessionState
        currentSession = CType(sessionState, System.Web.SessionState.HttpSessionState)
        currentRequest = CType(requestObject, System.Web.HttpRequest)
        currentResponse = CType(responseObject, System.Web.HttpResponse)
        appSession = CType(currentSession("webappsession"), SessionContext)
        ' Only a ReportPage template renders anything. Any other template falls through to the
        ' default name "Report".
        If TypeOf appSession.GetTemplate() Is ReportPage Then
            Dim reportFormat, reportName As Object
            Dim page As ReportPage = CType(appSession.GetTemplate(), ReportPage)
            reportName = currentRequest("ReportName")
            reportFormat = currentRequest("ReportFormat")
            ' A request without a ReportName parameter yields Nothing, which fails the String
            ' test, so nothing is rendered and "Report" is returned.
            If TypeOf reportName Is String Then
                Dim renderer As ExportRenderer = page.FindReport(currentRequest("ReportName"))
                renderer.Render(currentResponse, CStr(reportFormat))
                ' Returns the renderer's own name so that the caller can label the output.
                Return renderer.GetName()
            End If
        End If
        Return "Report"
    End Function
End Class


End Namespace
