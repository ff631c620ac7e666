Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' A small network of two signalled junctions in a row, imported from a Synchro file, and its runs
''' through the program's own run path behind the demo gate (the guarded run is called directly).
''' </summary>
Friend Module TwoJunctions

    ''' <summary>Progress reporting for a run without the progress window.</summary>
    Friend NotInheritable Class Worker
        Implements ProgressReporting.IWorkerBase
        Public Sub Start(Optional message As String = "", Optional flag As Boolean = False) Implements ProgressReporting.IWorkerBase.Start
        End Sub
        Public Sub ReportProgress(progress As Double, message As String) Implements ProgressReporting.IWorkerBase.ReportProgress
        End Sub
        Public Sub ReportResult(value As Double, message As String) Implements ProgressReporting.IWorkerBase.ReportResult
        End Sub
        Public ReadOnly Property NumberOfItems As Integer Implements ProgressReporting.IWorkerBase.NumberOfItems
        Public ReadOnly Property CancellationPending As Boolean Implements ProgressReporting.IWorkerBase.CancellationPending
    End Class

    ''' <summary>
    ''' The program's starter network (one controller, an entry from each side, each on its own
    ''' stage) with a second junction added: a second controller signals both exits, each on its
    ''' own stage, so the traffic of either side passes two signals.
    ''' </summary>
    Public Function Load() As DataFileTransyt
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        Dim network = file.TransytData.Network
        Dim second = modify.CreateAndAttachNode(Of ControllerStream)(file, network.ControllerStreams, True, True)
        second.Phases.Phases.Clear()
        Dim stageIds As New List(Of String)
        For Each exitArm As Integer In {2, 3}
            Dim phase = modify.CreateAndAttachNode(Of SignalPhase)(file, second.Phases, True, False)
            Dim stage = modify.CreateAndAttachNode(Of LibraryStage)(file, second.StageLibrary, True, False)
            stage.PhasesInStage.ValueCsv = New List(Of String) From {phase.UniqueID.Value}
            stageIds.Add(stage.UniqueID.Value)
            Dim stream = network.Arms.Arms.ElementAt(exitArm).TrafficStreams.TrafficStreams.First()
            stream.IsSignalControlled.Value = True
            stream.HasRestrictedFlow.Value = True
            stream.Signals.ControllerStream.Value = second.UniqueID.Value
            stream.Signals.Phase.Value = phase.UniqueID.Value
        Next
        Dim sequence = second.StageSequences.StageSequences.First
        sequence.StageIDs.ValueCsv = stageIds
        sequence.StageEnds.ValueCsv = New List(Of String) From {"0", "45"}
        network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv =
            network.ControllerStreams.ControllerStreams.Select(Function(c) c.UniqueID.Value).ToList()
        file.RaiseRefresh(True, Nothing)
        Return file
    End Function

    ''' <summary>
    ''' Every path, stream and source carries the given flow and every stream the given saturation
    ''' flow. Set after the last refresh: a refresh in demo mode fills random flows.
    ''' </summary>
    Public Sub SetDemand(file As DataFileTransyt, flow As Double, saturationFlow As Double)
        Dim pcu As New FrameworkModelUnits.Flow.UnitFlowPCU(flow, Cpdm.Units.Kind.Hours)
        Dim vehicles As New Cpdm.Units.VehicleFlowRate(flow, Cpdm.Units.Kind.Hours)
        For Each matrix In file.TransytData.Network.ODMatrices.ODMatrixs
            For Each path In matrix.Paths.Paths
                Dim results = path.FlowsAndResultss(1)
                results.CalculatedTotalFlowPCU.Value = pcu
                results.NormalCalculatedFlowPCU.Value = pcu
                results.CalculatedTotalFlowVeh.Value = vehicles
                results.NormalCalculatedFlowVeh.Value = vehicles
            Next
        Next
        For Each arm In file.TransytData.Network.Arms.Arms
            For Each stream In arm.TrafficStreams.TrafficStreams
                stream.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(saturationFlow, Cpdm.Units.Kind.Hours)
                SetFlow(stream.GetFlowAt(1), pcu, vehicles)
                For Each source In stream.Sources.Sources
                    SetFlow(source.GetFlowAt(1), pcu, vehicles)
                Next
            Next
        Next
    End Sub

    ''' <summary>A stream's or a source's flows of one time segment (their classes share no type).</summary>
    Private Sub SetFlow(flows As Object, pcu As FrameworkModelUnits.Flow.UnitFlowPCU, vehicles As Cpdm.Units.VehicleFlowRate)
        flows.TotalFlowPCU.Value = pcu
        flows.NormalFlowPCU.Value = pcu
        flows.TotalFlowVeh.Value = vehicles
        flows.NormalFlowVeh.Value = vehicles
    End Sub

    ''' <summary>Runs the file as the program's run command does once past the demo gate.</summary>
    Public Function Run(file As DataFileTransyt, mode As Global.Animation.ModelRunner.RunMode) As Boolean
        Return file.Runner.ExecuteGuarded(True, mode, False, New Worker(), False)
    End Function

End Module
