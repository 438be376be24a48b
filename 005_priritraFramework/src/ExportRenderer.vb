Imports System.Web

Friend MustInherit Class ExportRenderer

    Protected _name As String

    Protected _owner As SessionContext

    Public MustOverride Sub Render(ByVal response As HttpResponse, ByVal filename As String)

    Public Sub New(ByVal name As String, ByVal owner As SessionContext)
        Me._name = name
        Me._owner = owner
    End Sub

    ''' <summary>
    ''' Returns the name for the Document
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetName() As String
        Return Me._name
    End Function

    ''' <summary>
    ''' Sets the name for the Document
    ''' </summary>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Public Sub SetName(ByVal name As String)
        Me._name = name
    End Sub

    Protected Function GetMimeType(ByVal docFormat As String) As String

        ' PDF is the fallback for any unrecognised format.
        Dim format As String = "application/pdf"
        'Here we calculated the output files mime type
        If TypeOf docFormat Is String Then
            ' Matching ignores case; for example, "xls" gives the Excel type.
            Dim dFormat As String = docFormat.ToUpper
            Select Case dFormat
                Case "DOC"
                    format = "application/msword"
                ' OPENXML maps to the same Excel MIME type as XLS.
                Case "XLS", "OPENXML"
                    format = "application/vnd.ms-excel"
                Case "HTML"
                    format = "text/html"
                Case "RTF"
                    format = "application/rtf"
            End Select
        End If

        Return format

    End Function
End Class
