' Holds one stopline timestep's occupancy and in-flow alongside the signal, flow and pedestrian
' values passed on to the base class. It rejects NaN, infinite or negative occupancy and in-flow
' at construction, so no instance ever carries such values.
Imports FrameworkModelUnits.Flow
Imports MeasureModel
Imports App.Stopline.Timesteps
Imports OpposingFlowCapacity

Namespace App.Links

Friend Class StoplineTimestep
    Inherits StoplineTimestepBase

Public ReadOnly Occupancy As New Occupancy
Public ReadOnly InFlow As New UnitFlowPCU

Public Sub New(ByVal signalActualIn As [Boolean], ByVal signalEffectiveIn As [Boolean], ByVal resultPedPhaseIn As PeriodColour, ByVal resultGoFlowWithoutBlockingIn As UnitFlowPCU, ByVal resultGoFlowWithBlockingIn As UnitFlowPCU, ByVal resultOccupancyIn As Occupancy, ByVal resultEntryFlowIn As UnitFlowPCU, ByVal resultInFlowIn As UnitFlowPCU, ByVal resultOutFlowIn As UnitFlowPCU, ByVal justPiIn As [Boolean])
' The base class receives every argument except occupancy and in-flow, which this class keeps and
' checks itself.
MyBase.New(signalActualIn, signalEffectiveIn, resultPedPhaseIn, resultGoFlowWithoutBlockingIn, resultGoFlowWithBlockingIn, resultEntryFlowIn, resultOutFlowIn, justPiIn)
    Me.Occupancy = resultOccupancyIn
    Me.InFlow = resultInFlowIn

    ' The NaN and infinity checks run before the sign checks because NaN compares false against
    ' zero and would otherwise pass the negative test.
    If Double.IsNaN(Me.Occupancy.value) Or Double.IsInfinity(Me.Occupancy.value) Then
        Throw New ArgumentException("ERROR: Out Flow is Odd!")
    End If

    If Double.IsNaN(Me.InFlow.hour) Or Double.IsInfinity(Me.InFlow.hour) Then
        Throw New ArgumentException("ERROR: In Flow is Odd!")
    End If

    If Me.Occupancy.value < 0 Then
        Throw New ArgumentException("ERROR: Stopline Timestep Occupancy is less than 0!!")
    End If

    If Me.InFlow.hour < 0 Then
        Throw New ArgumentException("ERROR: Stopline Timestep In Flow is less than 0!!")
    End If
    
End Sub

''' <summary>
''' Cleanup is delegated entirely to the base class; nothing further is done here.
''' </summary>
Public Overloads Sub Dispose()
    MyBase.Dispose()

End Sub

End Class

End Namespace
