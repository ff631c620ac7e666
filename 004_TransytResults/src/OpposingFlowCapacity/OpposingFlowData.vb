' Holds the opposing-traffic inputs as read-only fields set once in the constructor: a timestep
' count, flow, bunched share, speed and saturation flow.
Imports Cpdm.Units

Namespace OpposingFlowCapacity
Friend Class OpposingFlowData
    Public ReadOnly TimestepsOver As Integer
    Public ReadOnly OpposingFlow As FlowRate
    Public ReadOnly OpposingFlowBunched As Double
    Public ReadOnly OpposingVehicleSpeed As Speed
    Public ReadOnly OpposingVehicleSatFlow As FlowRate

    Public Sub New(timestepsOverIn As Integer, opposingFlowIn As FlowRate, opposingFlowBunchedIn As Double, opposingVehicleSpeedIn As Speed, opposingVehicleSatFlowIn As FlowRate)
        Me.TimestepsOver = timestepsOverIn
        Me.OpposingFlow = opposingFlowIn
        Me.OpposingFlowBunched = opposingFlowBunchedIn
        Me.OpposingVehicleSpeed = opposingVehicleSpeedIn
        Me.OpposingVehicleSatFlow = opposingVehicleSatFlowIn

        'shout out for debugging purposes
        If Debugger.IsAttached Then
            ' NaN or infinite values are rejected only while a debugger is attached. This covers
            ' speed, flow per pcu and per vehicle, and saturation flow per vehicle. Without a
            ' debugger any value is stored as given, and OpposingFlowBunched and TimestepsOver are
            ' never checked.
            If Double.IsNaN(Me.OpposingVehicleSpeed.mps) Then Throw New Exception("Vehicle speed is odd!")
            If Double.IsInfinity(Me.OpposingVehicleSpeed.mps) Then Throw New Exception("Vehicle speed is odd!")
            If Double.IsNaN(Me.OpposingFlow.pcu.hour) Then Throw New Exception("Opposing Flow is odd!")
            If Double.IsInfinity(Me.OpposingFlow.pcu.hour) Then Throw New Exception("Opposing Flow is odd!")
            If Double.IsNaN(Me.OpposingFlow.veh.hour) Then Throw New Exception("Opposing Flow is odd!")
            If Double.IsInfinity(Me.OpposingFlow.veh.hour) Then Throw New Exception("Opposing Flow is odd!")

            If Double.IsNaN(Me.OpposingVehicleSatFlow.veh.hour) Then Throw New Exception("Opposing Flow is odd!")
            If Double.IsInfinity(Me.OpposingVehicleSatFlow.veh.hour) Then Throw New Exception("Opposing Flow is odd!")
        End If

    End Sub
End Class
End Namespace
