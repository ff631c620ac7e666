' Holds the shared application shell and the framework options object so that any class can reach
' them. Both start as Nothing until assigned.
Imports Framework.Utilities

Namespace App.Common
Friend Class AppHost

    Private Shared _application As AppShell = Nothing
    Public Shared Property ElvitroApplication() As AppShell
        Get
            Return _application
        End Get
        Set(ByVal value As AppShell)
            ' The setter rejects Nothing, so once assigned the shell can only be replaced, never
            ' cleared. The getter still returns Nothing before the first assignment.
            If value Is Nothing Then Throw New Exception("Item must not be null!")
            _application = value
        End Set
    End Property

    Private Shared _settingsFramework As App_Options = Nothing
    Public Shared Property SettingsFramework() As App_Options
        Get
            Return _settingsFramework
        End Get
        Set(ByVal value As App_Options)
            If value Is Nothing Then Throw New Exception("Item must not be null!")
            _settingsFramework = value
        End Set
    End Property

End Class
End Namespace
