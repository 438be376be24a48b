''' <summary>
''' Represents one contract (a cm_contract row) as the source of a reminder email and builds that
''' email's HTML or plain-text body. The expected call order is SetReminder
''' (IScriptGenerator.AddLog), SetCurrentEvent (AddErrorHandler) and optionally AddProgressHandler.
''' SetReminder loads the contract and attaches the role and role-type child lists. SetCurrentEvent
''' supplies the schedule event. BuildCreateScript and BuildDropScript read _reminder and _schedule
''' directly, and the role lookups read the child lists that SetReminder adds. GetCount and
''' GetFieldNameAt let a caller step through the contract's user roles, and the other role methods
''' turn a role key into a target name, key, address, format, permission or recipient kind.
''' </summary>
Friend NotInheritable Class ContractReminder
    Inherits DataNode
    Implements IScriptGenerator

    ''' <summary>
    ''' The reminder definition set by SetReminder; it supplies the schedule type, the reminder
    ''' texts, the reminder type and the reminder reference.
    ''' </summary>
    Protected _reminder As ScheduleEntity
    ''' <summary>
    ''' The scheduled event set by SetCurrentEvent; it supplies the event date, the acknowledgment
    ''' status and due date, the event id and any escalation source.
    ''' </summary>
    Protected _schedule As WorkflowScheduleEvent
    ''' <summary>
    ''' Optional rules set by AddProgressHandler; only GetDatabaseName reads them, and it falls back
    ''' to a fixed name when this is Nothing.
    ''' </summary>
    Protected _settings As AccessRules

    ''' <summary>
    ''' Loads the contract with the given id through the master connection. If no row matches, the
    ''' node keeps whatever DataNode's constructor left in it, and no error is raised.
    ''' </summary>
    Public Sub New(ByVal pMaster As DbConnectionSettings, ByVal pContractID As Integer)
        MyBase.New(pMaster)

        Dim lContractReader As IDataReader
        Dim lCommand As New QueryBuilder(pMaster)

        lContractReader = lCommand.ReadByNumber("cm_contract", "contract_id", pContractID)
        If lContractReader.Read() = True Then
            LoadFromReader(lContractReader)
        End If
        ' The reader is closed on both paths, but only if ReadByNumber and Read do not throw.
        lContractReader.Close()
    End Sub

    Protected Overrides Function GetItemName() As String
        GetItemName = "cm_contract"
    End Function

    ''' <summary>
    ''' Returns the title followed by the configured database name when the reminder targets a
    ''' contact follower (see IsValid); otherwise it returns the title followed by the decoded other
    ''' party. IsValid dereferences _reminder, so this needs SetReminder to have been called first.
    ''' </summary>
    Public Overrides Function GetSourceTag() As String
        If IsValid() = True Then
            GetSourceTag = GetText("title") + " - " + GetDatabaseName()
        Else
            GetSourceTag = GetText("title") + " - " + GetDecodedString("other_party_id")
        End If
    End Function

    Public Overrides Function GetPathParts() As String()
        ' A one-element key list; the contract is identified by contract_id alone.
        Dim lKeys(0) As String

        lKeys(0) = "contract_id"

        GetPathParts = lKeys
    End Function

    Public Overrides Function GetKind() As String
        Return "Contract"
    End Function

    ''' <summary>
    ''' These three adapters map IScriptGenerator onto the DataNode overrides, so the interface sees
    ''' the same name, keys and description as the base class.
    ''' </summary>
    Public Function GetName() As String Implements IScriptGenerator.GetName
        GetName = GetItemName()
    End Function

    Public Function GetColumnNames() As String() Implements IScriptGenerator.GetColumnNames
        GetColumnNames = GetPathParts()
    End Function

    Public Function GetDescription() As String Implements IScriptGenerator.GetDescription
        GetDescription = GetSourceTag()
    End Function

    ''' <summary>
    ''' Must be called before BuildCreateScript, which reads _schedule without a Nothing check.
    ''' </summary>
    Public Sub SetCurrentEvent(ByVal pEvent As WorkflowScheduleEvent) Implements IScriptGenerator.AddErrorHandler
        Me._schedule = pEvent
    End Sub

    ''' <summary>
    ''' Builds the full reminder body in HTML when pHTML is True and in plain text otherwise. The
    ''' sections are a heading, the event sentence, an optional escalation note, the acknowledgment
    ''' instructions, the message text, the contract details and the footer. Values from the
    ''' database pass through EncodeText so they are HTML-escaped in HTML mode. pReminderType picks
    ''' the wording for outside recipients (OtherParty or Contact) or for internal ones.
    ''' </summary>
    Public Function BuildCreateScript(ByVal pHTML As Boolean, ByVal pReminderType As FormItem) As String Implements IScriptGenerator.BuildCreateScript
        Dim lStringBuilder As System.Text.StringBuilder
        Dim lPrimaryContract As Boolean
        Dim lSecondaryText As Boolean

        ' For example, Contact sets both flags, OtherParty sets only this one, User sets only the
        ' secondary flag, and any other value sets neither.
        lPrimaryContract = (pReminderType = FormItem.OtherParty Or pReminderType = FormItem.Contact)
        ' Selects secondary_text for the message body, but only if the reminder actually has that
        ' value.
        lSecondaryText = (pReminderType = FormItem.Contact Or pReminderType = FormItem.User)

        lStringBuilder = New System.Text.StringBuilder(2000)

        ' An inline style block, because email clients usually ignore external stylesheets. The
        ' classes and ids here match the elements written further down.
        If pHTML = True Then
            lStringBuilder.AppendLine("<html><head><style>")

            lStringBuilder.AppendLine("body { " & _
                "font-family: Calibri,Verdana,Arial,sans-serif; width:auto" & _
                "}")

            lStringBuilder.AppendLine("h2{color:#027CC5;}")

            lStringBuilder.AppendLine(".poweredby {" & _
                "text-align: center; " & _
                "background-color: #027CC5; " & _
                "padding: 5px; " & _
                "font-size: 11pt; " & _
                "font-weight: bold; " & _
                "margin: 0; " & _
                "color:#FFFFFF; " & _
                "}")
            lStringBuilder.AppendLine(".poweredby a{color:#FFFFFF; }")
            lStringBuilder.AppendLine("#aboutthismessage a{color:#027CC5; }")
            lStringBuilder.AppendLine(".escalation { " & _
                "color: red; " & _
                "font-weight: bold; " & _
                "text-decoration: underline;" & _
                "}")

            lStringBuilder.AppendLine("div#tryit {" & _
                "text-align: center; " & _
                "color: #333333; " & _
                "background-color: #EEEEEE; " & _
                "padding: 5px; " & _
                "font-size: 12px;  " & _
                "font-weight: bold; " & _
                "margin: 0; " & _
                "}")
            lStringBuilder.AppendLine("div#tryit a{color: #E77D0A; font-weight:bold; }")

            lStringBuilder.AppendLine(".unsubscribe { " & _
                "font-size: 9px; " & _
                "}")

            lStringBuilder.AppendLine("</style>")
            lStringBuilder.AppendLine("</head>")
            lStringBuilder.AppendLine("<body>")
        End If

        If pHTML = True Then
            lStringBuilder.AppendLine("<div id=""aboutthismessage"">")
            lStringBuilder.Append("<h2>")
        End If

        ' Outside recipients see the configured database name as the sender, while internal ones
        ' see the fixed system wording.
        If lPrimaryContract = True Then
            lStringBuilder.Append("This is a courtesy message from " & GetDatabaseName())
        Else
            lStringBuilder.Append("This is a system generated reminder from ")
            lStringBuilder.Append("the LanroRex system")
        End If

        If pHTML = True Then
            lStringBuilder.Append("</h2>")
        End If

        lStringBuilder.AppendLine()
        If pHTML = True Then
            lStringBuilder.Append("<p>")
        End If

        ' The outside wording leaves out the contract number, and the internal wording includes
        ' the number and shows the title in bold in HTML.
        Select Case pReminderType
            Case FormItem.OtherParty, FormItem.Contact
                lStringBuilder.Append("This courtesy message has been sent from our contract tracking system to inform you that the contract '")
                lStringBuilder.Append(EncodeText(pHTML, GetRawValue("title")))
                lStringBuilder.Append("' has an upcoming milestone. The event '")
                lStringBuilder.Append(EncodeText(pHTML, _reminder.GetDecodedString("sched_type_id")))
                lStringBuilder.Append("' is scheduled for ")
                lStringBuilder.Append(EncodeText(pHTML, _schedule.GetDecodedString("event_date")))
                lStringBuilder.Append(".")
            Case Else
                lStringBuilder.Append("You are reminded that the event '")
                lStringBuilder.Append(EncodeText(pHTML, _reminder.GetDecodedString("sched_type_id")))
                lStringBuilder.Append("' is scheduled for ")
                lStringBuilder.Append(EncodeText(pHTML, _schedule.GetDecodedString("event_date")))
                lStringBuilder.Append(" for the contract #")
                lStringBuilder.Append(EncodeText(pHTML, GetRawValue("contract_id")))
                lStringBuilder.Append(" - ")
                If pHTML = True Then
                    lStringBuilder.Append("<b>")
                End If
                lStringBuilder.Append(EncodeText(pHTML, GetRawValue("title")))
                If pHTML = True Then
                    lStringBuilder.Append("</b>")
                End If
                lStringBuilder.Append(".")
        End Select
        If pHTML = True Then
            lStringBuilder.Append("</p>")
        End If
        lStringBuilder.AppendLine()

        'escalation information
        If _schedule.HasNamedValue("escalate_from_id") Then
            Dim lSourceEvent As WorkflowScheduleEvent
            Dim lEntry As WorkflowScheduleEvent2
            Dim lCollection As ScheduleEventQuery

            ' Looks up the events this one escalated from, using escalate_from_id as the event-id
            ' filter.
            lCollection = New ScheduleEventQuery(Owner, EntityList.QualifyListName("EscalatedFrom"), CInt(_schedule.GetRawValue("escalate_from_id")), ScheduleEventQuery.FilterField.EventId)
            lCollection.Load()
            For Each lEntry In lCollection
                lSourceEvent = CType(lEntry.GetRecord(), WorkflowScheduleEvent)
                If pHTML = True Then
                    lStringBuilder.Append("<p class=""escalation"">")
                End If
                lStringBuilder.Append("This reminder was originally sent to ")
                lStringBuilder.Append(EncodeText(pHTML, lSourceEvent.GetDecodedString("reminder_sent_to")))
                lStringBuilder.Append(" but was not acknowledged by the due date of ")
                lStringBuilder.Append(EncodeText(pHTML, lSourceEvent.GetDecodedString("reminder_ack_due")))
                If pHTML = True Then
                    lStringBuilder.AppendLine("</p>")
                Else
                    lStringBuilder.AppendLine()
                    lStringBuilder.AppendLine()
                End If
                ' Only the first source event is reported, even if the query returns several.
                Exit For
            Next
        End If

        If pHTML = True Then
            lStringBuilder.Append("<p>")
        End If

        ' Status "A" writes the acknowledgment deadline and link, and "S" writes a note that no
        ' acknowledgment is needed. Any other status leaves the paragraph empty.
        Select Case CStr(_schedule.GetRawValue("reminder_status"))
            Case "A"
                lStringBuilder.Append("This reminder must be acknowledged on or before " & EncodeText(pHTML, _schedule.GetDecodedString("reminder_ack_due")) & " by following the link below:")
                If pHTML = True Then
                    ' The href and the visible text are the same URL. For example, with event_id
                    ' 42 and Owner.Key "Main" it ends in "...&ref=42&DB=Main".
                    lStringBuilder.Append("<br/><a href=""" & GetAcknowledgmentURL() & _schedule.GetRawValue("event_id").ToString() & "&DB=" & Owner.Key & """>")
                Else
                    lStringBuilder.AppendLine()
                End If
                lStringBuilder.Append(GetAcknowledgmentURL() & _schedule.GetRawValue("event_id").ToString() & "&DB=" & Owner.Key)

                If pHTML = True Then
                    lStringBuilder.Append("</a>")
                End If
            Case "S"
                lStringBuilder.Append("This reminder does not need to be acknowledged.")
        End Select

        If pHTML = True Then
            lStringBuilder.AppendLine("</p></div>") 'end of first paragraph and of about messages section
        Else
            lStringBuilder.AppendLine()
            lStringBuilder.AppendLine()
        End If

        'start message section
        If pHTML = True Then
            lStringBuilder.Append("<div id=""message""><h2>")
        End If
        lStringBuilder.Append("Message")
        If pHTML = True Then
            lStringBuilder.AppendLine("</h2>")
            lStringBuilder.Append("<p>")
        Else
            lStringBuilder.AppendLine()
            lStringBuilder.AppendLine()
        End If

        ' Because of the secondary flag, the secondary text only reaches Contact and User
        ' recipients, and only when the reminder holds that value. Everyone else gets
        ' reminder_text.
        If lSecondaryText And _reminder.HasNamedValue("secondary_text") Then
            lStringBuilder.Append(EncodeText(pHTML, _reminder.GetText("secondary_text")))
        Else
            lStringBuilder.Append(EncodeText(pHTML, _reminder.GetText("reminder_text")))
        End If

        If pHTML = True Then
            lStringBuilder.AppendLine("</p>")
        Else
            lStringBuilder.AppendLine()
            lStringBuilder.AppendLine()
        End If

        ' The HTML details mirror the plain-text block below, but every value here is encoded.
        If pHTML = True Then
            lStringBuilder.Append("<p><b>Contract ID:</b> ")
            lStringBuilder.Append(EncodeText(pHTML, GetRawValue("contract_id")))
            lStringBuilder.AppendLine("</p>")
            lStringBuilder.Append("<p><b>Contract Title:</b><br/>")
            lStringBuilder.Append(EncodeText(pHTML, GetRawValue("title")))
            lStringBuilder.AppendLine("</p>")
            ' Internal recipients get the other party and the summary. Outside recipients get only
            ' the externally visible user-defined fields of this contract instead.
            If lPrimaryContract = False Then
                lStringBuilder.Append("<p><b>Other Party:</b><br/>")
                lStringBuilder.Append(EncodeText(pHTML, GetDecodedString("other_party_id")))
                lStringBuilder.AppendLine("</p>")
                lStringBuilder.Append("<p><b>Contract Description:</b><br/>")
                lStringBuilder.Append(EncodeText(pHTML, GetText("summary")))
                lStringBuilder.AppendLine("</p>")
            Else
                Dim lUDF As ContractText
                Dim lUDFText As ContractTextField2
                Dim lUDFCollection As ContractText2

                ' The user-defined field list is loaded fresh for each build, filtered by this
                ' contract's id.
                lUDFCollection = New ContractText2(Owner, EntityList.QualifyListName("UserDefinedFields"), CInt(GetRawValue("contract_id")))
                lUDFCollection.Load()
                For Each lUDF In lUDFCollection
                    lUDFText = CType(lUDF.GetRecord(), ContractTextField2)
                    If lUDFText.IsExternallyVisible() Then
                        ' The HTML label comes from the external_title virtual column, while the
                        ' plain-text branch labels with the decoded text_type_id instead.
                        lStringBuilder.Append("<p><b>" & EncodeText(pHTML, lUDFText.GetItemValue(QualifyVirtual("cm_contract_text", "external_title")).ToString) & ":</b><br/>")
                        lStringBuilder.Append(EncodeText(pHTML, lUDFText.GetSourceTag()))
                        lStringBuilder.AppendLine("</p>")
                    End If
                Next
            End If
        Else
            ' The plain-text branch appends raw values directly, because without HTML there is
            ' nothing to escape.
            lStringBuilder.Append(vbNewLine + vbNewLine)
            lStringBuilder.Append("CONTRACT ID: ")
            lStringBuilder.Append(GetRawValue("contract_id"))
            lStringBuilder.Append(vbNewLine + vbNewLine)
            lStringBuilder.Append("CONTRACT TITLE:")
            lStringBuilder.Append(GetRawValue("title"))
            lStringBuilder.Append(vbNewLine + vbNewLine)
            If lPrimaryContract = False Then
                lStringBuilder.Append("OTHER PARTY:")
                lStringBuilder.Append(GetDecodedString("other_party_id"))
                lStringBuilder.Append(vbNewLine + vbNewLine)
                lStringBuilder.Append("CONTRACT DESCRIPTION:")
                lStringBuilder.Append(vbNewLine + vbNewLine)
                lStringBuilder.Append(GetText("summary"))
                lStringBuilder.Append(vbNewLine + vbNewLine)
            Else
                Dim lUDF As ContractText
                Dim lUDFText As ContractTextField2
                Dim lUDFCollection As ContractText2

                lUDFCollection = New ContractText2(Owner, EntityList.QualifyListName("UserDefinedFields"), CInt(GetRawValue("contract_id")))
                lUDFCollection.Load()
                For Each lUDF In lUDFCollection
                    lUDFText = CType(lUDF.GetRecord(), ContractTextField2)
                    If lUDFText.IsExternallyVisible() Then
                        ' The label is on its own line and the field value follows on the next
                        ' line.
                        lStringBuilder.AppendLine(lUDFText.GetDecodedString("text_type_id") + ": ")
                        lStringBuilder.Append(lUDFText.GetSourceTag())
                        lStringBuilder.Append(vbNewLine + vbNewLine)
                    End If
                Next
            End If
        End If

        If pHTML = True Then
            lStringBuilder.AppendLine("</div>")
        Else
            lStringBuilder.AppendLine()
            lStringBuilder.AppendLine()
        End If

        'start uetm section
        If pHTML = True Then
            lStringBuilder.AppendLine("<div>")

            lStringBuilder.Append("<table width=""100%"" border=""0"" class=""poweredby""><tr><td>")
            lStringBuilder.Append("Email sent via LanroRex")
            lStringBuilder.AppendLine("</td>")

            ' The utm_content value tells the tracking site whether the mail went to an outside
            ' recipient (c1) or an internal one (r1).
            lStringBuilder.Append("<td><a href=""" & "http://www.tracking.example")
            If lPrimaryContract = True Then
                lStringBuilder.Append("?utm_source=ceg3&utm_medium=email&utm_content=c1&utm_campaign=ceg3")
            Else
                lStringBuilder.Append("?utm_source=ceg3&utm_medium=email&utm_content=r1&utm_campaign=ceg3")
            End If
            lStringBuilder.Append(""">")
            lStringBuilder.Append("http://www.tracking.example")
            lStringBuilder.AppendLine("</a></td>")

            lStringBuilder.Append("<td><i>""")
            lStringBuilder.Append("because your contracts are worth watching")
            lStringBuilder.AppendLine("""</i></td>")
            lStringBuilder.AppendLine("</tr></table></div>")
        Else
            lStringBuilder.AppendLine()
            lStringBuilder.AppendLine("Email sent via LanroRex | http://www.tracking.example | because your contracts are worth watching")
        End If

        ' The promotional block with the c2 tracking link and the unsubscribe note are added only
        ' for outside recipients.
        If lPrimaryContract = True Then
            If pHTML = True Then
                lStringBuilder.AppendLine("<div id=""tryit"">")
                lStringBuilder.Append("Do you think this contract is worth watching?")
                lStringBuilder.Append(" <a href=""" & "http://www.tracking.example" & "?utm_source=ceg3&utm_medium=email&utm_content=c2&utm_campaign=ceg3" & """>")
                lStringBuilder.Append("Try LanroRex for yourself by clicking here")
                lStringBuilder.AppendLine("</a>")
                lStringBuilder.AppendLine("</div>")
            Else
                lStringBuilder.AppendLine("Do you think this contract is worth watching? Try LanroRex for yourself by clicking here...http://www.tracking.example")
                lStringBuilder.AppendLine()
            End If

        End If

        If lPrimaryContract = True Then

            If pHTML = True Then
                lStringBuilder.AppendLine("<p class=""unsubscribe"">")
            End If
            lStringBuilder.Append("Unsubscribe: If you do not wish to receive further system generated emails regarding this contract please reply to this message and ask for this reminder to be disabled.")

            If pHTML = True Then
                lStringBuilder.AppendLine("</p>")
            End If
        End If
        If pHTML = True Then
            lStringBuilder.AppendLine("</body></html>")
        End If

        ' The initial 2000-character capacity is only a starting size, and the builder grows as
        ' needed.
        BuildCreateScript = lStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string, so missing values render as blank
    ''' instead of throwing. HtmlEncode escapes characters such as &lt; and &amp; so that database
    ''' text cannot break the markup.
    ''' </summary>
    Private Shared Function EncodeText(ByVal pHTML As Boolean, ByVal pValue As Object) As String
        Dim lText As String = Convert.ToString(pValue)

        If pHTML = True Then
            Return System.Net.WebUtility.HtmlEncode(lText)
        End If
        Return lText
    End Function

    ''' <summary>
    ''' Returns the client name setting from _settings when it is present, and the default phrase
    ''' otherwise, including when AddProgressHandler was never called.
    ''' </summary>
    Protected Function GetDatabaseName() As String
        Dim lName As String
        Dim lSettingName As String = New ClientNameSetting().Name

        lName = "the LanroRex Database"
        If Me._settings IsNot Nothing AndAlso Me._settings._configController.hasSetting(lSettingName) Then
            lName = _settings._configController.getSetting(lSettingName).Value
        End If

        GetDatabaseName = lName
    End Function

    ''' <summary>
    ''' Builds the acknowledgment URL prefix, which callers complete by appending the event id and
    ''' the DB key. For example, with a preference URL ending in "?" and Owner.Key "Alternative1",
    ''' the match is case-insensitive and the result is "...?cmd=acknowledge_Alternative1&amp;ref=".
    ''' The key keeps its original case. Any other key gives "...?cmd=acknowledge&amp;ref=".
    ''' </summary>
    Private Function GetAcknowledgmentURL() As String
        Dim lPreferences As New WorkflowPreferences(Owner)
        Dim lURL As String = lPreferences.GetAckUrl() & "cmd=acknowledge"
        Dim lAlt1 As Boolean

        lAlt1 = Owner.Key.ToLower() = "alternative1"

        If lAlt1 = True Or Owner.Key.ToLower() = "alternative2" Then
            lURL += "_" + Owner.Key
        End If
        lURL += "&ref="

        GetAcknowledgmentURL = lURL
    End Function

    ''' <summary>
    ''' Returns the role_type_id of the first user role whose position in ContractRoles is at or
    ''' after pReference, or "" if there is none. For example, with roles [contact, user type 5,
    ''' contact, user type 7], 0 or 1 gives "5", 2 or 3 gives "7", and 4 gives "". Positions count
    ''' every role, not only user roles.
    ''' </summary>
    Public Function GetFieldNameAt(ByVal pReference As Integer) As String Implements IScriptGenerator.GetFieldNameAt
        Dim lReference As String = ""
        Dim lCollection As EntityList
        Dim lNo As Integer
        Dim lCurrentReference As String

        lCollection = CType(GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
        lNo = 0
        lCurrentReference = ""

        For Each lRole As DataFieldBase In lCollection
            ' A role counts as a user role when it has both role_ns and role_ref and its namespace
            ' equals the hashed sec_user.user_id qualifier.
            If lRole.GetRecord().HasNamedValue("role_ns") And lRole.GetRecord().HasNamedValue("role_ref") AndAlso lRole.GetRecord().GetRawValue("role_ns").ToString() = QualifyWithHash("sec_user", "user_id") Then
                lCurrentReference = lRole.GetRecord().GetRawValue("role_type_id").ToString()
            End If
            ' lCurrentReference was set just above for this same role, so the value returned
            ' belongs to the matching role itself.
            If lNo >= pReference AndAlso (lRole.GetRecord().HasNamedValue("role_ns") And lRole.GetRecord().HasNamedValue("role_ref")) AndAlso lRole.GetRecord().GetRawValue("role_ns").ToString() = QualifyWithHash("sec_user", "user_id") Then
                lReference = lCurrentReference
                Return lReference
            End If
            lNo = lNo + 1
        Next

        Return lReference
    End Function

    ''' <summary>
    ''' Each role lookup below returns "" for an empty key. For any other key, FindRole must find a
    ''' match, because its result is used without a check.
    ''' </summary>
    Public Function GetIndexName(ByVal pRoleNo As String) As String Implements IScriptGenerator.GetIndexName
        'return the name of the current role
        If pRoleNo = "" Then Return ""

        Return FindRole(pRoleNo).GetItemValue(QualifyVirtual("workflow_target", "target_name")).ToString()
    End Function

    Public Function GetFieldName(ByVal pRoleNo As String) As String Implements IScriptGenerator.GetFieldName
        'return the reference of the current role
        If pRoleNo = "" Then Return ""

        Return FindRole(pRoleNo).GetItemValue(QualifyVirtual("workflow_target", "target_key")).ToString()
    End Function

    ''' <summary>
    ''' Looks a role up by key in the ContractRoles child list that SetReminder adds.
    ''' </summary>
    Protected Function FindRole(ByVal pReference As String) As DataNode
        Dim lCollection As EntityList

        lCollection = CType(GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)

        Return lCollection.GetByKey(pReference).GetRecord()
    End Function

    ''' <summary>
    ''' Reads the child list stored under the plain name "RoleTypes", which is not passed through
    ''' QualifyListName the way ContractRoles is.
    ''' </summary>
    Protected Function FindRoleType(ByVal pRoleNo As String) As DataNode
        Dim lCollection As EntityList

        lCollection = CType(GetItemValue("RoleTypes"), EntityList)

        Return lCollection.GetByKey(pRoleNo).GetRecord()
    End Function

    ''' <summary>
    ''' Returns the role target's email address from the workflow_target virtual columns.
    ''' </summary>
    Public Function QuoteIdentifier(ByVal pReference As String) As String Implements IScriptGenerator.QuoteIdentifier
        If pReference = "" Then Return ""

        Return FindRole(pReference).GetItemValue(QualifyVirtual("workflow_target", "email_address")).ToString()
    End Function

    ''' <summary>
    ''' Returns the role target's preferred email format from the same virtual columns.
    ''' </summary>
    Public Function GetTableName(ByVal pReference As String) As String Implements IScriptGenerator.GetTableName
        If pReference = "" Then Return ""

        Return FindRole(pReference).GetItemValue(QualifyVirtual("workflow_target", "email_format")).ToString()
    End Function

    ''' <summary>
    ''' Returns the description text of the role type with this key.
    ''' </summary>
    Public Function GetDefaultValue(ByVal pRoleNo As String) As String Implements IScriptGenerator.GetDefaultValue
        If pRoleNo = "" Then Return ""

        Return FindRoleType(pRoleNo).GetRawValue("role_type_descr").ToString()
    End Function

    ''' <summary>
    ''' True only when the target's reminders_allowed value is exactly "Y", so any other value,
    ''' including lowercase, counts as not allowed.
    ''' </summary>
    Public Function Exists(ByVal pReference As String) As Boolean Implements IScriptGenerator.Exists
        If pReference = "" Then Return False

        Return FindRole(pReference).GetItemValue(QualifyVirtual("workflow_target", "reminders_allowed")).ToString() = "Y"
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the last user role in ContractRoles, or -1 when there is
    ''' none. For the example roles [contact, user, contact, user] it is 3. A caller can loop from 0
    ''' to this value and call GetFieldNameAt at each position.
    ''' </summary>
    Public Function GetCount() As Integer Implements IScriptGenerator.GetCount
        Dim lCollection As EntityList
        Dim lRoleCount As Integer
        Dim lMaxRole As Integer

        lCollection = CType(GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
        ' Both counters start at -1, so the first role is at position 0 and an empty list yields
        ' -1.
        lMaxRole = -1
        lRoleCount = -1

        For Each lRole As DataFieldBase In lCollection
            lRoleCount = lRoleCount + 1
            If lRole.GetRecord().HasNamedValue("role_ns") And lRole.GetRecord().HasNamedValue("role_ref") AndAlso lRole.GetRecord().GetRawValue("role_ns").ToString() = QualifyWithHash("sec_user", "user_id") Then
                lMaxRole = lRoleCount
            End If
        Next

        GetCount = lMaxRole
    End Function

    ''' <summary>
    ''' Reloads the contract from the reminder's source_ref through the reminder's own connection,
    ''' replacing what the constructor loaded. It then attaches the role and role-type lists that
    ''' FindRole, FindRoleType, GetCount and GetFieldNameAt read, so it must run before any of them.
    ''' </summary>
    Public Sub SetReminder(ByVal pReminder As ScheduleEntity) Implements IScriptGenerator.AddLog
        Dim lReader As IDataReader
        Dim lDAO As QueryBuilder

        Me._reminder = pReminder
        lDAO = New QueryBuilder(pReminder.Owner)
        lReader = lDAO.ReadByNumber("cm_contract", "contract_id", CInt(_reminder.GetRawValue("source_ref")))
        If lReader.Read() = True Then
            LoadFromReader(lReader)
        End If
        lReader.Close()

        AddChild(New ContractRoleList())
        AddChild(New RoleTypeList())
    End Sub

    ''' <summary>
    ''' Registers a resolver on cm_contract.other_party_id; GetSourceTag and BuildCreateScript read
    ''' that column through GetDecodedString.
    ''' </summary>
    Public Overrides Sub OnItemAdded()
        RegisterDefinition(New OrganisationNameResolver("cm_contract", "other_party_id", "dummy"))
    End Sub

    ''' <summary>
    ''' True only for role reminders (reminder_type "R") whose role target key starts with
    ''' "CONTACT,". Every other reminder type, or an empty reminder_ref, gives False.
    ''' </summary>
    Public Function IsValid() As Boolean Implements IScriptGenerator.IsValid
        Dim lIsContactFollower As Boolean = False
        Dim lRole As String
        Dim lContractRole As String

        If _reminder.GetRawValue("reminder_type").ToString() = "R" Then
            lRole = _reminder.GetRawValue("reminder_ref").ToString()
            lContractRole = GetFieldName(lRole)
            If lContractRole.StartsWith("CONTACT,") Then
                lIsContactFollower = True
            End If
        End If

        IsValid = lIsContactFollower
    End Function

    Public Sub AddProgressHandler(ByVal pSettings As AccessRules) Implements IScriptGenerator.AddProgressHandler
        Me._settings = pSettings
    End Sub

    ''' <summary>
    ''' Always returns the constant kind name, whatever the state of the object.
    ''' </summary>
    Public Function GetSqlScript() As String Implements IScriptGenerator.GetSqlScript
        GetSqlScript = "Contract"
    End Function

    ''' <summary>
    ''' Returns the group email of the business unit whose security group matches this contract.
    ''' When the filter finds no unit or more than one, it returns "".
    ''' </summary>
    Public Function GetAccessScript() As String Implements IScriptGenerator.GetAccessScript
        Dim lGroupEmail As String
        Dim lBusUnits As BusUnitList

        lBusUnits = New BusUnitList(Owner, EntityList.QualifyListName("dummy"))
        lBusUnits.FilterBySecGroupId(GetBusUnitId())
        lBusUnits.Load()
        If lBusUnits.Count = 1 Then
            lGroupEmail = lBusUnits.GetByKey(GetBusUnitId().ToString()).GetRecord().GetText("group_email")
        Else
            lGroupEmail = ""
        End If

        GetAccessScript = lGroupEmail
    End Function

    ''' <summary>
    ''' Ignores both parameters and returns the schedule type and the source tag. For example, a
    ''' schedule type of "Renewal" and a tag of "Lease - Acme" give "Renewal: Lease - Acme".
    ''' </summary>
    Public Function BuildDropScript(ByVal pHTML As Boolean, ByVal pReminderType As FormItem) As String Implements IScriptGenerator.BuildDropScript
        BuildDropScript = _reminder.GetDecodedString("sched_type_id") & ": " & GetSourceTag()
    End Function

    ''' <summary>
    ''' Classifies a role's recipient by its namespace: contact roles give Contact, user roles give
    ''' User, and anything else, or an empty key, gives None.
    ''' </summary>
    Public Function FindItem(ByVal pReference As String) As FormItem Implements IScriptGenerator.FindItem
        Dim lModule As String

        If pReference = "" Then Return FormItem.None

        lModule = FindRole(pReference).GetRawValue("role_ns").ToString()
        Select Case lModule
            Case QualifyWithHash("co_contact", "contact_id")
                Return FormItem.Contact
            Case QualifyWithHash("sec_user", "user_id")
                Return FormItem.User
            Case Else
                Return FormItem.None
        End Select
    End Function
End Class
