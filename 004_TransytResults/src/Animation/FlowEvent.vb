' Stores a traffic stream's flow rates at one moment as an immutable timed event, keyed by stream
' and movement label, with lane and crossing left as empty strings in the base.
Imports Cpdm.Units

Namespace Animation
    Friend Class FlowEvent
        Inherits TimedEvent
        Public ReadOnly FlowResult As FlowRate
        Public ReadOnly FlowMeasured As FlowRate
        Public ReadOnly FlowMax As FlowRate
        Public ReadOnly FlowLongTerm As FlowRate
        Public ReadOnly MovementShortString As String
        ''' <summary>
        ''' Flow arguments arrive measured first and result second, which differs from the field
        ''' order.
        ''' </summary>
        Public Sub New(timeIn As Duration, trafficstreamIDIn As String, movementShortStringIn As String, flowMeasuredIn As FlowRate, flowResultIn As FlowRate, flowMaxIn As FlowRate, flowLongTermIn As FlowRate)
            MyBase.New(timeIn, trafficstreamIDIn, "", "")
            MovementShortString = movementShortStringIn
            FlowResult = flowResultIn
            FlowMeasured = flowMeasuredIn
            FlowMax = flowMaxIn
            FlowLongTerm = flowLongTermIn
        End Sub
    End Class
End Namespace
