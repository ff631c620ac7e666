' Runs a caller-supplied calculation on a background task while this form shows its progress.
' Loading the form starts the task with the argument given to the constructor, and the task's work
' is passed to RunCalculate handlers, which receive the worker so they can report progress. Plain
' progress reports update the label and bar at most once per timer tick. Reports that carry state
' go straight to RunProgress handlers. On completion the result is kept for Result and the form
' closes, passing any error to the application's thread exception handler.
Imports System.ComponentModel

Namespace FrameworkGui.Forms
Friend Class frmCalcProgress(Of T, U, V)

    ' Declare bw as WithEvents to enable the handling of the ProgressChanged Event.
    Private WithEvents bw As New ProgressReporting.BackgroundTask(Of T, U, V)(1)

    ''' <summary>
    ''' Set by the constructor and handed to the task when the form loads.
    ''' </summary>
    Private workArgument As T
    ''' <summary>
    ''' Filled in by the completion handler, so Result is only meaningful after the dialog has
    ''' closed.
    ''' </summary>
    Private resultValue As V

    ''' <summary>
    ''' Throttle for progress drawing: it is set after each drawn update and cleared by
    ''' refreshTimer, so reports that arrive in between are dropped.
    ''' </summary>
    Private refreshFlag As Boolean = False

#Region "Events"

    Public Delegate Sub RunCalculateHandler(ByVal bw As ProgressReporting.IWorker(Of T, U, V), ByVal e As ProgressReporting.WorkPayload(Of T, V))
    Public Delegate Sub RunProgressHandler(ByVal arguement As U)

    Public Event RunCalculate As RunCalculateHandler
    Public Event RunProgress As RunProgressHandler

#End Region

#Region "Properties"

    Public ReadOnly Property Result() As V
        Get
            Return Me.resultValue
        End Get
    End Property

    Public Property StopEnabled() As Boolean
        Get
            Return cmdStop.Enabled
        End Get
        Set(ByVal Value As Boolean)
            cmdStop.Enabled = Value
        End Set
    End Property

    Public Property SecondGraphEnabled() As Boolean
        Get
            Return panelGraph.Visible
        End Get
        Set(ByVal valBool As Boolean)
        End Set
    End Property

#End Region

    Public Sub New(ByVal arguement As T)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        Me.workArgument = arguement

        Me.panelGraph.Visible = False

        'Minimum height
        Me.Height = 170

        'Calc
        Me.panelCalc.Top = 12

        'Graph
        Me.panelGraph.Top = 68

        'Cmd_stop
        Me.cmdStop.Top = 100

        ' 1000 \ 10 is integer division and gives a 100 ms tick, so the form draws at most about
        ' ten progress updates a second.
        Me.refreshTimer.Interval = 1000 \ 10
        Me.refreshTimer.Start()

    End Sub

#Region "ByScript"

    Private Sub bw_DoWork(ByVal bw As ProgressReporting.IWorker(Of T, U, V), ByVal e As ProgressReporting.WorkPayload(Of T, V)) Handles bw.DoWork

        ' Handlers must be attached before the form loads, and they receive this form's worker so
        ' their progress reports reach the handlers below.
        RaiseEvent RunCalculate(Me.bw, e)

    End Sub

    Private Sub bw_ProgressChanged(ByVal bw As ProgressReporting.IWorker(Of T, U, V), ByVal e As ProgressReporting.ProgressUpdate) Handles bw.ProgressChanged

        If refreshFlag = False Then
            refreshFlag = True

            ' Example: a Percent of 45.6 gives intProgress 46, shown as "46 %", and intProgress10
            ' 456 after clamping to 0–1000.
            Dim intProgress As Integer = CInt(e.Percent)
            Dim intProgress10 As Integer = Me.Limit0_1000(CInt(e.Percent * 10))

            Me.labelRunStatus.Text = e.Message
            Me.labelRunPercent.Text = String.Format("{0} %", Math.Round(CDec(intProgress)))

            ' The bar is first moved one step past the target, or one step below it when the
            ' target is already Maximum and higher is out of range. The last assignment then
            ' always moves it back to the exact target.
            If intProgress10 = Me.progressRun.Maximum Then
                Me.progressRun.Value = intProgress10
                Me.progressRun.Value = intProgress10 - 1
            Else
                Me.progressRun.Value = intProgress10 + 1
            End If

            Me.progressRun.Value = intProgress10


            ' ToolTips.
            ToolTip1.SetToolTip(Me.progressRun, Me.labelRunStatus.Text)

        End If

    End Sub

    Private Sub bw_ProgressChangedWithState(ByVal bw As ProgressReporting.IWorker(Of T, U, V), ByVal e As ProgressReporting.ProgressState(Of U)) Handles bw.ProgressChangedWithState

        ' Not throttled: every state report reaches the RunProgress handlers.
        RaiseEvent RunProgress(e.State)

    End Sub

    Private Sub refreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshTimer.Tick
        Me.refreshFlag = False
    End Sub

    ''' <summary>
    ''' Clamps the tenths-of-a-percent value, so -5 becomes 0 and 1003 becomes 1000.
    ''' </summary>
    Private Function Limit0_1000(ByVal value As Integer) As Integer

        If value < 0 Then
            value = 0
        End If

        If value > 1000 Then
            value = 1000
        End If

        Return value

    End Function

    Private Sub bw_RunWorkerCompleted(ByVal bw As ProgressReporting.IWorker(Of T, U, V), ByVal e As ProgressReporting.CompletionResult(Of V)) Handles bw.RunWorkerCompleted

        ' Stored before the error check, so Result holds whatever the task returned even when it
        ' failed.
        Me.resultValue = e.Result

        If e.Error IsNot Nothing Then

            Me.Close()

            ' The dialog is closed first so it does not stay open while the error is shown. The
            ' error goes to the program's unhandled exception handler, as one thrown in the message
            ' loop does (Mono drops an exception thrown here, in the worker's posted completion).
            Application.OnThreadException(e.Error)

        Else
            ' Complete point.
            Me.Close()

        End If

    End Sub

#End Region

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

        ' The form is not closed here; it closes in the completion handler.
        Me.bw.Cancel()

    End Sub

    ''' <summary>
    ''' Despite its name this handles Load, so the task starts before the form is first shown.
    ''' </summary>
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Start the asynchronous operation.
        Me.bw.Start(Me.workArgument)

    End Sub

End Class
End Namespace
