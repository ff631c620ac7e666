' Abstract base for a link's timestep, holding its entry and out flows; derived classes supply the
' cells. Unless justPi is set, the constructor rejects NaN, infinite or negative hourly flows.
' Unlike cells, there is no tolerance and no clamping, so with justPi set the flows are kept
' exactly as given.
Namespace App.Stopline.Timesteps
Public MustInherit Class LinkTimestepBase
    Public MustOverride ReadOnly Property Cells As CellTimestepBase()
    Public ReadOnly OutFlow As FrameworkModelUnits.Flow.UnitFlowPCU
    Public ReadOnly EntryFlow As FrameworkModelUnits.Flow.UnitFlowPCU
    Public Sub New(resultEntryFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, resultOutFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU, justPi As Boolean)
        EntryFlow = resultEntryFlowIn
        OutFlow = resultOutFlowIn

        If Not justPi Then
            ' The NaN test must come first: NaN < 0 is False, so the negative checks below would
            ' let NaN through.
            If Double.IsNaN(EntryFlow.hour) Or Double.IsInfinity(EntryFlow.hour) Then Throw New ArgumentException("ERROR: Entry Flow is Odd!")
            If Double.IsNaN(OutFlow.hour) Or Double.IsInfinity(OutFlow.hour) Then Throw New ArgumentException("ERROR: Out Flow is Odd!")

            If EntryFlow.hour < 0 Then
                Throw New ArgumentException("ERROR: Link Timestep Entry Flow is less than 0!!")
            End If
            If OutFlow.hour < 0 Then
                Throw New ArgumentException("ERROR: Link Timestep Out Flow is less than 0!!")
            End If
        End If
    End Sub
    Public MustOverride Sub Dispose()
End Class
End Namespace
