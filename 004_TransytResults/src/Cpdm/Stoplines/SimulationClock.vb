Namespace Cpdm.Stoplines
''' <summary>
''' The timestep a stopline is simulating. CurrentTime counts timesteps from the start of the run;
''' the Timestep values are the positions in the cycle of this step and the two before it.
''' </summary>
Public Class SimulationClock

    Public CurrentTime As Integer
    Public CurrentTimestep As Integer
    Public PreviousTimestep As Integer
    Public PreviousPreviousTimestep As Integer

    Public Sub Reset(ByVal simulationStep As Integer, ByVal network As NetworkModel.SignalizedNetwork)
        CurrentTime = simulationStep
        CurrentTimestep = Cpdm.Timing.ModuloWrapper.WrapIntoRange(simulationStep, network.TimeSteps)
        PreviousTimestep = Cpdm.Timing.ModuloWrapper.WrapIntoRange(simulationStep - 1, network.TimeSteps)
        PreviousPreviousTimestep = Cpdm.Timing.ModuloWrapper.WrapIntoRange(simulationStep - 2, network.TimeSteps)
    End Sub

End Class
End Namespace
