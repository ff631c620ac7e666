' Worker that processes items of type U and raises DoWork with a payload typed by T and V.
Namespace ProgressReporting
    Friend Interface IWorker(Of T, U, V)
        Inherits IWorkerBase
        Event DoWork As WorkHandler
        Sub Process(ByVal item As U)
        ReadOnly Property IsBusy As Boolean
        Delegate Sub WorkHandler(ByVal sender As IWorker(Of T, U, V), ByVal e As WorkPayload(Of T, V))
    End Interface
End Namespace
