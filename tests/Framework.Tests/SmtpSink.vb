''' <summary>
''' A loopback SMTP server for tests: it listens on 127.0.0.1 (port 25, the port SmtpClient uses for
''' wf_prefs.smtp_server), speaks just enough SMTP for System.Net.Mail (EHLO/HELO, AUTH LOGIN and
''' PLAIN, MAIL, RCPT, DATA, RSET, NOOP, QUIT) and records each message. With Reject set it refuses
''' every sender, so SmtpClient.Send fails.
''' </summary>
Public NotInheritable Class SmtpSink
    Implements IDisposable

    Public Const Host As String = "127.0.0.1"

    ''' <summary>One message as the client sent it.</summary>
    Public NotInheritable Class Message
        Public From As String
        Public ReadOnly Recipients As New List(Of String)
        Public AuthUser As String
        Public AuthPassword As String
        Public Data As String = ""

        ''' <summary>The value of the first header of that name, or Nothing.</summary>
        Public Function Header(ByVal name As String) As String
            ' Headers end at the first empty line. Lines after it belong to the body and are never
            ' searched.
            For Each line As String In Data.Split(New String() {vbCrLf}, StringSplitOptions.None)
                If line = "" Then Exit For
                ' The match needs the name followed directly by a colon, ignoring case. For
                ' example, "Subject: Hi" gives "Hi" for the name "subject".
                If line.StartsWith(name & ":", StringComparison.OrdinalIgnoreCase) Then Return line.Substring(name.Length + 1).Trim()
            Next
            Return Nothing
        End Function

        ''' <summary>The text after the headers.</summary>
        Public ReadOnly Property Body() As String
            Get
                Dim at As Integer = Data.IndexOf(vbCrLf & vbCrLf)
                ' Adding 4 skips the CRLF CRLF separator. A message with no blank line has an
                ' empty body.
                Return If(at < 0, "", Data.Substring(at + 4))
            End Get
        End Property
    End Class

    Private ReadOnly _listener As Net.Sockets.TcpListener
    Private ReadOnly _messages As New List(Of Message)
    Public Reject As Boolean

    ''' <summary>Waits up to 20 seconds for the port, which another test may hold for a moment.</summary>
    Public Sub New(Optional ByVal port As Integer = 25)
        ' After 80 failed attempts at 250 ms each (20000 ms), the When filter turns false and the
        ' SocketException escapes the constructor.
        Dim waited As Integer = 0
        Do
            Try
                _listener = New Net.Sockets.TcpListener(Net.IPAddress.Parse(Host), port)
                _listener.Start()
                Exit Do
            Catch ex As Net.Sockets.SocketException When waited < 20000
                Threading.Thread.Sleep(250)
                waited += 250
            End Try
        Loop
        Dim accepter As New Threading.Thread(AddressOf AcceptLoop)
        ' A background thread does not keep the test process alive once the tests finish.
        accepter.IsBackground = True
        accepter.Start()
    End Sub

    ''' <summary>The messages received so far.</summary>
    Public ReadOnly Property Messages() As List(Of Message)
        Get
            SyncLock _messages
                ' This returns a copy taken under the lock, so callers can iterate it while
                ' session threads keep adding messages.
                Return New List(Of Message)(_messages)
            End SyncLock
        End Get
    End Property

    ''' <summary>The messages addressed (To or Cc) to the address.</summary>
    Public Function MessagesTo(ByVal address As String) As List(Of Message)
        ' Matching compares each message's RCPT TO addresses exactly and case-sensitively.
        Return Messages.FindAll(Function(m) m.Recipients.Contains(address))
    End Function

    Private Sub AcceptLoop()
        Try
            Do
                ' This call blocks until a client connects. Dispose stops the listener, which
                ' makes the call throw and ends the loop.
                Dim client As Net.Sockets.TcpClient = _listener.AcceptTcpClient()
                ' Each connection gets its own thread, so several clients can be served at once.
                Dim session As New Threading.Thread(Sub() Serve(client))
                session.IsBackground = True
                session.Start()
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(ByVal client As Net.Sockets.TcpClient)
        Using client
            Dim stream As Net.Sockets.NetworkStream = client.GetStream()
            Dim reader As New IO.StreamReader(stream, Text.Encoding.ASCII)
            Dim writer As New IO.StreamWriter(stream, Text.Encoding.ASCII)
            writer.NewLine = vbCrLf
            ' AutoFlush sends each reply as soon as it is written. Without it, the client would
            ' wait on replies still held in the buffer.
            writer.AutoFlush = True
            ' A Message exists before any MAIL FROM, so an RCPT TO that arrives first still has
            ' somewhere to go.
            Dim current As New Message()
            Dim user As String = Nothing
            Dim password As String = Nothing
            writer.WriteLine("220 " & Host & " test sink")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                ' Only the uppercase copy is used for matching. Addresses and credentials are
                ' taken from the original line so their case is kept.
                Dim verb As String = line.ToUpperInvariant()
                If verb.StartsWith("EHLO") Then
                    ' The "250-" prefix marks a continuation line. The final "250 " line ends the
                    ' EHLO reply and advertises both AUTH mechanisms.
                    writer.WriteLine("250-" & Host)
                    writer.WriteLine("250 AUTH LOGIN PLAIN")
                ElseIf verb.StartsWith("HELO") Then
                    writer.WriteLine("250 " & Host)
                ElseIf verb.StartsWith("AUTH LOGIN") Then
                    writer.WriteLine("334 VXNlcm5hbWU6")
                    ' The client's reply to the first 334 challenge is kept as the user name, and
                    ' the reply to the second as the password.
                    user = Decode(reader.ReadLine())
                    writer.WriteLine("334 UGFzc3dvcmQ6")
                    password = Decode(reader.ReadLine())
                    writer.WriteLine("235 2.7.0 Authentication successful")
                ElseIf verb.StartsWith("AUTH PLAIN") Then
                    ' The offset 10 is the length of "AUTH PLAIN". When no initial response
                    ' follows it, an empty 334 asks for the response on the next line.
                    Dim initial As String = line.Substring(10).Trim()
                    If initial = "" Then
                        writer.WriteLine("334 ")
                        initial = reader.ReadLine()
                    End If
                    Dim parts() As String = Decode(initial).Split(ChrW(0))
                    ' The decoded value is split on NUL characters, and the last two parts are
                    ' taken. This gives the user and password whether or not an authorisation
                    ' identity comes first.
                    user = parts(parts.Length - 2)
                    password = parts(parts.Length - 1)
                    writer.WriteLine("235 2.7.0 Authentication successful")
                ElseIf verb.StartsWith("MAIL FROM:") Then
                    ' The current message is left as it is, so the rejected sender is never
                    ' recorded and the client's Send fails.
                    If Reject Then
                        writer.WriteLine("554 5.7.1 Rejected by the test sink")
                    Else
                        current = New Message()
                        current.From = Address(line.Substring(10))
                        ' The credentials from this session's AUTH are copied onto every message
                        ' sent after it.
                        current.AuthUser = user
                        current.AuthPassword = password
                        writer.WriteLine("250 OK")
                    End If
                ElseIf verb.StartsWith("RCPT TO:") Then
                    current.Recipients.Add(Address(line.Substring(8)))
                    writer.WriteLine("250 OK")
                ElseIf verb = "DATA" Then
                    writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim data As New Text.StringBuilder()
                    Do
                        Dim dataLine As String = reader.ReadLine()
                        ' A line holding only a dot ends the data. A line that starts with a dot
                        ' has that first dot removed, restoring the text the client escaped.
                        If dataLine Is Nothing OrElse dataLine = "." Then Exit Do
                        If dataLine.StartsWith(".") Then dataLine = dataLine.Substring(1)
                        ' CRLF is added back after every line, so Header and Body can split on it.
                        data.Append(dataLine).Append(vbCrLf)
                    Loop
                    current.Data = data.ToString()
                    SyncLock _messages
                        _messages.Add(current)
                    End SyncLock
                    ' A fresh Message ensures that recipients of the next transaction are not
                    ' added to the one just stored.
                    current = New Message()
                    writer.WriteLine("250 OK queued")
                ElseIf verb = "QUIT" Then
                    writer.WriteLine("221 Bye")
                    Exit Do
                Else
                    ' RSET, NOOP and anything else.
                    writer.WriteLine("250 OK")
                End If
            Loop
        End Using
    End Sub

    Private Shared Function Decode(ByVal base64 As String) As String
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64.Trim()))
    End Function

    Private Shared Function Address(ByVal path As String) As String
        ' "<a@b> SIZE=10" gives "a@b": the leading angle bracket is dropped, and everything from
        ' ">" onward is cut off.
        Return path.Trim().TrimStart("<"c).Split(">"c)(0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
    End Sub

End Class
