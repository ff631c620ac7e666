Imports FrameworkModelUnits.Flow
Imports MeasureModel
Imports App.Stopline.Timesteps

Namespace LaneOccupancy
    Friend Class LaneOccupancyMonitor
        Inherits CellTimestepBase
        ''' <summary>
        ''' Passes every argument to CellTimestepBase unchanged; this type adds no state.
        ''' </summary>
        Public Sub New(flowIn As UnitFlowPCU, occupancyIn As Occupancy, queueIn As Occupancy, maxOccupancyIn As Occupancy, justPi As Boolean)
            MyBase.New(flowIn, occupancyIn, queueIn, maxOccupancyIn, justPi)
        End Sub

        Public Overrides Sub Dispose()
        End Sub
    End Class
End Namespace
