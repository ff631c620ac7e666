' Link source that pushes flow into a downstream giveway controller and passes an optional
' upstream controller along. Both offset methods turn the source's dispersion start into whole
' timesteps. ApplyOffset hands that value, with the flow multiplier and dispersion factor, to
' PropagateFlow. ApplyOffsetWithCycle adds a caller-supplied timestep and uses
' PropagateGivewayFlow.
Namespace Cpdm.Sources
Public Class SignalizedLinkSource
    Inherits Cpdm.Sources.LinkSourceBase
    Public ReadOnly DownstreamSignal As Cpdm.Approaches.GivewayController
    Public ReadOnly UpstreamSignal As Cpdm.Approaches.GivewayController
    Public Sub New(ByVal networkIn As App.NetworkSimulation.NetworkSimulator, ByVal sourceIn As NetworkModel.LinkSource, ByVal upstreamLinkIn As App.Stoplines.StoplineBase, ByVal downstreamLinkIn As App.Stoplines.StoplineBase)
        MyBase.New(networkIn, sourceIn, upstreamLinkIn, downstreamLinkIn)
        UpstreamSignal = Nothing
        ' Throws InvalidCastException unless the downstream link is a GivewayController.
        ' UpstreamSignal stays Nothing when the upstream stopline is a cell transmission one.
        DownstreamSignal = CType(downstreamLinkIn, Cpdm.Approaches.GivewayController)
        ' A non-Mixed upstream link that is not a GivewayController makes this cast throw
        ' InvalidCastException.
        If upstreamLinkIn.Stopline.InputData._modelType <> NetworkModel.SideKind.Mixed Then
            UpstreamSignal = CType(upstreamLinkIn, Cpdm.Approaches.GivewayController)
        End If
    End Sub
    Public Sub ApplyOffset()
        ' CInt rounds half to even: a 7 s start over a 2 s timestep is 3.5 and becomes 4, while 5
        ' s over 2 s is 2.5 and becomes 2. A zero timestep length makes CInt throw
        ' OverflowException.
        Dim startQ As Integer = CInt(InputData._dispersionStart.second / Network.InputData.TimestepLength.second)
        DownstreamSignal.PropagateFlow(startQ, UpstreamSignal, InputData.FlowMultiplier, InputData._dispersionFactor)
    End Sub
    Public Sub ApplyOffsetWithCycle(ByVal timestep As Integer)
        Dim intervalQ As Integer = CInt(InputData._dispersionStart.second / Network.InputData.TimestepLength.second)
        ' The argument order differs from PropagateFlow: the dispersion factor comes before the
        ' flow multiplier.
        DownstreamSignal.PropagateGivewayFlow(timestep, UpstreamSignal, intervalQ, InputData._dispersionFactor, InputData.FlowMultiplier)
    End Sub
End Class
End Namespace
