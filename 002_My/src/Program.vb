''' <summary>
''' Runs the contract database processing with the first command-line argument, lowercased, as its
''' command. Any exception becomes the printed result and is written to the event log, with a
''' console fallback if logging fails.
''' </summary>
Module Program
    <STAThread()> _
    Sub Main()
        Dim args() As String = System.Environment.GetCommandLineArgs()
        Dim command As String = ""
        Dim result As String = "Processing Finished"
        ' GetCommandLineArgs puts the program path at index 0, so index 1 is the first user
        ' argument; with no argument, command stays empty.
        For Each arg As String In args
            If args.Length > 1 Then
                command = args.GetValue(1).ToString.ToLower
            End If
        Next
        Try
            priritra.Framework.ContractManager.ContractManagerPublic.ProcessDatabase(command)
        Catch ex As Exception
            result = "Error: " & ex.ToString
            Dim LogResult As Boolean = WriteEventLog(ex.Message, "Eagle", EventLogEntryType.Error, "Application")
            If LogResult = False Then
                Console.WriteLine("Unable to write to error log:" & ex.ToString)
            End If
        Finally
            Console.WriteLine(result)
        End Try
    End Sub

    Function WriteEventLog(ByVal pstrMessage As String, ByVal pstrLogName As String, ByVal pEventType As EventLogEntryType, ByVal strsourcename As String) As Boolean
        Dim evt As New EventLog
        Try
            ' The first argument is used as the event source and the last as the log name, so Main
            ' registers "Eagle" under "Application"; any failure here returns False.
            If EventLog.SourceExists(pstrLogName) = False Then
                EventLog.CreateEventSource(pstrLogName, strsourcename)
            End If
            evt.Source = pstrLogName
            evt.WriteEntry(pstrMessage, pEventType)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Sub WriteConsoleLog(ByVal pstrMessage As String)
        Console.WriteLine(pstrMessage)
    End Sub
End Module
