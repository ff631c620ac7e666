' Keeps per-user news state in an ApplicationSettingsBase store: the last headline seen and
' whether the user chose to hide it. A CallUpgrade flag makes the first instance on a fresh store
' pull values from an earlier store. Every save passes through OnSettingsSaving, which touches
' each property before the base save runs.
Imports System.Configuration
Imports System.ComponentModel

Namespace NewsFeederClient.Controls.NewsFeeder
    Public Class Settings
        Inherits ApplicationSettingsBase

        Public Sub New()
            ' CallUpgrade defaults to True, so only a store that has never been saved runs
            ' Upgrade. Clearing the flag and saving at once stops later instances from upgrading
            ' again.
            If CallUpgrade Then
                Upgrade()
                CallUpgrade = False
                Save()
            End If
        End Sub

        ''' <summary>
        ''' Mono saves a setting that was never assigned as empty text; assigning each setting its
        ''' current value first keeps it.
        ''' </summary>
        Protected Overrides Sub OnSettingsSaving(sender As Object, e As CancelEventArgs)
            For Each setting As SettingsProperty In Properties
                Me(setting.Name) = Me(setting.Name)
            Next
            MyBase.OnSettingsSaving(sender, e)
        End Sub

        <UserScopedSetting(), Browsable(False), DefaultSettingValue("True")> _
        Public Property CallUpgrade As Boolean
            Get
                Return CBool(Me("CallUpgrade"))
            End Get
            Set(ByVal value As Boolean)
                Me("CallUpgrade") = value
            End Set
        End Property

        ''' <summary>
        ''' With an empty default, the first successful headline always differs from the stored
        ''' value, so UpdateInfo saves it and resets the hide flag.
        ''' </summary>
        <Browsable(False), UserScopedSetting(), DefaultSettingValue("")> _
        Public Property NewsfeederLastHeadline As String
            Get
                Return CStr(Me("NewsfeederLastHeadline"))
            End Get
            Set(ByVal value As String)
                Me("NewsfeederLastHeadline") = value
            End Set
        End Property

        <Browsable(False), UserScopedSetting(), DefaultSettingValue("False")> _
        Public Property NewsfeederDontShowAgain As Boolean
            Get
                Return CBool(Me("NewsfeederDontShowAgain"))
            End Get
            Set(ByVal value As Boolean)
                Me("NewsfeederDontShowAgain") = value
            End Set
        End Property
    End Class
End Namespace
