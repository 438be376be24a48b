' Builds an application's data dictionary from Application.xml in that application's configuration
' folder. It checks the code, maps it to a display name, reads the version and creates one
' DMDDUpdate per update element. Each failing step throws an exception with its own message. A
' constructed instance therefore has both a name and a version, while its update list may be
' empty.
Imports System.Xml

Namespace DataManager
Public Class DMDataDictionary

    Friend _applicationName As String
    Friend _applicationCode As String
    Public applicationVersion As String
    Public updateList As New Collection
    Public Sub New(ByVal strAppCode As String)
        ' Every code resolves under "lanrorex". Example: "CM2E" gives "...\Common
        ' Files\lanrorex\CM2E\ConfigurationInformation\".
        Dim configurationFilePath as String = priritra.Framework.ConfigurationManager.ConfigController.ConfigRootPath & "\lanrorex\" & strAppCode & "\ConfigurationInformation\"

        'Load the Application.xml file

        If (strAppCode.Length = 0) Then
            ' An empty code is rejected before any file is read.
            Throw New Exception("No application code was specified")
        End If

        Dim myDoc As New XmlDocument
        Try
            myDoc.Load(configurationFilePath & "Application.xml")
        Catch ex As Exception
            ' A load failure is wrapped in a plain Exception whose text includes the original
            ' message.
            Throw New Exception("Unable to load database version information for this application" & vbCrLf & vbCrLf & "ERROR MESSAGE:" & vbCrLf & ex.Message)
        End Try

        _applicationCode = strAppCode

        'Load up application name
        Select Case _applicationCode.ToUpper
            ' The code is compared after ToUpper, so "cm2e" is accepted. A code not listed here
            ' stops construction, even though Application.xml has already loaded.
            Case "CM2E"
                _applicationName = "Contract Manager Enterprise"
            Case "CM2S"
                _applicationName = "Contract Manager Standard"
            Case "CM2L"
                _applicationName = "Contract Manager Lite"
            Case "CEG3"
                _applicationName = "LanroRex"
            Case Else
                Throw New Exception("Unable to read the application name")
        End Select

        'Load up application version
        Try
            ' The first version element anywhere in the document supplies the value. If that
            ' element is missing, the failure surfaces as the generic message below.
            applicationVersion = func_GetSingleXMLNodeValue(myDoc, "version")
        Catch ex As Exception
            Throw New Exception("Unable to read the application version")
        End Try

        Dim myXmlNode As XmlNode
        Dim nodeValue As String
        Dim dmDDUpdate As DMDDUpdate

        ' Each update element's text serves both as the DMDDUpdate argument and as the collection
        ' key, so two update elements with the same text make Collection.Add throw on the
        ' duplicate key.
        For Each myXmlNode In (myDoc.SelectNodes("//update"))
            nodeValue = myXmlNode.InnerText


            'Create update object for this update
            dmDDUpdate = New DMDDUpdate(strAppCode, nodeValue)

            'Add to list of updates
            updateList.Add(dmDDUpdate, nodeValue)

        Next


    End Sub

    Private Function func_GetSingleXMLNodeValue(ByVal xmlParent As XmlNode, ByVal nodeName As String) As String
        Dim foundNode As XmlNode = Nothing
        If (foundNode Is Nothing) Then
            ' Because the XPath starts with "//", the search covers the whole document from its
            ' root, whichever node is passed in.
            foundNode = xmlParent.SelectSingleNode("//" & nodeName)
        End If
        Return foundNode.InnerText
    End Function

End Class
End Namespace
