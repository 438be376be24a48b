Imports System.Data.OleDb

Module DBTools

    Public Function VerifyConnection(ByVal connectionstring As String, ByVal timeoutSeconds As Integer?, ByRef message As String) As Boolean
        Dim wasSuccessful As Boolean = False

        ' The timeout is only rewritten for SQLOLEDB connection strings, and only when a value is
        ' supplied.
        If connectionstring.ToUpper.IndexOf("SQLOLEDB") >= 0 And timeoutSeconds.HasValue Then
            connectionstring = InsertConnectTimeout(connectionstring, timeoutSeconds.Value)
        End If

        Dim cxn As OleDbConnection = Nothing
        Try
            cxn = New OleDbConnection(connectionstring)
            cxn.Open()
            wasSuccessful = True
            message = "Connection Successful"
            ' message is set on both paths, so callers can always show it.
            cxn.Close()
        Catch ex As Exception
            message = "Connection Failed" & vbCrLf & vbCrLf & ex.Message
        Finally
            If cxn IsNot Nothing Then cxn.Dispose()
        End Try

        Return wasSuccessful
    End Function

    ''' <summary>
    ''' Drops every existing Connect Timeout segment and appends one. For example,
    ''' "Provider=SQLOLEDB;Connect Timeout=5" with 30 gives "Provider=SQLOLEDB;Connect Timeout=30;".
    ''' </summary>
    Private Function InsertConnectTimeout(ByVal connectionString As String, ByVal timeout As Integer) As String
        ' In newer mdac providers, this key is removed from the connection string for security reasons
        ' If you want a different timeout you have to add it manually

        Dim newconnection As String = ""
        For Each segment In connectionString.Split(";".ToCharArray)
            If Not segment.Trim.ToUpper.StartsWith("CONNECT TIMEOUT") Then
                newconnection &= segment & ";"
            End If
        Next
        newconnection &= "Connect Timeout=" & timeout.ToString & ";"
        Return newconnection
    End Function

    ''' <summary>
    ''' Given an Access Database path, this method grants the permissions required to modify it when SQLServer
    ''' has attached it.
    ''' </summary>
    ''' <param name="filepath">Path to the database (usually in the Temp Directory)</param>
    Public Sub SetAccessDatabasePermissions(ByVal filepath As String)

        ' A missing file is ignored silently.
        If IO.File.Exists(filepath) Then
            Dim fileInfo As New System.IO.FileInfo(filepath)
            Dim fileSec As System.Security.AccessControl.FileSecurity = fileInfo.GetAccessControl
            For Each rule In GetAccessRules()
                fileSec.AddAccessRule(rule)
            Next
            System.IO.File.SetAccessControl(filepath, fileSec)

            ' The same rules go on the containing folder. With InheritanceFlags.None they apply to
            ' the folder object only, not to files inside it.
            Dim dirInfo As System.IO.DirectoryInfo = fileInfo.Directory
            Dim dirSec As System.Security.AccessControl.DirectorySecurity = dirInfo.GetAccessControl
            For Each rule In GetAccessRules()
                dirSec.AddAccessRule(rule)
            Next
            System.IO.Directory.SetAccessControl(dirInfo.FullName, dirSec)
        End If

    End Sub

    ''' <summary>
    ''' Creates the list of access rules required to modify an Access Database
    ''' </summary>
    Private Function GetAccessRules() As System.Security.AccessControl.FileSystemAccessRule()
        Dim list As New List(Of System.Security.AccessControl.FileSystemAccessRule)

        list.Add(New System.Security.AccessControl.FileSystemAccessRule("NT AUTHORITY\NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.None, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))

        Return list.ToArray
    End Function

    Public Function ApplyScript(ByVal script As String, ByVal connection As String, ByRef message As String) As Boolean

        Dim cxn As OleDbConnection = Nothing
        Dim isConnected As Boolean = False
        Dim noFatalErrors As Boolean = True
        Dim errorMsg As String = ""

        ' True only for SQL Server OLE DB strings. Every other provider runs without a
        ' transaction.
        Dim provider As Boolean = connection.ToUpper.IndexOf("SQLOLEDB") >= 0

        Dim tx As OleDbTransaction = Nothing
        Dim hasTransaction As Boolean = False

        Try
            cxn = New OleDbConnection(connection)

            ' Establish a connection first
            cxn.Open()
            isConnected = True
        Catch ex As Exception
            noFatalErrors = False
            errorMsg = "Unable to connect to the database. ERROR:" & ex.Message
        End Try

        ' If BeginTransaction fails, the batches still run. Batches that succeed before a later
        ' failure then stay applied.
        If noFatalErrors And provider Then
            ' SQL Server will support a transaction so ensure changes happen in a rollback if we encounter an error
            Try
                tx = cxn.BeginTransaction(Data.IsolationLevel.ReadCommitted)
                hasTransaction = True
            Catch ex As Exception
                ' do nothing - transactions just won't be used if we were unsuccessful
            End Try
        End If

        If noFatalErrors Then
            'break the script up into seperate sql command (each seperate sql command should be delimited with
            '~ in the script text file
            Dim batches() As String = script.Split("~".ToCharArray)
            Dim cmd As OleDbCommand = Nothing

            For Each batch As String In batches
                If batch.Trim.Length > 0 Then
                    'execute the sql command if it is not blank
                    Try
                        If hasTransaction Then
                            cmd = New OleDbCommand(batch, cxn, tx)
                        Else
                            cmd = New OleDbCommand(batch, cxn)
                        End If
                        cmd.CommandType = CommandType.Text
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        noFatalErrors = False
                        errorMsg = "Unable to execute the command. ERROR:" & ex.Message & " COMMAND: " & batch
                        ' The first failing batch stops the rest. Its text is included in the
                        ' message.
                        Exit For
                    Finally
                        cmd.Dispose()
                    End Try
                End If
            Next
        End If

        'perform the database update only if we are totally ok so far
        If isConnected Then
            ' Commit happens only when every batch succeeded. Otherwise the transaction is rolled
            ' back.
            If hasTransaction And noFatalErrors Then
                tx.Commit()
            ElseIf hasTransaction Then
                Try
                    tx.Rollback()
                Catch ex As Exception
                    ' the server may already have ended the transaction; the batch error is already recorded
                End Try
            End If

            cxn.Close()
            cxn.Dispose()
        End If

        ' Success is judged by whether an error message was recorded.
        If String.IsNullOrEmpty(errorMsg) Then
            message = ""
            Return True
        Else
            message = errorMsg
            Return False
        End If

    End Function

End Module
