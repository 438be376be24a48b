' Reads the command-line arguments to decide whether to show a splash dialog before the
' application starts, and records a user name for frmOpenApp. A STARTUP argument runs the summary
' task's status check, and the argument that follows -USER becomes the user name.
Namespace My
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim bFoundStartupIndex As Boolean = False
            Dim bFoundStartup As Boolean = False
            Dim bSetupInvalid As Boolean = False

            Dim bMoreIsValid As Boolean = False
            Dim strMore As String = vbNullString

            For Each strArg As String In Environment.GetCommandLineArgs

                ' Matching ignores case, and Exit For means a -USER pair placed after STARTUP is
                ' never read.
                If (strArg.ToUpper = "STARTUP") Then
                    Dim stPost As SetupTask = SummaryTask
                    stPost.CheckStatus()
                    bFoundStartup = True
                    bSetupInvalid = Not SetupTaskStatusHelper.IsValid(stPost.Status)
                    Exit For
                ElseIf (strArg.ToUpper = "-USER") Then
                    bMoreIsValid = True
                Else
                    ' Only the argument directly after -USER is taken as the user name.
                    If bMoreIsValid Then
                        bMoreIsValid = False
                        strMore = strArg
                    End If
                End If

            Next

            ' StartupIndex is checked only when no STARTUP argument was found.
            If Not bFoundStartup Then
                bFoundStartupIndex = StartupIndex.HasValue
            End If

            If Not bFoundStartupIndex Then
                Dim frmSplash As Splash = New Splash(bFoundStartup, bSetupInvalid)
                If (frmSplash.ShowDialog = DialogResult.Cancel) Then
                    ' Cancelling the splash cancels application startup.
                    e.Cancel = True
                End If
            End If
            My.Forms.frmOpenApp.p_userName = strMore

        End Sub

    End Class
End Namespace
