<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module AppSettingsModule

    Friend Function GetSettings() As Global.priritra.Framework.My.MySettings
        Return Global.priritra.Framework.My.MySettings.Default
    End Function
End Module
