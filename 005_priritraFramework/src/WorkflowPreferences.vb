''' <summary>
''' Holds the workflow manager's settings from the wf_prefs table: acknowledgement URL, sender and
''' system e-mail addresses, SMTP server, notification flags and SMTP login details. Both
''' constructors call LoadPreferences, which reads the first wf_prefs row into the node and copies
''' selected values into fields. It also splits the system address list into a primary address and
''' the rest. The cached getters return those fields, while the SMTP login getters read the node's
''' values directly. ApplySmtpCredentials and the shared ConfigureSmtpClient set an SmtpClient's
''' credentials from the login settings, and OnInitialized attaches the validation rules.
''' </summary>
Friend NotInheritable Class WorkflowPreferences
    Inherits DataNode

    ''' <summary>
    ''' Set only after a row has been read. While it is False, LoadPreferences queries the table.
    ''' </summary>
    Protected _isLoaded As Boolean = False

    Protected _ackUrl As String = ""

    Protected _emailFromAddress As String = ""
    Protected _smtpServer As String = ""

    Protected _systemEmail As String = ""
    Protected _primaryEmail As String = ""
    ''' <summary>
    ''' Starts empty, so GetAdditionalEmails returns an empty array rather than Nothing when there
    ''' is no row or only one address.
    ''' </summary>
    Protected _additionalEmails() As String = New String() {}

    Protected _emailOnSuccess As Boolean = False
    Protected _emailOnError As Boolean = False

    Public Sub New(ByVal connection As DbConnectionSettings)
        MyBase.New(connection)
        LoadPreferences(False)
    End Sub
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal forceReload As Boolean)
        MyBase.New(connection)
        LoadPreferences(forceReload)
    End Sub

    Public Overrides Function GetKind() As String
        Return "Workflow Preferences"
    End Function

    Protected Sub LoadPreferences(ByVal forceReload As Boolean)
        State = RecordState.DataBase
        ' The cached branch writes the stored fields back as node values and returns without
        ' querying. forceReload skips this branch.
        If Me._isLoaded = True And forceReload = False Then
            SetValue("ack_url", _ackUrl)
            SetValue("email_from_addr", _emailFromAddress)
            SetValue("smtp_server", _smtpServer)
            SetValue("system_email", _systemEmail)


            If _emailOnSuccess = True Then
                SetValue("email_onsuccess", "Y")
            Else
                SetValue("email_onsuccess", "N")
            End If
            If _emailOnError = True Then
                SetValue("email_onerror", "Y")
            Else
                SetValue("email_onerror", "N")
            End If
            Exit Sub
        End If

        Dim query As New QueryBuilder(Owner)
        ' The connection stays open for the reader and is closed in Finally, even when reading
        ' throws.
        query.EnableKeepConnection()
        query.AddSelectColumn("*")

        query.SetFrom("wf_prefs")

        Try

            Dim reader As System.Data.IDataReader = query.ExecuteReader
            ' Only the first row is used. With no row, every field keeps its default and _isLoaded
            ' stays False.
            If reader.Read Then
                LoadFromReader(reader)
                ' The loaded values are copied into fields so a later cached load can restore
                ' them.
                _ackUrl = Me.GetText("ack_url")
                _emailFromAddress = Me.GetText("email_from_addr")
                _smtpServer = Me.GetText("smtp_server")
                Dim emails As String = Me.GetText("system_email")

                ' A system_email of "A, B ,C" gives primary A and additional {B, C}. An empty
                ' value splits to one empty part, so the primary is empty and the list stays
                ' empty.
                Dim parts() As String = emails.Split(",".ToCharArray)
                If parts.Length > 0 Then
                    _primaryEmail = parts(0).Trim
                End If

                Dim others As New List(Of String)()

                For i As Integer = 1 To parts.Length - 1
                    others.Add(parts(i).Trim)
                Next
                _additionalEmails = others.ToArray

                ' A flag is True only for exactly Y, and a missing value counts as False.
                If HasNamedValue("email_onsuccess") = True Then
                    _emailOnSuccess = CBool(GetRawValue("email_onsuccess").ToString = "Y")
                Else
                    _emailOnSuccess = False
                End If

                If HasNamedValue("email_onerror") = True Then
                    _emailOnError = CBool(GetRawValue("email_onerror").ToString = "Y")
                Else
                    _emailOnError = False
                End If

                _isLoaded = True
            End If
        Finally
            query.CloseConnection()
        End Try

    End Sub

    Public Function GetEmailFromAddress() As String
        Return _emailFromAddress
    End Function


    Public Function GetAckUrl() As String
        Return _ackUrl
    End Function

    Public Function GetSmtpServer() As String
        Return _smtpServer
    End Function


    Public Function GetPrimaryEmail() As String
        Return _primaryEmail
    End Function


    Public Function GetAdditionalEmails() As String()
        Return _additionalEmails
    End Function


    Public Function IsEmailOnSuccess() As Boolean
        Return _emailOnSuccess
    End Function

    Public Function IsEmailOnError() As Boolean
        Return _emailOnError
    End Function

    ''' <summary>
    ''' Unlike the cached getters, these read the node's current values on every call.
    ''' </summary>
    Public Function IsSmtpLoginRequired() As Boolean

        Return CBool(GetText("smtp_login_required") = "Y")

    End Function
    Public Function GetSmtpLoginUserId() As String
        Return GetRawValue("smtp_login_userid").ToString
    End Function
    Public Function GetSmtpLoginPassword() As String

        Return GetRawValue("smtp_login_password").ToString

    End Function
    Public Function GetSmtpLoginDomain() As String

        Return GetRawValue("smtp_login_domain").ToString

    End Function

    Protected Overrides Function GetItemName() As String
        Return "wf_prefs"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return "Preferences for the Workflow Manager"
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim parts(-1) As String
        Return parts
    End Function


    Public Overrides Sub OnInitialized()

        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_prefs", "ack_url")))

        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_prefs", "email_from_addr")))
        ' The from address is checked with _splitAddresses False, and system_email with it True,
        ' matching its use as a comma-separated list.
        Dim fromValidator As New EmailListValidator(Me, DataNode.QualifyWithHash("wf_prefs", "email_from_addr"))
        fromValidator._splitAddresses = False
        AddListEntry(fromValidator)

        Dim systemValidator As New EmailListValidator(Me, DataNode.QualifyWithHash("wf_prefs", "system_email"))
        systemValidator._splitAddresses = True
        AddListEntry(systemValidator)

        AddListEntry(New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_prefs", "smtp_server")))

        Dim userIdColumn As String = "smtp_login_userid"
        Dim userIdRule As New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_prefs", userIdColumn))
        Dim passwordColumn As String = "smtp_login_password"
        Dim passwordRule As New RequiredFieldRule(Me, DataNode.QualifyWithHash("wf_prefs", passwordColumn))
        ' Each chain applies its required-field rule only when smtp_login_required equals Y, so
        ' the user id and password may be blank when no login is used.
        Dim loginFilter As New ColumnFilter(DataNode.QualifyWithHash("wf_prefs", "smtp_login_required"), FieldKind.Equals, "Y")
        AddListEntry(New RecordFilterChain(Me, userIdRule, loginFilter))
        AddListEntry(New RecordFilterChain(Me, passwordRule, loginFilter))



    End Sub

    ''' <summary>
    ''' Without login the client sends no credentials (Mono has no Windows default credentials and
    ''' its SmtpClient refuses UseDefaultCredentials = True). With login, the domain is passed only
    ''' when it is non-empty.
    ''' </summary>
    Public Sub ApplySmtpCredentials(ByVal client As System.Net.Mail.SmtpClient)
        If Me.IsSmtpLoginRequired = False Then
            client.Credentials = Nothing
        Else
            ' UseDefaultCredentials is set before Credentials because its setter replaces the
            ' Credentials value.
            client.UseDefaultCredentials = False
            Dim domain As String = GetSmtpLoginDomain()
            If String.IsNullOrEmpty(domain) = True Then
                client.Credentials = New System.Net.NetworkCredential(GetSmtpLoginUserId, GetSmtpLoginPassword)
            Else
                client.Credentials = New System.Net.NetworkCredential(GetSmtpLoginUserId, GetSmtpLoginPassword, domain)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Uses the same credential logic as ApplySmtpCredentials, but for any DataNode holding these
    ''' columns, read through GetText. A login value other than Y falls through to clearing the
    ''' credentials.
    ''' </summary>
    Public Shared Sub ConfigureSmtpClient(ByVal source As DataNode, ByRef client As System.Net.Mail.SmtpClient)
        Dim loginRequired As Boolean = CBool(source.GetText("smtp_login_required") = "Y")
        Dim userId As String = source.GetText("smtp_login_userid")
        Dim password As String = source.GetText("smtp_login_password")
        Dim domain As String = source.GetText("smtp_login_domain")
        If loginRequired = True Then
            client.UseDefaultCredentials = False
            If String.IsNullOrEmpty(domain) Then
                client.Credentials = New System.Net.NetworkCredential(userId, password)
            Else
                client.Credentials = New System.Net.NetworkCredential(userId, password, domain)
            End If
            Exit Sub
        End If
        client.Credentials = Nothing


    End Sub
End Class
