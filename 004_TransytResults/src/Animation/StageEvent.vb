' Records a signal stage change for a controller as a timed event holding the stage id, time
' within the cycle and change type, with stream, lane and crossing ids all left empty.
Imports Cpdm.Units

Namespace Animation
    Friend Class StageEvent
        Inherits TimedEvent
        Public ReadOnly StageId As String
        Public ReadOnly TimeInCycle As Duration
        Public ReadOnly ChangeType As [Option]
        Public ReadOnly ControllerId As String
        Public Sub New(timeIn As Duration, controllerIDIn As String, stageIDIn As String, timeInCycleIn As Duration, typeIn As [Option])
            MyBase.New(timeIn, "", "", "")
            ControllerId = controllerIDIn
            StageId = stageIDIn
            TimeInCycle = timeInCycleIn
            ChangeType = typeIn
        End Sub
    End Class
End Namespace
