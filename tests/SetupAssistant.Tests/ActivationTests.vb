''' <summary>
''' Activation over the activation service stand-in (stubs/ActivationService), which these tests
''' start on port 8732, the port of the endpoint in this project's App.config. The product is
''' activated only by what an Activated answer returns; the stand-in never gives one.
''' </summary>
Public Class ActivationTests

    Private Const StandInPort As Integer = 8732

    Private Shared Function StartStandIn() As Process
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(root, "LanroRex.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Dim exe As String = IO.Path.Combine(root, "stubs", "ActivationService", "bin", "Debug", "net48", "ActivationService.exe")
        If Not IO.File.Exists(exe) Then exe = exe.Replace(IO.Path.DirectorySeparatorChar & "Debug" & IO.Path.DirectorySeparatorChar, IO.Path.DirectorySeparatorChar & "Release" & IO.Path.DirectorySeparatorChar)
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & StandInPort)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim standIn As Process = Process.Start(info)
        ' The stand-in says so once it listens.
        Dim line As String = standIn.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.Contains("listening") Then
            standIn.Kill()
            Throw New InvalidOperationException("The activation service stand-in did not start: " & line)
        End If
        Return standIn
    End Function

    Private Shared Function StoredActivation(ByVal connection As String) As Object
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            Return New OleDbCommand("SELECT activation FROM app_application WHERE app_code = 'CEG3'", cxn).ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub RefusedActivationLeavesTheProductNotActivated()
        ' The installed AppConfig.xml's default database is Initial Catalog=LanroRex.
        Dim connection As String = TestDatabase.Create("LanroRex")
        Dim standIn As Process = StartStandIn()
        Try
            ' The Setup Assistant's "Activate Now" (clsActivation.DoActivate).
            Dim message As String = ""
            Assert.False(LicenceService.TryGetDefaultProfileMessage(message))
            Assert.Equal("Activation is refused by this stand-in.", message)
            ' A refusal is not a service error, so it is shown as a refusal, not the retry page.
            Assert.DoesNotContain("THE ACTIVATION SERVICE", message.ToUpper())
            Assert.True(IsDBNull(StoredActivation(connection)))
            ' The Activation task's status and the screens' gate.
            Assert.False(LicenceService.ValidateDefaultProfile())
            Assert.False(ActivationChecker.IsActivated(New LanroRexApplication("default")))
        Finally
            standIn.Kill()
            standIn.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub UnreachableServiceIsReportedAsAnActivationServiceError()
        ' No stand-in listens on the configured port here.
        Dim connection As String = TestDatabase.Create("LanroRex")
        Dim message As String = ""
        Assert.False(LicenceService.TryGetDefaultProfileMessage(message))
        ' TaskActivationCtl offers the "didn't work" page (retry or manual) on this text.
        Assert.Contains("THE ACTIVATION SERVICE", message.ToUpper())
        Assert.True(IsDBNull(StoredActivation(connection)))
        Assert.False(LicenceService.ValidateDefaultProfile())
    End Sub

    <Fact>
    Public Sub ActivationKeyEnteredByHandIsRefused()
        Dim connection As String = TestDatabase.Create("LanroRex")
        Dim message As String = ""
        Assert.False(LicenceService.SetDefaultProfileValue(message, "NOT-AN-ACTIVATION-KEY"))
        Assert.Equal("The activation key could not be verified. Please activate online.", message)
        Assert.True(IsDBNull(StoredActivation(connection)))
        Assert.False(LicenceService.ValidateDefaultProfile())
    End Sub

End Class
