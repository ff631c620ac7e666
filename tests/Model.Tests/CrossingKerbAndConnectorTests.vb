Imports TRANSYT.DataFileNS
Imports TransytResults
Imports RunMode = Animation2.ModelRunner.RunMode

''' <summary>
''' A crossing's sides as the Crossings screen's Side tabs and the diagram's side menu give them (the
''' kind of kerb at each end), in the runs that follow.
''' </summary>
Public Class CrossingKerbAndConnectorTests

    <Fact>
    Public Sub AnIslandAtOneEndGivesEachSideItsWalkOnRedStyleAndTheRunFollowsIt()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing = CrossingSideTests.AddCrossing(file)
        CrossingSideTests.WalkOnRedAcrossTheSecondArm(file, crossing)
        Dim styles = Function() crossing.Sides.Select(Function(side) side.EntryLink.WalkOnRedData.PedestrianCrossingStyle.Value).ToArray()

        Dim pavement = CrossingSideTests.Run(file, crossing).Select(Function(results) results.FlowDuringGapAccepting.Value.hour).ToArray()
        Assert.Equal({PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToPavement, PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToPavement}, styles())
        ' Side 1's end an island, as the diagram's side menu sets it: its pedestrians cross from the
        ' island, side 2's to it.
        crossing.Sides.First().PedestrianCrossingStyle.Value = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island
        Dim island = CrossingSideTests.Run(file, crossing).Select(Function(results) results.FlowDuringGapAccepting.Value.hour).ToArray()

        Assert.Equal({PedestrianCrossingSetting.PedestrianCrossingStyle.IslandToPavement, PedestrianCrossingSetting.PedestrianCrossingStyle.PavementToIsland}, styles())
        Assert.NotEqual(pavement, island)
    End Sub

End Class
