''' <summary>
''' Turns one XML update element into a description of a schema or data change tagged with a
''' version. The constructor dispatches on each child's name: commandtype and objecttype are
''' upper-cased and mapped to enums, throwing on unknown values; values, key, columns and sql keep
''' the node itself; defaultvalue also checks for a quoted="true" attribute; triggers flattens each
''' grandchild into a NamePair of its parent's name and its text. Other children's inner XML goes
''' into Parameters keyed by element name, the first kept. GetParameter yields an empty string for
''' absent names; GetTriggerValues gathers all values under one trigger name.
''' </summary>
Friend Class DatabaseUpdate

    Friend Guid As String = ""
    Public Version As String
    Friend CommandType As UpdateAction
    Friend ObjectType As NodeKind
    Friend TableName As String = "notablename" & System.Guid.NewGuid().ToString()
    Friend ColumnName As String
    Friend NewName As String
    Friend IndexName As String
    Friend Fields As New Collection()
    Protected Friend Parameters As New Collection()
    Friend ColumnsNode As System.Xml.XmlNode
    Friend KeyNode As System.Xml.XmlNode
    Friend ValuesNode As System.Xml.XmlNode
    Friend HasDefaultValue As Boolean = False
    Friend DefaultValue As String = ""
    Friend DefaultValueQuoted As Boolean = False
    Friend Comment As String = Nothing
    Friend MaxVersion As String = "99.99.99"
    Friend MinVersion As String = "00.00.00"
    Friend SqlNode As System.Xml.XmlNode
    Friend TriggerOnly As Boolean = False
    Friend Triggers As New List(Of NamePair)

    Friend Sub New(ByVal element As System.Xml.XmlNode, ByVal p_version As String)

        Dim x, y As System.Xml.XmlNode
        Dim sCommandType As String
        Dim sObjectType As String
        Dim attrib As System.Xml.XmlAttribute

        Version = p_version
        For Each x In element.ChildNodes

            Select Case x.Name
                Case "guid"
                    Me.Guid = x.InnerText()
                Case "tablename"
                    Me.TableName = x.InnerText
                Case "columnname"
                    Me.ColumnName = x.InnerText
                Case "indexname"
                    Me.IndexName = x.InnerText
                Case "newname"
                    Me.NewName = x.InnerText
                Case "commandtype"
                    ' No overview for ContractDeleteRule.vb or SettingsEditor.vb, because their
                    ' first lines carry no number.
                    sCommandType = x.InnerText.ToUpper
                    Select Case sCommandType
                        Case "CREATE"
                            Me.CommandType = UpdateAction.CREATE
                        Case "DROP"
                            Me.CommandType = UpdateAction.DROP
                        Case "MODIFY"
                            Me.CommandType = UpdateAction.MODIFY
                        Case "RENAME"
                            Me.CommandType = UpdateAction.RENAME
                        Case Else
                            Throw New Exception("Unknown update command type """ & sCommandType & """ in version " & p_version)
                    End Select
                Case "objecttype"
                    sObjectType = x.InnerText.ToUpper
                    Select Case sObjectType
                        Case "TABLE"
                            Me.ObjectType = NodeKind.TABLE

                        Case "COLUMN"
                            Me.ObjectType = NodeKind.COLUMN

                        Case "PRIMARYKEY"
                            Me.ObjectType = NodeKind.PRIMARYKEY

                        Case "INDEX"
                            Me.ObjectType = NodeKind.INDEX

                        Case "DATA"
                            Me.ObjectType = NodeKind.DATA

                        Case "SQL"
                            Me.ObjectType = NodeKind.SQL

                        Case Else
                            Throw New Exception("Unknown update object type """ & sObjectType & """ in version " & p_version)

                    End Select
                Case ("maxversion")
                    Me.MaxVersion = x.InnerText

                Case ("minversion")
                    Me.MinVersion = x.InnerText

                Case "values"
                    Me.ValuesNode = x
                Case "key"
                    Me.KeyNode = x
                Case "defaultvalue"
                    Me.DefaultValue = x.InnerText()
                    Me.HasDefaultValue = True
                    For Each attrib In x.Attributes
                        If attrib.Name() = "quoted" And attrib.InnerText().ToUpper() = "TRUE" Then
                            Me.DefaultValueQuoted = True
                            Exit For
                        End If
                    Next attrib
                Case "columns"
                    Me.ColumnsNode = x
                Case "sql"
                    Me.SqlNode = x
                Case ("triggeronly")
                    Me.TriggerOnly = True
                Case ("triggers")
                    For Each y In x.ChildNodes
                        Dim sName As String = y.Name
                        For Each z As System.Xml.XmlNode In y.ChildNodes
                            Dim zz As New NamePair
                            zz.First = sName
                            zz.Second = z.InnerText
                            Triggers.Add(zz)
                        Next
                    Next
                Case Else

                    If Not Me.Parameters.Contains(x.Name) Then Me.Parameters.Add(x.InnerXml, x.Name)

            End Select
        Next x
    End Sub

    Friend Function GetParameter(ByVal sName As String) As String
        Try
            Return Me.Parameters(sName).ToString()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Friend Function GetTriggerValues(ByVal sTrigName As String) As String()
        Dim arrReturn As New List(Of String)

        For Each myTrigger As NamePair In Triggers
            If myTrigger.First = sTrigName Then
                arrReturn.Add(myTrigger.Second)
            End If
        Next

        Return arrReturn.ToArray

    End Function

End Class
