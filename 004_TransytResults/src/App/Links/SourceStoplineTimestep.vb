' Holds one timestep's result for a source cell. The total flow and occupancy go to
' CellTimestepBase, and the split of flow and occupancy by LinkSource is kept in two dictionaries
' that are exposed read-only. The dictionaries are stored by reference, so any later change the
' caller makes to them shows through FlowBySource and OccupancyBySource.
Namespace App.Links
Friend Class SourceStoplineTimestep
    Inherits App.Stopline.Timesteps.CellTimestepBase

    Private m_FlowBySource As Dictionary(Of NetworkModel.LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU)
    Private m_OccupancyBySource As Dictionary(Of NetworkModel.LinkSource, MeasureModel.Occupancy)

    Public ReadOnly Property FlowBySource As Dictionary(Of NetworkModel.LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU)
        Get
            FlowBySource = Me.m_FlowBySource
        End Get
    End Property

    Public ReadOnly Property OccupancyBySource As Dictionary(Of NetworkModel.LinkSource, MeasureModel.Occupancy)
        Get
            OccupancyBySource = Me.m_OccupancyBySource
        End Get
    End Property

    Public Sub New(flowIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   occupancyIn As MeasureModel.Occupancy,
                   flowBySourceIn As Dictionary(Of NetworkModel.LinkSource, FrameworkModelUnits.Flow.UnitFlowPCU),
                   occupancyBySourceIn As Dictionary(Of NetworkModel.LinkSource, MeasureModel.Occupancy),
                   justPiIn As Boolean)
        ' The two extra occupancies passed to CellTimestepBase are always zero for a source cell.
        MyBase.New(flowIn, occupancyIn, MeasureModel.Occupancy.Zero, MeasureModel.Occupancy.Zero, justPiIn)

        ' Neither dictionary is copied or checked here. A Nothing argument is stored and later
        ' returned as is.
        Me.m_FlowBySource = flowBySourceIn
        Me.m_OccupancyBySource = occupancyBySourceIn
    End Sub

    ''' <summary>
    ''' There is nothing to release here, so the override has an empty body.
    ''' </summary>
    Public Overrides Sub Dispose()
    End Sub

End Class
End Namespace
