Namespace Cpdm.Cycles
    Public Class StoplineSaturation
        Inherits App.Traffic.Flow.GivewayLinkModel
        Public Sub New(networkIn As App.NetworkSimulation.NetworkSimulator, inputDataIn As NetworkModel.CtmLink)
            MyBase.New(networkIn, inputDataIn)
        End Sub

        Protected Overrides Sub ApplyFlowLimit()
            PropagateFlow()
        End Sub

        ''' <summary>
        ''' Summed arrivals joining the queue over summed departures for the cycle. Both sums are divided by the cycle
        ''' time, so it cancels. No arrivals give 0. Zero departures gives 999999, and that check
        ''' comes last so it wins when both are zero.
        ''' </summary>
        Protected Overrides Function ComputeDemandRatio() As Double
            Dim total As Double = 0.0
            Dim avgDepRate As Double = 0.0

            For i As Integer = 0 To Me._network.InputData.TimeSteps - 1
                total += Me.Timesteps(i).FlowSum
            Next
            avgDepRate = total / Me._network.InputData.CycleLength.second

            total = 0.0
            Dim intTotalTimeSteps As Integer = Me._network.InputData.TimeSteps
            For Each obj As Cpdm.Approaches.GivewayController In Me.LinksPdm
                For j As Integer = 0 To intTotalTimeSteps - 1
                    total += obj.States(j).Inflow
                Next
            Next
            Dim avgQueueRate As Double = total / Me._network.InputData.CycleLength.second
            Dim PRR_Average As Double = avgQueueRate / avgDepRate
            If avgQueueRate = 0 Then PRR_Average = 0.0
            If avgDepRate = 0 Then PRR_Average = 999999D


            ComputeDemandRatio = PRR_Average
        End Function

    End Class
End Namespace
