' Exposes the application's settings through a module-level Settings property that returns the
' shared MySettings.Default instance; HideModuleName lets callers omit the module name.
Namespace MyHosting
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module SettingsAccessor

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.My.MySettings
        Get
            Return Global.My.MySettings.Default
        End Get
    End Property ' My.Settings

End Module
End Namespace
