Imports Cpdm.Units

Namespace Cpdm.Control
    'Class to store and calculate properties of a Stopline for a given timestep
    Public Class StoplineState
        Inherits Cpdm.Cycles.SimulationResults

        '== For Queue prediction ==
        Public IsReleasing As Boolean = False  'has IQ gone? Yes = true
        Public StopTime As Duration = Duration.Zero  'IQ Stop time

        Public RecordedTime As Integer
        Public ProcessedCount As Integer


        Public CarryOverDelay As Double

        Public Sub New(inputDataIn As NetworkModel.ResettableFlowState)
            MyBase.New(inputDataIn)
        End Sub

        ''' <summary>
        ''' IsReleasing, StopTime, RecordedTime, ProcessedCount and CarryOverDelay are not cleared
        ''' here. Prepare copies most of them forward from the previous timestep instead.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()
        End Sub

    End Class

End Namespace
