''' <summary>
''' The Setup Assistant's forms and controls need an X display under Mono. When DISPLAY is not set,
''' the first test that needs one starts Xvfb (Debian's xvfb package, as the README installs it) on
''' a free display for the rest of the test run.
''' </summary>
Public Module TestDisplay

    Private ReadOnly _lock As New Object()
    Private _xvfb As Process

    Public Sub Ensure()
        SyncLock _lock
            If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Return
            Dim info As New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp")
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            info.RedirectStandardError = True
            _xvfb = Process.Start(info)
            _xvfb.BeginErrorReadLine()
            ' -displayfd writes the display number it took once the server is ready.
            Dim number As String = _xvfb.StandardOutput.ReadLine()
            If String.IsNullOrEmpty(number) Then Throw New InvalidOperationException("Xvfb did not start")
            Environment.SetEnvironmentVariable("DISPLAY", ":" & number.Trim())
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not _xvfb.HasExited Then _xvfb.Kill()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If Not _xvfb.HasExited Then _xvfb.Kill()
        End SyncLock
    End Sub

End Module
