' Runs the traffic model for one data file, wrapping the file runner with demo-mode blocking,
' validation, event logging, status display and restoring of automatic recalculation.
' RunInteractive and RunInBackground both go through Execute, which hands on to ExecuteGuarded.
' ExecuteGuarded raises a flag for the duration of _ValidateModule, which validates, performs the
' run and updates the file's state afterwards; RunInBackground does nothing while that flag is
' set.
Imports Framework.DataFileNS
Imports ProgressReporting
Imports App.Common
Imports FileRunnerProviders
Imports AuditTrail
Imports Localisation

Namespace Animation
Public Class ModelRunner

    Public Enum RunMode
        Interactive
        Background
    End Enum

    Protected DataFile As DataFile
    Public RunRequested As Boolean = False
    ''' <summary>
    ''' True only while ExecuteGuarded is in progress; RunInBackground checks it so a background run
    ''' is not started while another run is under way.
    ''' </summary>
    Private DoingValidationForRunning As Boolean = False

    Public Sub New(ByVal dataFileIn As DataFile)
        Me.DataFile = dataFileIn
    End Sub

    Public Sub Dispose()
        Me.DataFile = Nothing
    End Sub

    Public Sub RunInBackground()
        If Not DoingValidationForRunning Then
            ' Background runs validate and calibrate but do not refresh the expanded view
            ' afterwards.
            Execute(enableValidation:=True, trigger:=RunMode.Background, showExpanded:=False, callback:=Nothing, enableCalibration:=True)
        End If
    End Sub

    Public Function RunInteractive() As Boolean
        ' Interactive runs pass enableValidation False, which in _ValidateModule turns on event
        ' logging and the status message, and they request a refresh of the file data afterwards.
        Return Execute(False, RunMode.Interactive, True, Nothing, True)
    End Function

    Public Function Execute(ByVal enableValidation As Boolean, ByVal trigger As RunMode, ByVal showExpanded As Boolean, Optional ByVal callback As IWorkerBase = Nothing, Optional ByVal enableCalibration As Boolean = True) As Boolean

        ' In demo mode a run is refused with a message unless the application allows it, and False
        ' is returned before any validation.
        If AppHost.ElvitroApplication.Demo AndAlso Not AppHost.ElvitroApplication.AllowModelRunsInDemoMode Then
            FileRunnerProvider.UtilDataFileRunner.ShowDemoModeMessage()
            Return False
        End If

        ' A data file whose validation was suppressed is revalidated first, so the validator's
        ' state is current before the run.
        If Me.DataFile.ValidationSuppressed Then
            Me.DataFile.Validator.Revalidate(True, Me)
        End If

        Return ExecuteGuarded(enableValidation, trigger, showExpanded, callback, enableCalibration)

    End Function

    Public Function ExecuteGuarded(ByVal enableValidation As Boolean, ByVal trigger As RunMode, ByVal showExpanded As Boolean, Optional ByVal callback As IWorkerBase = Nothing, Optional ByVal enableCalibration As Boolean = True) As Boolean

        DoingValidationForRunning = True

        ' Assigning to the function name sets the return value, so the flag is cleared before the
        ' result is returned.
        ExecuteGuarded = _ValidateModule(enableValidation, trigger, showExpanded, callback, enableCalibration)

        DoingValidationForRunning = False

    End Function

    Private Function _ValidateModule(ByVal enableValidation As Boolean, ByVal trigger As RunMode, ByVal showExpanded As Boolean, ByVal callback As IWorkerBase, ByVal enableCalibration As Boolean) As Boolean

        Dim confirmation As MsgBoxResult

        ' A failed validation stops the run with False; only in debug mode can the user choose to
        ' carry on.
        If Not Me.DataFile.Validator.Run(enableValidation) Then

            If AppState.DebugMode Then
                confirmation = MsgBox("Debug mode: attempt run anyway?", MsgBoxStyle.YesNo)
                If confirmation = MsgBoxResult.No Then
                    Return False
                End If
            Else
                Return False
            End If

        End If

        ' run the model...

        If Not enableValidation Then

            Dim he As String = Translator.Translate("Run traffic model")
            Dim mme As String = Translator.Translate("Analysis")
            EventLogHelper.LogEvent(Me.DataFile, he, mme, Framework.DataFileNS.EventLogging.EnumEventType.Run)

        End If

        If Not enableValidation Then
            AppState.StatusManager.ShowStatus(Translator.Translate("Running traffic model..."), True)
        End If

        'turn off automatic recalculation while the model runs
        Dim dByPass As Boolean = Me.DataFile.AutoRecalculate
        ' Recalculation is switched off during the run, and the previous setting, held in dByPass,
        ' is put back whatever the run returns.
        Me.DataFile.AutoRecalculate = False

        Dim running = FileRunnerProvider.UtilDataFileRunner.Run(Me.DataFile, enableValidation, trigger, callback, enableCalibration)

        'put automatic recalculation back to whatever it was before again.
        Me.DataFile.AutoRecalculate = dByPass

        If Not enableValidation Then
            AppState.StatusManager.ResetStatus()
        End If

        ' Validation is rerun after every attempt, successful or not, so its state reflects the
        ' data as the run left it.
        Me.DataFile.Validator.Revalidate(True, Me)

        If running Then
            ' Results are marked clean only when the runner reports success.
            Me.DataFile.ClearResultsDirtyFlag()
        End If

        If showExpanded Then
            Me.DataFile.RaiseRefreshFileData(True, Me)
        End If

        Return running

    End Function

End Class
End Namespace
