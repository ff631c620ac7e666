Imports TRANSYT.DataFileNS
Imports TransytResults
Imports RunMode = Animation.ModelRunner.RunMode

''' <summary>
''' A crossing's sides as the Crossings screen's Side tabs and the diagram's side menu give them (the
''' kind of kerb at each end), and two crossings joined by a connector, in the runs that follow.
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

    <Fact>
    Public Sub AConnectorsAndACrossingsLengthAndSpeedGiveTheirWalksCruiseTimesAndTheFedSideItsResults()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim connector = RunAllSetsTests.JoinTwoCrossings(file)
        connector.CruiseSpeed.Value = New Cpdm.Units.Speed(5, Cpdm.Units.SpeedUnit.KilometresPerHour)
        Dim crossings = file.TransytData.Network.PedestrianCrossings.PedestrianCrossings.ToList()
        crossings(0).CruiseSpeed.Value = New Cpdm.Units.Speed(5, Cpdm.Units.SpeedUnit.KilometresPerHour)
        Dim fedSide = crossings(1).Sides.First()

        For Each side In crossings.SelectMany(Function(crossing) crossing.Sides)
            side.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(3000, Cpdm.Units.Kind.Hours)
        Next

        Dim delay As New Dictionary(Of Double, Double)
        For Each metres As Double In {35, 350}
            connector.Length.Value = New FrameworkModelUnits.UnitDistance(metres, Cpdm.Units.Phase.Metre)
            crossings(0).Length.Value = New FrameworkModelUnits.UnitDistance(metres / 10, Cpdm.Units.Phase.Metre)
            delay(metres) = CrossingSideTests.Run(file, crossings(1)).First().MeanDelayPerPCU.Value.second
            ' The walk along the connector at its speed: 35 m at 5 km/h takes 25.2 s.
            Dim source = fedSide.EntryLink.Sources.Sources.Single(Function(joined) joined.SourceLink.Value = crossings(0).Sides.Last().ExitLink.UniqueID.Value)
            Assert.Equal(metres / 1000 / 5 * 3600, source.CruiseTime.Value, 3)
            ' The walk across the first crossing, from its side 1 to its side 2, at its speed.
            Dim across = crossings(0).Sides.Last().ExitLink.Sources.Sources.Single(Function(joined) joined.SourceLink.Value = crossings(0).Sides.First().EntryLink.UniqueID.Value)
            Assert.Equal(metres / 10 / 1000 / 5 * 3600, across.CruiseTime.Value, 3)
        Next

        Assert.NotEqual(delay(35), delay(350))
    End Sub

End Class
