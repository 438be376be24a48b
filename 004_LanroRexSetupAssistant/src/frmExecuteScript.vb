' Runs a queued list of external commands one after another on a background thread while a timer
' animates a progress bar. Callers queue commands with AddScript, and the form's Load event starts
' the timer and a worker thread running InstallIIS, which starts each command in order and waits
' for it to exit. The worker touches controls only through Invoke. When the work ends, a visible
' close button is enabled; otherwise the worker sets requestClose, and the next timer tick fills
' the bar and closes the form.
Imports System.Threading

Friend Class frmExecuteScript

    Private scripts As New List(Of scriptConfig)
    ''' <summary>
    ''' Written by the worker thread and polled by Timer1_Tick on the UI thread.
    ''' </summary>
    Private requestClose As Boolean = False

    Public Enum ScriptTypeEnum
        PackageManagerArguments
        LanroRexInstallerScript
        AspNet
    End Enum

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Only queues the command; nothing runs until the form loads.
    ''' </summary>
    Public Sub AddScript(ByVal script As String, ByVal scriptType As ScriptTypeEnum)
        Dim sc As New scriptConfig
        sc.script = script
        sc.scriptType = scriptType

        scripts.Add(sc)
    End Sub


    Private Class scriptConfig
        Public script As String
        Public scriptType As ScriptTypeEnum
    End Class

    Friend Sub InstallIIS()
        Try
            ' An exception from any command skips the remaining ones and goes to the prompt below.
            For Each sc As scriptConfig In scripts
                Me.ExecuteOneScript(sc)
            Next
        Catch ex As Exception
            Call NotificationTools.ExceptionPrompt("An exception occured and IIS may not have installed properly.", ex)
        Finally
            ' Runs after success or failure, so the form always ends up closable or closing.
            If cmdClose.Visible = True Then
                Me.Invoke(New MethodInvoker(Sub() cmdClose.Enabled = True))
            Else
                requestClose = True
            End If
        End Try
    End Sub

    Private Sub ExecuteOneScript(ByVal scriptConf As scriptConfig)
        ' Each command adds two dots to the title, so three commands add six.
        Me.Invoke(New MethodInvoker(Sub() Text = Text & "."))
        Dim p As New System.Diagnostics.Process

        Select Case scriptConf.scriptType
            ' Runs a file from the executable's own folder, with no arguments.
            Case ScriptTypeEnum.LanroRexInstallerScript
                Dim ExecutionPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
                ' CodeBase is a file URI, so GetDirectoryName returns a path starting with
                ' "file:\" (under Mono "file:" before the rooted path), which is stripped here.
                ExecutionPath = ExecutionPath.Replace("file:\", "").Replace("file:", "")
                p.StartInfo.FileName = ExecutionPath & "\" & scriptConf.script

            Case ScriptTypeEnum.PackageManagerArguments
                p.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\pkgmgr.exe"
                p.StartInfo.Arguments = scriptConf.script

            Case ScriptTypeEnum.AspNet
                Dim varWinDir As String
                varWinDir = Environment.GetEnvironmentVariable("SystemRoot")
                If priritra.Framework.ProcessorInfo.Is64BitOperatingSystem() = True Then
                    varWinDir &= "\Microsoft.NET\Framework64\v2.0.50727\"
                Else
                    varWinDir &= "\Microsoft.NET\Framework\v2.0.50727\"
                End If

                p.StartInfo.FileName = varWinDir & "aspnet_regiis.exe"
                p.StartInfo.Arguments = scriptConf.script

        End Select

        p.StartInfo.CreateNoWindow = True
        p.StartInfo.UseShellExecute = False
        p.Start()

        ' Blocks only the worker, so commands run strictly one at a time; the exit code is not
        ' checked.
        p.WaitForExit()

        Me.Invoke(New MethodInvoker(Sub() Text = Text & "."))
    End Sub

    Private Sub DoClose()
        Me.Close()
    End Sub

    Private Sub frmExecuteScript_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        StartProgress()
        ' The background thread keeps the UI free, so timer ticks can animate the bar.
        Dim t As New Thread(AddressOf InstallIIS)
        t.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If requestClose Then
            FinishProgress()
            Me.Close()
        Else
            IncrementProgress()
        End If
    End Sub

    Private Sub ClearProgress()
        Timer1.Enabled = False
        ProgressBar1.Value = 0
    End Sub

    Private Sub FinishProgress()
        Timer1.Enabled = False
        ProgressBar1.Value = 100
    End Sub

    Private Sub StartProgress()
        ProgressBar1.Value = 0
        Timer1.Enabled = True
    End Sub

    Private Sub IncrementProgress()
        ' Steps of 2 wrap back to 0, so a Maximum of 100 gives 50 ticks per sweep.
        If ProgressBar1.Value < ProgressBar1.Maximum Then
            ProgressBar1.Increment(2)
        Else
            ProgressBar1.Value = 0
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        DoClose()
    End Sub


End Class
