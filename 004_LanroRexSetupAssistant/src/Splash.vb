Friend NotInheritable Class Splash

    Private startupMode As Boolean = False
    Private showStartupPrompt As Boolean = False

    Friend Sub New()
        '# This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A shown prompt stops the auto-close timer. startupMode decides what the timeout and a click
    ''' return.
    ''' </summary>
    Friend Sub New(ByVal startupMode As Boolean, ByVal showStartupPrompt As Boolean)
        InitializeComponent()
        Me.startupMode = startupMode
        Me.showStartupPrompt = showStartupPrompt
        pnlPrompts.Visible = showStartupPrompt
        lblVersion.Text = priritra.Framework.LicenceService.GetVersion()
    End Sub

    Private Sub Splash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        '# Bypass the timer when we wish to confirm the startup configuration.
        If tmrLanroRexConfig IsNot Nothing Then tmrLanroRexConfig.Enabled = Not showStartupPrompt
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' With the prompt hidden, Open does nothing.
    ''' </summary>
    Private Sub cmdOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpen.Click
        '# Confirm the startup configuration.
        If Me.showStartupPrompt Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Fires once, 5000 ms (5 seconds) after load, and only when the prompt is hidden.
    ''' </summary>
    Private Sub tmrLanroRexConfig_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrLanroRexConfig.Tick
        '# Disable the timer so that it cannot fire again.
        tmrLanroRexConfig.Enabled = False

        '# In startup mode a timeout cancels the dialog; otherwise it closes with OK.
        If startupMode Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' A click dismisses the splash only outside startup mode.
    ''' </summary>
    Private Sub Splash_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If Not Me.startupMode Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
