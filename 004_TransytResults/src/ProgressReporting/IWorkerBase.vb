' Progress reporting for a background job: start with an optional message and flag, report
' progress and results, read item count and cancellation.
Namespace ProgressReporting
    Public Interface IWorkerBase
        Sub Start(Optional ByVal message As String = "", Optional ByVal flag As Boolean = False)
        Sub ReportProgress(ByVal progress As Double, ByVal message As String)
        Sub ReportResult(ByVal value As Double, ByVal message As String)
        ReadOnly Property NumberOfItems As Integer
        ReadOnly Property CancellationPending As Boolean
    End Interface
End Namespace
