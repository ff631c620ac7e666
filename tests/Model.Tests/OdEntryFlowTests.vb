Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports RunMode = Animation.ModelRunner.RunMode

''' <summary>
''' The program's starter network (File > New: the OD matrix calculates its paths between its two
''' locations): flows typed into the OD matrix's entry flows reach its paths, the streams along
''' them and a run.
''' </summary>
Public Class OdEntryFlowTests

    ''' <summary>
    ''' Types the flows into the entry flow cells between the two locations (the traffic type's tab,
    ''' Buses and Trams), refreshes as the grid does after an edit, allocates them to the paths and
    ''' streams as the refresh does before the demo fills random flows, and runs the file. Returns
    ''' stream 1/1, on the path from location 2 to 1.
    ''' </summary>
    Private Shared Function TypeAndRun(file As DataFileTransyt, normal As Double, buses As Double, trams As Double) As TrafficStream
        For Each element In file.TransytData.Network.ODMatrices.ODMatrixs.Single().FlowMatrix.Flowelements.Where(Function(e) e.FromLocation.Value <> e.ToLocation.Value)
            element.FlowsAndResultss(1).NormalFlowss.Single().NormalFlow.Value = New Cpdm.Units.FlowValue(normal, Cpdm.Units.Kind.Hours)
            element.FlowsAndResultss(1).BusFlow.Value = New Cpdm.Units.FlowValue(buses, Cpdm.Units.Kind.Hours)
            element.FlowsAndResultss(1).TramFlow.Value = New Cpdm.Units.FlowValue(trams, Cpdm.Units.Kind.Hours)
        Next
        file.RaiseRefresh(True, Nothing)
        TransytFlowAllocation.FlowAllocationPathCalculation.CalculateODFlows(file, file.TransytData)
        Transyt.CycleTiming.OdMatrixLinker.ProcessOdMatrices(file, 1)
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        Return file.TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First()
    End Function

    <Fact>
    Public Sub TypedEntryFlowsReachTheStreamsOfARun()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)

        Assert.Equal(300, TypeAndRun(file, 300, 0, 0).Resultss(1).FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 3)
        Assert.Equal(600, TypeAndRun(file, 600, 0, 0).Resultss(1).FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 3)
    End Sub

    <Fact>
    Public Sub TypedBusAndTramFlowsReachTheStreamsBusAndTramResults()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)

        Dim stream As TrafficStream = TypeAndRun(file, 300, 20, 10)
        Assert.Equal(20, stream.GetBusResultAt(1).FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 3)
        Assert.Equal(10, stream.GetTramResultAt(1).FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 3)
        Assert.Equal(40, TypeAndRun(file, 300, 40, 10).GetBusResultAt(1).FlowsAndSignals.CalculatedFlowEnteringLTS.Value.hour, 3)
    End Sub

    ''' <summary>
    ''' A path that carries no flow in the segment (its calculated flows cleared after the run)
    ''' averages to its length, which its normal, bus and tram traffic each see, not that length once
    ''' per vehicle type.
    ''' </summary>
    <Fact>
    Public Sub APathWithNoFlowAveragesToItsLength()
        ProgramServices.Start()
        Dim file As New DataFileTransyt(True)
        TypeAndRun(file, 300, 20, 10)
        Dim matrix As ODMatrix = file.TransytData.Network.ODMatrices.ODMatrixs.Single()
        Dim path As ODMatrixPathsPath = matrix.Paths.Paths.First()
        For Each vehicleType In App.TransytHelpers.VehicleTypeHelper.AllVehicleTypes()
            path.FlowsAndResultss(1).SetCalculatedFlow(vehicleType, Cpdm.Units.FlowRate.Zero)
        Next

        Dim length As Double = FlareCalculation.PathAverages.SumDistance(1, file(1), path, TRANSYTDataModel.Utilities.VehicleType.Kind0)
        Assert.True(length > 0)
        Assert.Equal(length, FlareCalculation.PathAverages.GetAverageDistance(1, file(1), matrix, path, Nothing).metre, 3)
    End Sub

    ''' <summary>
    ''' With the network's vehicle-in-service type Automatic, the allocation counts the vehicles of
    ''' an unsignalled, unrestricted give-way stream as in service, and those of a signalled one not.
    ''' </summary>
    <Fact>
    Public Sub AutomaticVehicleInServiceHoldsForAnUnsignalledUnrestrictedGiveWayStreamOnly()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        file.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TypeOfVehicleInService.Value = TransytResults.VehicleInServiceSetting.VehicleInServiceType.Automatic
        Dim streams = file.TransytData.Network.Arms.Arms.Select(Function(a) a.TrafficStreams.TrafficStreams.First()).Take(2).ToList()
        For Each stream In streams
            stream.IsGiveWay.Value = True
            stream.HasRestrictedFlow.Value = False
        Next
        streams(0).IsSignalControlled.Value = False
        streams(1).IsSignalControlled.Value = True

        Dim items = TransytFlowAllocation.AllocationNetwork.Factories.NetworkFactory.BuildAllocationWithSides(file.TransytData, 1).PathItems
        Assert.True(items.Single(Function(item) item.Id = streams(0).DisplayID.ToString()).VehicleInService)
        Assert.False(items.Single(Function(item) item.Id = streams(1).DisplayID.ToString()).VehicleInService)
    End Sub

End Class
