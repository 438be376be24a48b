' Holds a dictionary of ConfigSetting objects and moves their values between them and an
' AppConfig.xml file whose path is built from an application code under the Common Files folder.
' Callers register settings with addSetting first, because loadFromXml only fills settings whose
' names are already in the dictionary and skips the rest. saveToXmlFile writes every registered
' setting through getXml, so entries in the file that were never registered are not written back.
' The database helpers fetch the setting named "DATABASE" and ask it for its active or matching
' connection settings.
Imports System
Imports System.Collections
Imports System.Xml
Imports System.IO
Imports System.Collections.Generic

Namespace ConfigurationManager


Public Class ConfigController
    ''' <summary>
    ''' Keyed by each setting's Name. addSetting uses Add, so registering a second setting with the
    ''' same name raises an exception.
    ''' </summary>
    Protected settingList As New Generic.Dictionary(Of String, ConfigSetting)
    ''' <summary>
    ''' Full path of AppConfig.xml. It is set once in the constructor and used by every check, load
    ''' and save.
    ''' </summary>
    Protected fileLocation As String

    ''' <summary>
    ''' Only the code "CEG3" gets its own folder segment. Every other code, including an empty one,
    ''' resolves under the shared segment.
    ''' </summary>
    Sub New(ByVal strAppCode As String)
        'Configure the application configuration file location
        If (strAppCode = "CEG3") Then
            'LanroRex has a different folder structure
            fileLocation = ConfigController.ConfigRootPath & "\LanroRex\" & strAppCode & "\ConfigurationInformation\AppConfig.xml"
        Else
            ' Example: root "C:\Program Files (x86)\Common Files" and code "CM2E" give "C:\Program
            ' Files (x86)\Common Files\priritra\CM2E\ConfigurationInformation\AppConfig.xml".
            fileLocation = ConfigController.ConfigRootPath & "\priritra\" & strAppCode & "\ConfigurationInformation\AppConfig.xml"
        End If
        ' Echoes the resolved path and the current time to the console, so each instance logs
        ' where it will read and write.
        Console.WriteLine("Settings File Location: " & fileLocation & " :" & Now().ToString)
    End Sub

    ''' <summary>
    ''' Computed on every access, so the result follows the state of the disk at the time of the
    ''' call.
    ''' </summary>
    Public Shared ReadOnly Property ConfigRootPath() As String
        Get
            'Check which directory to use
            'There is the possiblity of using a 32bit application running under WOW64 on a 64bit machine
            'To cope with this we check Path.
            Dim rootPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            ' A sibling folder named with " (x86)" wins when it exists. Example: "C:\Program
            ' Files" with "C:\Program Files (x86)" present gives "C:\Program Files (x86)\Common
            ' Files"; without that folder the result is "C:\Program Files\Common Files".
            If Directory.Exists(rootPath & " (x86)") Then
                rootPath = rootPath & " (x86)"
            End If
            Return rootPath & "\Common Files"
        End Get
    End Property

    Public Sub addSetting(ByVal mySetting As ConfigSetting)
        settingList.add(mySetting.Name, mySetting)
    End Sub

    ''' <summary>
    ''' Returns true only when the file exists and parses as XML. A missing file, an unreadable file
    ''' or malformed XML all give false, because any exception is swallowed and rv keeps its initial
    ''' value.
    ''' </summary>
    Public Function CheckFileLoad() As Boolean

        Dim rv As Boolean = False
        Try

            Dim File As New FileInfo(fileLocation)
            If (File.Exists) Then
                Dim doc As XmlDocument = New XmlDocument()
                doc.Load(fileLocation)
                rv = True
            End If

        Catch ex As Exception
        End Try

        Return rv
    End Function

    ''' <summary>
    ''' Unlike CheckFileLoad, an existing file that fails to parse lets the exception from Load
    ''' reach the caller.
    ''' </summary>
    Public Sub loadFromXml()
        'First check to see if there is an xml
        Dim File As New FileInfo(fileLocation)
        If (File.Exists) Then
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(fileLocation)

            'Loop through all settings and parse
            Dim settingNode As XmlNode
            ' Setting elements are matched at any depth, not only directly under the root.
            For Each settingNode In (doc.SelectNodes("//Setting"))
                Dim strName As String = ""
                Dim strValue As String = ""
                Dim strValueText As String = ""
                Dim strKey As String = ""
                ' Child names are compared case-insensitively. A missing Name, Value or Key child
                ' leaves that part as an empty string, and a repeated child overwrites the earlier
                ' one.
                For Each elementNode As XmlNode In settingNode.ChildNodes
                    Select Case elementNode.Name.ToUpper
                        Case "NAME"
                            strName = elementNode.InnerXml
                        Case "VALUE"
                            strValue = elementNode.InnerXml
                            ' Both forms are kept and ApplySetting picks one by ValueIsXml.
                            ' <Value>a &amp; b</Value> gives InnerXml "a &amp; b" and InnerText "a
                            ' & b".
                            strValueText = elementNode.InnerText
                        Case "KEY"
                            strKey = elementNode.InnerXml
                    End Select
                Next
                ' Each Setting is applied as soon as it is read, so when two Setting elements
                ' share a name, the last one's value and key remain.
                ApplySetting(strName, strValue, strValueText, strKey)
            Next
        Else
            'Otherwise file doesnt exist so clear out all settings
            For Each mySetting As ConfigSetting In settingList.Values
                ' The Key setter also replaces the setting's authorisation object, so clearing it
                ' here rebuilds that object too.
                mySetting.Key = ""
                mySetting.Value = ""
            Next
        End If
    End Sub

    Public Function getXml() As XmlDocument

        Dim myXml As New XmlDocument

        ' Builds a fresh document on each call, with a Config root and one Setting child per
        ' registered setting.
        myXml.LoadXml("<Config></Config>")

        For Each mySetting As ConfigSetting In settingList.Values
            Dim mySettingNode As XmlNode
            mySettingNode = myXml.DocumentElement.AppendChild(myXml.CreateNode(XmlNodeType.Element, "Setting", ""))

            Dim nameNode, valueNode, keyNode As XmlNode
            nameNode = mySettingNode.AppendChild(myXml.CreateNode(XmlNodeType.Element, "Name", ""))
            nameNode.InnerText = mySetting.Name
            valueNode = mySettingNode.AppendChild(myXml.CreateNode(XmlNodeType.Element, "Value", ""))
            ' An XML-valued setting is written as markup, so its value must be a well-formed
            ' fragment or the InnerXml assignment throws. Other values are escaped as text.
            If (mySetting.ValueIsXml) Then
                valueNode.InnerXml = mySetting.Value
            Else
                valueNode.InnerText = mySetting.Value
            End If
            ' A Key element is written only for a non-empty key. loadFromXml reads a missing Key
            ' as an empty string, so the save and load round trip keeps the same key.
            If (Not mySetting.Key Is Nothing) AndAlso (mySetting.Key.Length > 0) Then
                keyNode = mySettingNode.AppendChild(myXml.CreateNode(XmlNodeType.Element, "Key", ""))
                keyNode.InnerText = mySetting.Key
            End If
        Next

        Return myXml

    End Function

    Public Sub saveToXmlFile()
        Dim myXml As XmlDocument = getXml()
        ' Overwrites the file at fileLocation. The folder must already exist, because Save does
        ' not create it.
        myXml.Save(fileLocation)

    End Sub

    Private Sub ApplySetting(ByVal strName As String, ByVal strValue As String, ByVal strValueText As String, ByVal strKey As String)
        ' Names that were never registered through addSetting are skipped without error. The
        ' lookup is case-sensitive, because the dictionary uses the default string comparer.
        If Me.settingList.ContainsKey(strName) Then
            Dim mySetting As ConfigSetting = Me.settingList.Item(strName)
            If (mySetting.ValueIsXml) Then
                mySetting.Value = strValue
            Else
                mySetting.Value = strValueText
            End If
            mySetting.Key = strKey
        End If
    End Sub

    Public Function getSetting(ByVal strSettingName As String) As ConfigSetting
        If (Me.settingList.ContainsKey(strSettingName)) Then
            Return Me.settingList.Item(strSettingName)
        Else
            ' Returns Nothing for an unknown name rather than throwing, so callers must check the
            ' result or use hasSetting first.
            Return Nothing
        End If
    End Function

    Public Function hasSetting(ByVal strSettingName As String) As Boolean
        Return Me.settingList.ContainsKey(strSettingName)
    End Function

    Public Function GetDatabasesTagsForProcessing() As String()
        Dim theSetting As DatabaseSettings = getSetting("DATABASE")
        Dim result As New List(Of String)
        ' The TypeOf test is false for Nothing as well, so a missing DATABASE setting yields an
        ' empty array.
        If (TypeOf theSetting Is DatabaseSettings) Then
            Dim ds2 As DbConnectionSettings
            For Each ds2 In (DirectCast(theSetting, DatabaseSettings).GetActiveDatabases())
                result.Add(ds2.Key)
            Next
        End If
        Return result.ToArray()
    End Function

    Friend Function GetDatabaseTag(ByVal EntityTag As String) As DbConnectionSettings
        Dim theSetting As DatabaseSettings = getSetting("DATABASE")
        Dim result As New List(Of String)
        If (TypeOf theSetting Is DatabaseSettings) Then
            ' Without a DATABASE setting of that type, the method falls through and returns
            ' Nothing.
            Return DirectCast(theSetting, DatabaseSettings).FindDatabase(EntityTag)
        End If
        Return Nothing
    End Function

End Class
End Namespace
