Imports System.Runtime.InteropServices

Namespace ProgressReporting

    ''' <summary>
    ''' A helper class used to wrap the properties of the BackgroundRunner to enable them
    ''' to be fed in to a subroutine that might be called from other functions of the BackgroundRunner
    ''' background thread. For example, you might have three routines that implement functions from a
    ''' common subroutine - by splitting the progress messages and percentages up between them you
    ''' can make the total progress for the calling background runner subroutine.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ProgressReporter : Implements IWorkerBase

        ''' <summary>
        ''' With no outer runner every report is dropped and CancellationPending is always False.
        ''' </summary>
        Private WithEvents _br As IWorkerBase
        Private Percentage As Double = 0
        ''' <summary>
        ''' NumberOfItems is used as a divisor in Start and ReportResult, so it must be greater than
        ''' zero.
        ''' </summary>
        Private _numberOfItems As Integer = 1
        Private OldMessage As String = ""

        ''' <summary>
        ''' Creates a new background runner that acts as a mask to another background runner.
        ''' This is used to redirect in turn the output from a lower level background runner
        ''' to another one up the chain.
        ''' </summary>
        ''' <param name="outerBackgroundRunner">A reference to the outer background runner.</param>
        ''' <param name="numberOfItemsIn">The number of items the outer background runner thinks there are.</param>
        ''' <param name="initialMessage">The initial message to display if anything, or otherwise leave blank.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal outerBackgroundRunner As IWorkerBase, ByVal numberOfItemsIn As Integer, Optional ByVal initialMessage As String = "")
            _br = outerBackgroundRunner
            _numberOfItems = numberOfItemsIn
            If initialMessage <> "" Then
                ' The initial message goes through ReportProgress at 0, so it also becomes
                ' OldMessage and the prefix for later inner reports.
                ReportProgress(0, initialMessage)
            End If
        End Sub

        Public ReadOnly Property CancellationPending() As Boolean Implements IWorkerBase.CancellationPending
            Get
                If _br Is Nothing Then
                    Return False
                End If
                Return _br.CancellationPending
            End Get
        End Property

        ''' <summary>
        ''' The number of items to job using this wrapper background runner.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property NumberOfItems() As Integer Implements IWorkerBase.NumberOfItems
            Get
                Return _numberOfItems
            End Get
        End Property

        ''' <summary>
        ''' Report progress to the preceding background runner in the chain. This routine will automatically
        ''' calculate the percentage and map it onto this outer BackgroundRunner's percentage increment.
        ''' </summary>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Public Sub Start(Optional ByVal message As String = "", Optional ByVal dontIncrementPercentage As Boolean = False) Implements IWorkerBase.Start
            If Not _br Is Nothing Then
                ' With dontIncrementPercentage the current percentage is sent again with the new
                ' message, so the position does not move.
                Dim percentageToReport As Double = Percentage
                If Not dontIncrementPercentage Then
                    ' Each Start moves one slot forward. With 4 items the calls report 25, 50, 75
                    ' and 100, and any further call stays at 100 after the clamp.
                    percentageToReport = Percentage + 100.0 / _numberOfItems
                    percentageToReport = Math.Max(0, Math.Min(100, percentageToReport))
                    Percentage = percentageToReport
                End If
                OldMessage = message
                _br.ReportResult(percentageToReport, message)
            End If
        End Sub

        ''' <summary>
        ''' Report progress to the preceding background runner in the chain. This routine will automatically
        ''' calculate the equivalent percentage and map it onto this outer background runner's percentage 
        ''' increment. The absolute percentage is completely overridden, and should not be implemented using 
        ''' this function since it will lead to an incorrect percentage being reported to the preceding 
        ''' background runner.
        ''' </summary>
        ''' <param name="directComPercentage">The percentage with respect to the actions of this background runner.</param>
        ''' <param name="message">A message to display.</param>
        ''' <remarks></remarks>
        Public Sub ReportProgress(ByVal directComPercentage As Double, ByVal message As String) Implements IWorkerBase.ReportProgress
            If Not _br Is Nothing Then
                If App.Common.AppState.DebugMode Then
                    If directComPercentage < 0 Then
                        Throw New Exception("Percent Complete cannot be < 0")
                    ElseIf directComPercentage > 100 Then
                        Throw New Exception("Percent Complete cannot be > 100")
                    End If
                End If
                ' Debug mode throws on out-of-range values; otherwise they are clamped to 0..100
                ' without notice.
                directComPercentage = Math.Max(0, Math.Min(100, directComPercentage))
                OldMessage = message
                Percentage = directComPercentage
                _br.ReportResult(directComPercentage, message)
            End If
        End Sub

        ''' <summary>
        ''' Report progress to the preceding background runner in the chain.
        ''' </summary>
        ''' <param name="directComPercentage"></param>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Public Sub ReportResult(ByVal directComPercentage As Double, ByVal message As String) Implements IWorkerBase.ReportResult
            If Not _br Is Nothing Then
                ' The inner message is shown under the last message passed to Start or
                ' ReportProgress. ReportResult never changes OldMessage or Percentage, so repeated
                ' inner reports replace each other instead of piling up.
                Dim msg As String = String.Format("{0}{1}{2}", OldMessage, vbCrLf, message)
                If OldMessage = "" Then
                    msg = message
                End If
                'Map the completion to the association slot
                Dim newPercentage As Double = Math.Round(Percentage + 100.0 / _numberOfItems * (directComPercentage / 100), 3)
                newPercentage = Math.Max(0, Math.Min(100, newPercentage))
                ' Forwarding to ReportResult rather than ReportProgress lets the outer runner
                ' scale the value again into its own slot, which is how reporters nest to any
                ' depth.
                _br.ReportResult(newPercentage, msg)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Executes a user-defined background thread in a separate thread. Any non-thread safe functions
    ''' in your user defined method should be called by passing a delegate to the BackgroundRunner's
    ''' Instance via a call to Invoke. This call is synchronous and the worker thread will be suspended
    ''' until the method in the parent thread is executed. The background thread can report back progress
    ''' from within the user-defined function through ReportProgress(). The first generic type is the 
    ''' type of the parameter passed to the thread. The second generic type for the <see cref="ProgressChangedWithState">ProgressChangedWithState</see> callback
    ''' in Background Runner holds information about the changed progress, while the third generic type 
    ''' for the <see cref="RunWorkerCompleted">RunWorkerCompleted</see> callback in Background Runner is the type of the result. If 
    ''' the user defined function throws an exception the RunWorkerCompleted callback will be invoked
    ''' with the Error field populated, as well as the cancelled and complete flags.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <typeparam name="U">The object type for the reporting progress to the main thread, if you override the usual percentage completed.</typeparam>
    ''' <typeparam name="V">The object type for the result.</typeparam>
    ''' <remarks></remarks>
    Friend Class BackgroundTask(Of T, U, V) : Implements IWorker(Of T, U, V)

        Public Delegate Sub ProgressHandler(ByVal sender As IWorker(Of T, U, V), ByVal e As ProgressUpdate)
        Public Delegate Sub ProgressStateHandler(ByVal sender As IWorker(Of T, U, V), ByVal e As ProgressState(Of U))
        Public Delegate Sub CompletedHandler(ByVal sender As IWorker(Of T, U, V), ByVal e As CompletionResult(Of V))

        'Progress changed event - used to report back to main thread
        Public Event ProgressChanged As ProgressHandler
        'Progress changed event - used to report back to main thread
        Public Event ProgressChangedWithState As ProgressStateHandler

        Public Event DoWork As IWorker(Of T, U, V).WorkHandler Implements IWorker(Of T, U, V).DoWork

        Public Event RunWorkerCompleted As CompletedHandler

        Private WithEvents _bw As System.ComponentModel.BackgroundWorker

        Private Percentage As Double = 0
        Private _numberOfItems As Integer = 1
        Private OldMessage As String = ""

        Public Sub New(ByVal numberOfItemsIn As Integer)
            _bw = New System.ComponentModel.BackgroundWorker
            ' CancelAsync throws unless WorkerSupportsCancellation is True, and ReportProgress
            ' throws unless WorkerReportsProgress is True.
            _bw.WorkerSupportsCancellation = True
            _bw.WorkerReportsProgress = True
            _numberOfItems = numberOfItemsIn
        End Sub

        Public ReadOnly Property CancellationPending() As Boolean Implements IWorkerBase.CancellationPending
            Get
                Return _bw.CancellationPending
            End Get
        End Property

        ''' <summary>
        ''' Start a separate process running the given subroutine. Pass only a single parameter into the
        ''' parameter of the subroutine passed. Why only one parameter? Because otherwise you'll need to 
        ''' pass the parameters via strongly typed class and cast back at it afterwards.
        ''' </summary>
        ''' <param name="argIn"></param>
        ''' <remarks></remarks>
        Public Sub Start(ByVal argIn As T)
            ' RunWorkerAsync throws if the worker is still busy, so check IsBusy before starting
            ' again.
            _bw.RunWorkerAsync(argIn)
        End Sub

        Public Sub Cancel()
            ' This only sets CancellationPending. The DoWork handler has to poll it and return for
            ' the job to stop.
            _bw.CancelAsync()
        End Sub

        Public Sub Start(Optional ByVal message As String = "", Optional ByVal dontIncrementPercentage As Boolean = False) Implements IWorkerBase.Start
            Dim percentageToReport As Double = Percentage
            If Not dontIncrementPercentage Then
                percentageToReport = Percentage + 100.0 / _numberOfItems
                ' In debug mode a Start past the last item throws; with 4 items a fifth call
                ' computes 125. Outside debug mode the value is clamped to 100.
                If App.Common.AppState.DebugMode Then
                    If percentageToReport < 0 Then
                        Throw New Exception("Percent Complete cannot be < 0")
                    ElseIf percentageToReport > 100 Then
                        Throw New Exception("Percent Complete cannot be > 100")
                    End If
                End If
                percentageToReport = Math.Max(0, Math.Min(100, percentageToReport))
                Percentage = percentageToReport
            End If
            OldMessage = message

            ' The BackgroundWorker percentage is always 0. The real value travels in the
            ' ProgressUpdate, so handlers must read Percent from it, not ProgressPercentage from
            ' the event arguments.
            _bw.ReportProgress(0, New ProgressUpdate(percentageToReport, message))
        End Sub

        Public Sub ReportProgress(ByVal directComPercentage As Double, ByVal message As String) Implements IWorkerBase.ReportProgress
            If App.Common.AppState.DebugMode Then
                If directComPercentage < 0 Then
                    Throw New Exception("Percent Complete cannot be < 0")
                ElseIf directComPercentage > 100 Then
                    Throw New Exception("Percent Complete cannot be > 100")
                End If
            End If
            directComPercentage = Math.Max(0, Math.Min(100, directComPercentage))
            Percentage = directComPercentage
            OldMessage = message
            _bw.ReportProgress(0, New ProgressUpdate(directComPercentage, message))
        End Sub

        ''' <summary>
        ''' A ProgressState payload raises ProgressChangedWithState rather than ProgressChanged.
        ''' Because this is Private, it can only be reached through IWorker.
        ''' </summary>
        Private Sub Process(ByVal objectStateIn As U) Implements IWorker(Of T, U, V).Process
            _bw.ReportProgress(0, New ProgressState(Of U)(objectStateIn))
        End Sub

        Public Sub ReportResult(ByVal directComPercentage As Double, ByVal message As String) Implements IWorkerBase.ReportResult
            'Map the completion to the association slot
            Dim msg As String = String.Format("{0}{1}{2}", OldMessage, vbCrLf, message)
            If OldMessage = "" Then
                msg = message
            End If
            Dim newPercentage As Double = Math.Round(Percentage + 100.0 / _numberOfItems * (directComPercentage / 100), 3)
            If App.Common.AppState.DebugMode Then
                If newPercentage < 0 Then
                    Throw New Exception("Percent Complete cannot be < 0")
                ElseIf newPercentage > 100 Then
                    Throw New Exception("Percent Complete cannot be > 100")
                End If
            End If
            newPercentage = Math.Max(0, Math.Min(100, newPercentage))
            _bw.ReportProgress(0, New ProgressUpdate(newPercentage, msg))
        End Sub

        ''' <summary>
        ''' The number of items to job using this wrapper background runner.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property NumberOfItems() As Integer Implements IWorker(Of T, U, V).NumberOfItems
            Get
                Return _numberOfItems
            End Get
        End Property

        ''' <summary>
        ''' Runs on a thread-pool thread, so the DoWork handler must not touch controls. An
        ''' exception thrown by the handler reaches RunWorkerCompleted as Error, and e.Result is
        ''' then not set.
        ''' </summary>
        Private Sub _bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bw.DoWork
            'Does the work that calls the user function
            Dim args As WorkPayload(Of T, V) = New WorkPayload(Of T, V)(CType(e.Argument, T))
            RaiseEvent DoWork(Me, args)      'to run the task in the seperate thread
            e.Result = args.Result

        End Sub

        ''' <summary>
        ''' Raised on the thread that called RunWorkerAsync when that thread has a synchronisation
        ''' context, such as the UI thread. The payload type decides which event fires.
        ''' </summary>
        Private Sub _bw_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _bw.ProgressChanged
            'Determine what has been returned
            If TypeOf (e.UserState) Is ProgressState(Of U) Then
                RaiseEvent ProgressChangedWithState(Me, DirectCast(e.UserState, ProgressState(Of U)))
            End If
            If TypeOf (e.UserState) Is ProgressUpdate Then
                RaiseEvent ProgressChanged(Me, DirectCast(e.UserState, ProgressUpdate))
            End If
        End Sub

        ''' <summary>
        ''' Reading e.Result throws when the work was cancelled or raised an error, and CType throws
        ''' when the result is not a V. The empty Catch absorbs both, so Result stays Nothing and
        ''' callers must check Cancelled and Error before using it.
        ''' </summary>
        Private Sub _bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bw.RunWorkerCompleted
            Dim Result As V = Nothing
            Try
                If Not e.Result Is Nothing Then Result = CType(e.Result, V)
            Catch
            End Try
            RaiseEvent RunWorkerCompleted(Me, New CompletionResult(Of V)(e.Cancelled, e.Error, Result))
        End Sub

        Public ReadOnly Property IsBusy() As Boolean Implements IWorker(Of T, U, V).IsBusy
            Get
                Return _bw.IsBusy
            End Get
        End Property

    End Class

    Friend Class WorkPayload(Of T, U)

        Public ReadOnly Argument As T

        ''' <summary>
        ''' Set by the DoWork handler. Its value becomes e.Result and then CompletionResult.Result.
        ''' </summary>
        Public Property Result As U

        Public Sub New(ByVal argIn As T)
            Argument = argIn
        End Sub

    End Class

    Friend Class ProgressUpdate

        Public ReadOnly Percent As Double
        Public ReadOnly Message As String

        Public Sub New(ByVal percentageCompleteIn As Double, ByVal messageIn As String)
            Percent = percentageCompleteIn
            Message = messageIn
        End Sub

    End Class

    Friend Class ProgressState(Of T)

        Public ReadOnly State As T

        Public Sub New(ByVal stateIn As T)
            State = stateIn
        End Sub

    End Class

    Friend Class CompletionResult(Of T)

        Public ReadOnly Cancelled As Boolean
        Public ReadOnly [Error] As Exception
        Public ReadOnly Result As T

        Public Sub New(ByVal canceledIn As Boolean, ByVal errorIn As Exception, ByVal resultIn As T)
            Cancelled = canceledIn
            [Error] = errorIn
            Result = resultIn
        End Sub

    End Class

End Namespace

Namespace FileUpdateBatch


    ''' <summary>
    ''' Holds the lists of files used during a batch file update.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BatchFileLists

        ''' <summary>
        ''' The lists start as Nothing, so whoever fills the batch must create them.
        ''' </summary>
        Public PendingFiles As List(Of IO.FileInfo)

        Public SkippedFiles As List(Of IO.FileInfo)

        Public ProcessedFiles As List(Of IO.FileInfo)

    End Class

    ''' <summary>
    ''' Holds the parameter of the background runner.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class FileUpdateJob

        ''' <summary>
        ''' The desired list of files to update.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly FilesToUpdate As IList(Of String)

        ''' <summary>
        ''' The directory information.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly BatchFileDirectory As IO.DirectoryInfo

        ''' <summary>
        ''' These lists are not created by the constructor and stay Nothing until assigned.
        ''' </summary>
        Public PendingFiles As List(Of IO.FileInfo)

        Public SkippedFiles As List(Of IO.FileInfo)

        Public ProcessedFiles As List(Of IO.FileInfo)

        ''' <summary>
        ''' Creates a new object to store the parameters of the Background Runner
        ''' for the file update process thread.
        ''' </summary>
        ''' <param name="filesToUpdateIn">The desired list of files to update.</param>
        ''' <param name="batchFileDirectoryIn">The directory holding the files.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal filesToUpdateIn As IList(Of String), ByVal batchFileDirectoryIn As IO.DirectoryInfo)
            Me.FilesToUpdate = filesToUpdateIn
            Me.BatchFileDirectory = batchFileDirectoryIn
        End Sub

    End Class

    ''' <summary>
    ''' Holds the information for the search string and the symbols that needs to be corrected.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class FileCheckResult

        Public ReadOnly Status As Severity
        Public ReadOnly Value As String
        Public ReadOnly CorrectionValue As String

        Public Sub New(ByVal statusIn As Severity, ByVal valueIn As String, ByVal correctionValueIn As String)

            Me.Status = statusIn
            Me.Value = valueIn
            Me.CorrectionValue = correctionValueIn
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString
        End Function

    End Class

End Namespace

Namespace App.FileLoading

    ''' <summary>
    ''' Performs the Setting and Clearing of Status.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class StatusBarManager

        Public Delegate Sub StatusUpdateHandler(ByVal cursor As System.Windows.Forms.Cursor, ByVal text As String, ByVal readyImage As System.Drawing.Image, ByVal busyImage As System.Drawing.Image, ByVal busy As Boolean, ByVal labelColor As System.Drawing.Color)

        Public Delegate Sub ProgressBarHandler(ByVal progressBarMin As Integer, ByVal progressBarMax As Integer, ByVal progressBarValue As Integer)

        ''' <summary>
        ''' Used to set the Text and Mouse Cursor Status within the parent
        ''' application.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event SetStatus As StatusUpdateHandler

        ''' <summary>
        ''' Used to set the parent's progress bar status.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event SetProgressBar As ProgressBarHandler

        ''' <summary>
        ''' If set to true, disables the status bar completely.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DisableStatusBar As Boolean = False

        Public ReadyText As String = Localisation.Translator.Translate("Ready")

        Sub New()
            ' A Windows Forms timer ticks through the message loop of the thread that creates it,
            ' so this must be built on the UI thread. At 100 ms, a non-busy status waits at most
            ' about that long to be shown.
            StatusSetTimer.Interval = 100
            StatusSetTimer.Start()
            ReadyButtonImage = App.Resources.FrameworkResources.pic_red_light
            BusyButtonImage = App.Resources.FrameworkResources.pic_green_light
        End Sub

        Public Sub Dispose()
            StatusSetTimer.Stop()
            StatusSetTimer.Dispose()
            StatusSetTimer = Nothing
        End Sub

        'Variables to store the current status
        Private CurrentStatusSet As Boolean = False
        ''' <summary>
        ''' Starting as busy makes the first tick with no open files reset the bar to the ready
        ''' text.
        ''' </summary>
        Private LastStatusBusy As Boolean = True
        Private CurrentStatusText As String = "Loading"
        Private CurrentStatusLabelColor As Drawing.Color = Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText)
        Private ReadyButtonImage As Drawing.Image = Nothing
        Private BusyButtonImage As Drawing.Image = Nothing
        Private WithEvents StatusSetTimer As New System.Windows.Forms.Timer
        Private WithEvents StatusClearTimer As New System.Windows.Forms.Timer

        Private LastBusyStatusTicks As Long = 0

        Private Sub StatusSetTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusSetTimer.Tick
            'If there is no operation currently running then return to the default status
            If App.Common.AppState.FileManager.CurrentOpenFiles.Count = 0 And LastStatusBusy Then
                ResetStatus()
            End If

            If LastStatusBusy = False Then
                If App.Common.AppState.FileManager.CurrentFile IsNot Nothing Then
                    If Not App.Common.AppState.FileManager.CurrentFile.ResultsUptoDate Then
                        ' This repeats on every idle tick while the current file's results are
                        ' stale, so the warning overrides any other idle status, including the
                        ' ready text.
                        ShowStatusDetailed(Localisation.Translator.Translate("Results not up to date."), True, Drawing.Color.Red)
                    End If
                End If
            End If

            If CurrentStatusSet AndAlso LastStatusBusy = False Then
                'If there is a status to be set and no operations running
                RaiseEvent SetStatus(System.Windows.Forms.Cursors.Arrow, CurrentStatusText, BusyButtonImage, ReadyButtonImage, False, CurrentStatusLabelColor)
            End If
            ' Cleared even when nothing was raised, so a status recorded while busy is dropped
            ' unless it is set again.
            CurrentStatusSet = False

        End Sub

        ''' <summary>
        ''' Resets the status bar to the ready text.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetStatus()
            ShowStatus(ReadyText, False)
        End Sub

        ''' <summary>
        ''' Sets the status in the status bar as per the parent application specified.
        ''' </summary>
        ''' <param name="text">The text to display.</param>
        ''' <remarks></remarks>
        Public Sub ShowStatus(ByVal text As String, ByVal busy As Boolean)

            ShowStatusDetailed(text, busy, Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlText))

        End Sub

        ''' <summary>
        ''' Sets the status in the status bar as per the parent application specified.
        ''' </summary>
        ''' <param name="text">The text to display.</param>
        ''' <remarks></remarks>
        Public Sub ShowStatusDetailed(ByVal text As String, ByVal busy As Boolean, ByVal labelColor As Drawing.Color)
            ' When disabled nothing is recorded, so the timer has no new status to raise.
            If DisableStatusBar Then
                Exit Sub
            End If

            'We always set the new status as the currently required
            'status, but we mark them as to be set only if they are 
            'non-busy or have changed from busy to non-busy
            Dim nowTicks As Long = DateTime.Now.Ticks
            If busy Then
                If LastStatusBusy = False Then
                    RaiseEvent SetStatus(Nothing, text, BusyButtonImage, ReadyButtonImage, True, labelColor)
                    LastBusyStatusTicks = DateTime.Now.Ticks
                ElseIf (nowTicks - LastBusyStatusTicks) > 50 Then
                    RaiseEvent SetStatus(Nothing, text, BusyButtonImage, ReadyButtonImage, True, labelColor)
                End If
            End If
            LastStatusBusy = busy
            CurrentStatusText = text
            CurrentStatusLabelColor = labelColor
            ' Marks the status for the next timer tick, which raises it only when it is not busy.
            CurrentStatusSet = True
        End Sub

        ''' <summary>
        ''' Sets the status text and progress bar fraction.
        ''' </summary>
        ''' <param name="text">The text to display.</param><param name="pbarMin">The minimum progress bar value.</param><param name="pbarMax">The maximum progress bar value.</param><param name="pbarValue">The current progress bar value.</param>
        ''' <remarks></remarks>
        Public Sub UpdateProgressBar(ByVal text As String, ByVal busy As Boolean, ByVal pbarMin As Integer, ByVal pbarMax As Integer, ByVal pbarValue As Integer)
            If DisableStatusBar Then
                Exit Sub
            End If

            ' Keeps the value inside the bar's range; with 0..100 a value of 120 becomes 100. If
            ' pbarMin exceeds pbarMax, the value ends at pbarMin.
            If pbarValue > pbarMax Then pbarValue = pbarMax
            If pbarValue < pbarMin Then pbarValue = pbarMin
            ' The bar is raised before the text, and both are skipped when the status bar is
            ' disabled.
            RaiseEvent SetProgressBar(pbarMin, pbarMax, pbarValue)
            ShowStatus(text, busy)

        End Sub

    End Class

    ''' <summary>
    ''' Provides an interface to the outlook application for sending detailed information
    ''' to the user.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class OutlookMailer

        ''' <summary>
        ''' Creates an e-mail with a single attachment and displays it in Outlook.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub SendEmail(ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachment As String)

            ' Despite the name, this only displays a draft with one attachment.
            Dim fileList As New List(Of String)
            fileList.Add(attachment)
            CreateAndDisplayEmail(recipient, subject, body, fileList)

        End Sub

        ''' <summary>
        ''' Creates an e-mail with the given attachments and displays it in Outlook.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub CreateAndDisplayEmail(ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachments As List(Of String))

            Dim outlookApp As Object
            Dim outlookMessage As Object

            Try
                outlookApp = Nothing
                ' Outlook is late bound, so its members are resolved at run time. If the COM
                ' object cannot be created, the user is told and nothing else happens.
                outlookApp = CreateObject("Outlook.Application")
            Catch
                MsgBox(Localisation.Translator.Translate("You do not appear to have Microsoft Outlook installed on this PC.  Unable to launch e-mail client."), MsgBoxStyle.Critical, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                Exit Sub
            End Try

            Try
                ' The returned folder is discarded. An exception here ends the method in the Catch
                ' before any message is created.
                Call outlookApp.GetNamespace("MAPI").GetDefaultFolder(6)  ' 6 - olFolderInbox
                outlookMessage = outlookApp.CreateItem(0) '0 - olMailItem

                outlookMessage.To = recipient
                outlookMessage.Subject = subject
                outlookMessage.Body = body
                ' A Nothing list or a failing Add jumps to the Catch, so the draft is never
                ' displayed.
                For Each attachment As String In attachments
                    outlookMessage.attachments.Add(attachment)
                Next
                ' The draft is only displayed; sending is left to the user in Outlook.
                outlookMessage.Display()

                outlookMessage = Nothing
            Catch ex As Exception
                MsgBox(String.Format(Localisation.Translator.Translate("Unable to create email: {0}{1}{2}"), vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Critical, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
            End Try

        End Sub

        ''' <summary>
        ''' Creates an e-mail with the given attachments and displays it in Outlook.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub SendEmailWithAttachments(ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachments As List(Of String))

            CreateAndDisplayEmail(recipient, subject, body, attachments)

        End Sub

        ''' <summary>
        ''' Creates an e-mail with a single attachment and displays it in Outlook.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub SendEmailWithAttachment(ByVal recipient As String, ByVal subject As String, ByVal body As String, ByVal attachment As String)

            Dim fileList As New List(Of String)
            fileList.Add(attachment)
            SendEmailWithAttachments(recipient, subject, body, fileList)

        End Sub

    End Class


End Namespace
