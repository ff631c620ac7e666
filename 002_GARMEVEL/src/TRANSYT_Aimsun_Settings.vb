''' <summary>
''' Holds the link's per-user settings, the port and the TRANSYT executable path, persisted through
''' the .NET application settings store. The constructor migrates a previous version's values once,
''' guarded by a flag whose default is True and which is saved as False after the upgrade. The
''' getters fall back to 0 or "C:\" when reading fails, and the setters ignore failures, so callers
''' never see exceptions from these properties.
''' </summary>
Public Class TRANSYT_Aimsun_Settings
    Inherits System.Configuration.ApplicationSettingsBase

    Public Sub New()
        ' A fresh settings store starts with the default True. The upgrade therefore runs once per
        ' new store, then the flag is stored as False so later constructions skip it.
        If Call_Upgrade Then
            Upgrade()
            Call_Upgrade = False
            Save()
        End If
    End Sub

    <System.Configuration.UserScopedSetting()> _
<System.Configuration.DefaultSettingValueAttribute("True")> _
<System.ComponentModel.Browsable(False)> _
    Public Property Call_Upgrade() As Boolean
        Get
            Return CType(Me("Call_Upgrade"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("Call_Upgrade") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting()> _
<System.Configuration.DefaultSettingValueAttribute("9050")> _
<System.ComponentModel.Browsable(False)> _
    Public Property Port() As Integer
        Get
            ' Port defaults to 9050. If the stored value cannot be read or converted, 0 is
            ' returned instead, and startLink would then connect to port 0.
            Try
                Return CType(Me("Port"), Integer)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                Me("Port") = value
            Catch ex As Exception

            End Try
        End Set
    End Property

    <System.Configuration.UserScopedSetting()> _
<System.Configuration.DefaultSettingValueAttribute("C:\Program Files\")> _
<System.ComponentModel.Browsable(False)> _
    Public Property TRANSYT_Exe() As String
        Get
            Try
                Return CType(Me("TRANSYT_Exe"), String)
            Catch ex As Exception
                Return "C:\"
            End Try
        End Get
        Set(ByVal value As String)
            Try
                Me("TRANSYT_Exe") = value
            Catch ex As Exception
            End Try
        End Set
    End Property

End Class
