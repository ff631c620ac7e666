' Sends usage events and exceptions to Application Insights. Start must run first, because it
' builds the telemetry client and sets the enabled flag. That flag stays False until then, so
' earlier tracking calls do nothing. Tracking turns on when a debugger is attached or the machine
' is outside the domains checked by InElvitro. Every track and flush call checks the flag before
' touching the client.
Imports System.Diagnostics
Imports System.Reflection
Imports FrameworkGui.Utilities
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.Channel
Imports Microsoft.ApplicationInsights.DataContracts
Imports Microsoft.ApplicationInsights.Extensibility
Imports System.Security.Cryptography
Imports App.Base


Namespace TRANSYT_GUI.Utilities
Public Class UtilUsageTrackingTRANSYT
    Inherits UsageTrackerBase

    Private Const INSTRUMENTATION_KEY As String = "00000000-0000-0000-0000-000000000000"

    Private _telemetryClient As TelemetryClient = Nothing
    Private sessionID As String
    Private userID As String
    Private device As String
    Private timeZone As String
    Private isEnabled As Boolean = False
    Private ReadOnly attachListenerOnApplyEvent As Boolean = False

    Public Overrides Sub Start()
        Me._telemetryClient = CreateTelemetryClient()
    End Sub

    Public Overrides Sub TrackEvent(name As String,
                                    Optional properties As System.Collections.Generic.IDictionary(Of TelemetryProperty, String) = Nothing,
                                    Optional metrics As System.Collections.Generic.IDictionary(Of String, Double) = Nothing)
        If Me._enabledFlag Then
            Dim propsStrKey As Dictionary(Of String, String) = Nothing
            If properties IsNot Nothing Then
                ' The client takes string keys, so each property enum key is converted by its
                ' ToString name; with no properties, Nothing is passed on.
                propsStrKey = properties.
                    ToDictionary(Function(kv) kv.Key.ToString(), Function(kv) kv.Value)
            End If

            If Me._enabledFlag Then
                Me._telemetryClient.TrackEvent(name, propsStrKey, metrics)
            End If
        End If
    End Sub


    Public Overrides Sub TrackException(ex As Exception, commandLine As String)
        If ex IsNot Nothing _
            And Enabled _
            Then
            Dim exxTelemetry As New ExceptionTelemetry(ex)
            ' Exceptions are flushed at once rather than left in the in-memory buffer.
            Me._telemetryClient.TrackException(exxTelemetry)
            Me.Flush()
        End If
    End Sub

    Public Overrides Sub Flush()
        If Me._enabledFlag Then
            Me._telemetryClient.Flush()
        End If
    End Sub

    Public Overrides Function GetDefaultProperties() As Dictionary(Of TelemetryProperty, String)
        ' Holds three run properties: traffic model and run type empty, and optimisation set to
        ' None.
        Dim properties As New Dictionary(Of TelemetryProperty, String) From {
                    {TelemetryProperty.Run_TrafficModel, ""},
                    {TelemetryProperty.Run_Type, ""},
                    {TelemetryProperty.Run_Optimisation, "None"}
        }
        Return properties
    End Function


    Private Function CreateTelemetryClient() As TelemetryClient
        Dim telConfig As TelemetryConfiguration = New TelemetryConfiguration()
        telConfig.InstrumentationKey = INSTRUMENTATION_KEY
        telConfig.TelemetryChannel = New InMemoryChannel()
        Dim developerModeBeforeOOD As Boolean = False

        'this ensures developer mode is only for current debug/development sessions.
        developerModeBeforeOOD = Debugger.IsAttached
        ' In developer mode the channel sends each item without batching.
        telConfig.TelemetryChannel.DeveloperMode = developerModeBeforeOOD

        Dim client As TelemetryClient = New TelemetryClient(telConfig)

        client.Context.Component.Version = [Assembly].GetEntryAssembly().GetName().Version.ToString()

        ' The session id is new on each Start. The user id is an MD5 hash of user name plus
        ' machine name, shaped as a GUID. It therefore repeats for the same login on the same
        ' machine without sending either name.
        client.Context.Session.Id = System.Guid.NewGuid().ToString()
        client.Context.User.Id = Me.ComputeUserGuid(Environment.UserName & Environment.MachineName)
        client.Context.Device.OperatingSystem = Environment.OSVersion.ToString()

        ' Developer sessions are tracked even on internal machines.
        Me._enabledFlag = (developerModeBeforeOOD) Or (Not Me.InElvitro())

        Return client
    End Function


    ''' <summary>
    ''' In general don't track internal ELVITRO usage or machines.
    ''' </summary>
    Private Function InElvitro() As Boolean
        Dim result As Boolean

        Try
            Dim domainName As String = Environment.UserDomainName

            ' Failure to read the domain counts as external, which leaves tracking on.
            result = (domainName = "TRLLIMITED") Or (domainName = "TRLSOFTWARE")

        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function
End Class
End Namespace
