Imports TRANSYT.DataFileNS
Imports RunMode = Animation.ModelRunner.RunMode

''' <summary>
''' A pedestrian crossing added to the two junctions as the diagram's Crossing mode adds it, on phase
''' A of controller 1 (Crossings > Signals), with what the Crossings screen's Side tabs and walk on
''' red settings hold.
''' </summary>
Public Class CrossingSideTests

    Friend Shared Function AddCrossing(ByVal file As DataFileTransyt) As TRANSYTDataModel.TRANSYTData.PedestrianCrossing
        Dim modify = Global.Utilities.DataModelUtilities.UtilDataModelModification
        Dim crossing = modify.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file.TransytData.Network.PedestrianCrossings)
        modify.AttachNode(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(file, crossing, False, True, False, True)
        crossing.Signals.Phase.Value = "A"
        Return crossing
    End Function

    ''' <summary>
    ''' Refreshes and runs the file with 600 PCU/h on every stream and 200 pedestrians an hour at each
    ''' side of every crossing (given after the refresh, which fills demo flows); the crossing's sides'
    ''' pedestrian results.
    ''' </summary>
    Friend Shared Function Run(ByVal file As DataFileTransyt, ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing) As TransytResults.SidePedestrianSummary()
        file.RaiseRefresh(True, Nothing)
        TwoJunctions.SetDemand(file, 600, 1800)
        For Each side In file.TransytData.Network.PedestrianCrossings.PedestrianCrossings.SelectMany(Function(anyCrossing) anyCrossing.Sides)
            side.EntryLink.GetFlow(1).TotalFlowPCU.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(200, Cpdm.Units.Kind.Hours)
        Next
        Assert.True(TwoJunctions.Run(file, RunMode.Background))
        Return crossing.Sides.Select(Function(side) side.Resultss(1).PedestrianSummary).ToArray()
    End Function

    <Fact>
    Public Sub ASidesSaturationFlowGivesItsDegreeOfSaturation()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing = AddCrossing(file)

        Dim saturation As New Dictionary(Of Double, Double())
        For Each saturationFlow As Double In {1000, 3000}
            For Each side In crossing.Sides
                side.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(saturationFlow, Cpdm.Units.Kind.Hours)
            Next
            saturation(saturationFlow) = Run(file, crossing).Select(Function(results) results.DegreeOfSaturation.Value).ToArray()
        Next

        For index As Integer = 0 To 1
            Assert.InRange(saturation(3000)(index), 0.01, 100)
            Assert.True(saturation(1000)(index) > saturation(3000)(index))
        Next
    End Sub

    ''' <summary>
    ''' Sides of 3000 PCU/h, and Allow walk on red ticked on the Crossings screen, its conflict on the
    ''' second arm's stream (phase B).
    ''' </summary>
    Friend Shared Sub WalkOnRedAcrossTheSecondArm(ByVal file As DataFileTransyt, ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
        For Each side In crossing.Sides
            side.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(3000, Cpdm.Units.Kind.Hours)
        Next
        crossing.AllowWalkOnRed.Value = True
        Dim conflict = crossing.Conflicts.Conflicts.First()
        conflict.ControllingType.Value = TransytResults.ControllingTypeSetting.ControllingType.TrafficStream
        conflict.ControllingTrafficStream.Value = file.TransytData.Network.Arms.Arms.ElementAt(1).TrafficStreams.TrafficStreams.First().DisplayID.ToString()
    End Sub

    <Fact>
    Public Sub WalkingOnRedAcrossAStreamGivesEachSideAFlowDuringGapAccepting()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing = AddCrossing(file)
        WalkOnRedAcrossTheSecondArm(file, crossing)

        For Each results In Run(file, crossing)
            Assert.True(results.FlowDuringGapAccepting.Value.hour > 0)
        Next
        ' The conflicts, given to the entry links again on the next refresh, leave the results up to date.
        file.RaiseRefresh(True, Nothing)
        Assert.True(file.ResultsUptoDate)
    End Sub

    ''' <summary>
    ''' Allow walk on red ticked while the crossing's conflict is as it starts, a link share naming no
    ''' link: the error the Errors and Warnings screen lists names the crossing, the conflict and what
    ''' it lacks, in one sentence.
    ''' </summary>
    <Fact>
    Public Sub WalkOnRedWithAConflictNamingNoLinkIsAnErrorNamingTheCrossingAndTheConflict()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing = AddCrossing(file)

        crossing.AllowWalkOnRed.Value = True
        file.Validator.Revalidate(False, Nothing)

        Assert.Contains("Pedestrian Crossing " & crossing.UniqueID.Value & ": Conflict 1 is missing its controlling Link.", file.Validator.Errors.Select(Function(issue) issue.Problem))
    End Sub

    <Fact>
    Public Sub ASidesSaturationFlowAndPedestrianSharesAreSavedAndReopened()
        Dim file As DataFileTransyt = TwoJunctions.Load()
        Dim crossing = AddCrossing(file)
        Dim side = Function(data As DataFileTransyt, index As Integer) data.TransytData.Network.PedestrianCrossings.PedestrianCrossings.First().Sides.ElementAt(index)
        For index As Integer = 0 To 1
            side(file, index).SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(1000 + index, Cpdm.Units.Kind.Hours)
            side(file, index).PedestrianUnder18s.Value = 20 + index
            side(file, index).PedestrianOver60.Value = 10 + index
            side(file, index).PedestrianImpaired.Value = 5 + index
        Next
        ' Open in the main window as File > New opens it, then reopened as File > Open opens it.
        Global.App.FileLoading.DataFileUtilities.UtilDataFile.AddExistingFile(file, True)
        ProgramServices.MainWindow()
        RunAllSetsTests.SaveAndReopen(file,
            Sub(opened)
                For index As Integer = 0 To 1
                    Assert.Equal(1000 + index, side(opened, index).SaturationFlow.Value.hour, 3)
                    Assert.Equal({20.0 + index, 10.0 + index, 5.0 + index}, {side(opened, index).PedestrianUnder18s.Value, side(opened, index).PedestrianOver60.Value, side(opened, index).PedestrianImpaired.Value})
                Next
            End Sub)
    End Sub

End Class
