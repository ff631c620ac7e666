Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

''' <summary>
''' Imports of other programs' files (card, layout, table, TRANED and 7F files) and the batch
''' runner's file run, each from a small hand-made file under TestFiles.
''' </summary>
Public Class FileImportTests

    Friend Shared Function TestFilePath(fileName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles", fileName)
    End Function

    ''' <summary>Opens a test file the way the program opens a file by its extension.</summary>
    Friend Shared Function OpenByExtension(fileName As String) As Network
        ProgramServices.Start()
        Dim opened = Global.App.FileLoading.DataFileUtilities.UtilDataFile.LoadFile(TestFilePath(fileName), True)
        Return DirectCast(opened, DataFileTransyt).TransytData.Network
    End Function

    ''' <summary>
    ''' Runs an import with its message boxes closed as they open and its import dialogues
    ''' answered by the console defaults (first flow group, no layout file picked).
    ''' </summary>
    Friend Shared Function WithoutDialogues(Of T)(work As Func(Of T)) As T
        ProgramServices.Start()
        Dim dialogues = Global.TransytImport.ImportUtilityHolder.UtilImport
        Global.TransytImport.ImportUtilityHolder.UtilImport = New Global.TransytImport.ConsoleDialogueService
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each form As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                                        If form.GetType().Name = "MessageBoxForm" Then form.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            Return work()
        Finally
            closer.Dispose()
            Global.TransytImport.ImportUtilityHolder.UtilImport = dialogues
        End Try
    End Function

    <Fact> Public Sub TranedFileGivesNodesLinksConnectionsAndStages()
        Dim network As Network = WithoutDialogues(Function() OpenByExtension("traned-two-nodes.tnd"))

        Assert.Equal(New String() {"101", "102", "201"}, network.Links.Links.Select(Function(l) l.UniqueID.Value).ToArray())
        Assert.Equal("2", network.FindLink("201").TrafficNode.Value)
        Assert.True(network.FindLink("102").IsSignalControlled.Value)
        Assert.False(network.FindLink("201").IsSignalControlled.Value)
        Assert.Equal(200.0, network.FindLink("201").Length.Value.metre, 3)
        Assert.Equal("101", network.FindLink("201").Sources.Sources.Single().SourceLink.Value)
        ' Node 1 was placed at (1000, 500) tenths, and moved 20 aside for its controller.
        Assert.Equal(120.0, network.GetTrafficNode("1").Netcon.Position.Value.x, 3)
        Assert.Equal(-50.0, network.GetTrafficNode("2").Netcon.Position.Value.y, 3)
        ' Link 201 is drawn from (1000, 500) to (3000, 500) tenths; its first bend is its end.
        Assert.Equal(300.0, network.FindLink("201").Netcon.Bends.Bends(0).Position.Value.x, 3)
        Assert.Equal(100.0, network.FindLink("201").Netcon.Bends.Bends(1).Position.Value.x, 3)

        Dim controller As ControllerStream = network.GetControllerStream("1")
        Assert.Equal(New String() {"101", "102"}, controller.Phases.Phases.Select(Function(p) p.UniqueID.Value).ToArray())
        Assert.Equal(New String() {"101"}, controller.getLibraryStageObjByID("1").PhasesInStage.ValueCsv.ToArray())
        Assert.Equal(2, controller.IntergreenMatrix.IGelements.Where(Function(element) element.FromPhase.Value <> element.ToPhase.Value).Count())
        ' Each LABEL card gives a label of its own, numbered in file order.
        Assert.Equal(New String() {"Main road", "Side road"}, network.Parent.Netcon.Labels.Labels.ToSortedList.Select(Function(l) l.Description.Value).ToArray())
    End Sub

    <Fact> Public Sub TranedGiveWayLinkAtTheEndOfTheFileHasItsConflictsFixedUp()
        Dim network As Network = WithoutDialogues(Function() OpenByExtension("traned-give-way-last.tnd"))

        ' Link 201's cards end the file. Its PRCTL card names no first controlling link, so its
        ' second (102, slope 0.30) moves up into the first conflict and the empty one goes.
        Dim conflicts = network.FindLink("201").GiveWayData.Conflicts
        Assert.Equal(New String() {"102"}, conflicts.Select(Function(c) c.ControllingLink.Value).ToArray())
        Assert.Equal(0.3, conflicts.Single().SlopeCoefficient.Value, 3)
    End Sub

    <Fact> Public Sub Transyt7FFileGivesLinksStagesSequenceAndStandardLayoutMovements()
        Dim imported = WithoutDialogues(Function() New Global.TransytImport.TransytImporter().LoadDataFile(TestFilePath("t7f-two-links.tin"), True))
        Dim network As Network = DirectCast(imported, DataFileTransyt).TransytData.Network

        Assert.Equal(New String() {"101", "102", "201"}, network.Links.Links.Select(Function(l) l.UniqueID.Value).OrderBy(Function(id) id).ToArray())
        Assert.Equal("1", network.FindLink("102").TrafficNode.Value)
        Assert.False(network.FindLink("201").IsSignalControlled.Value)
        Assert.Equal("101", network.FindLink("201").Sources.Sources.Single().SourceLink.Value)
        ' Card 70 places node 1 at (2, 3) in 2500ths, the node 50 aside from its controller.
        Assert.Equal(5050.0, network.GetTrafficNode("1").Netcon.Position.Value.x, 3)

        Dim controller As ControllerStream = network.GetControllerStream("1")
        Assert.Equal(New String() {"101", "102"}, controller.Phases.Phases.Select(Function(p) p.UniqueID.Value).ToArray())
        Dim sequence = controller.getStageSequenceObjByID("1")
        Assert.Equal(New String() {"1", "2"}, sequence.StageIDs.ValueCsv.ToArray())
        ' Stages start at 5 and 35 with 3 seconds of red, so they end at 32 and 2.
        Assert.Equal(New String() {"32", "2"}, sequence.StageEnds.ValueCsv.ToArray())

        ' Card 10's layout code 10 is the standard layout: a link number's last digit is its turn.
        Assert.True(network.FindLink("101").Netcon.LeftUserMovement.Value)
        Assert.True(network.FindLink("102").Netcon.AheadUserMovement.Value)
    End Sub

    <Fact> Public Sub Transyt7FStageCardWithoutStageLinkCardsLeavesTheOtherControllersImported()
        ' Node 2 has a stage card but no cards 21-27.
        Dim lines As New List(Of String)(IO.File.ReadAllLines(TestFilePath("t7f-two-links.tin")))
        lines.Insert(4, "   12    2    5    1   30   30    3")
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), "t7f-node-without-links.tin")
        IO.File.WriteAllLines(filePath, lines)

        Dim imported = WithoutDialogues(Function() New Global.TransytImport.TransytImporter().LoadDataFile(filePath, True))
        Dim network As Network = DirectCast(imported, DataFileTransyt).TransytData.Network

        Assert.NotNull(network.GetControllerStream("2"))
        Assert.Equal(New String() {"32", "2"}, network.GetControllerStream("1").getStageSequenceObjByID("1").StageEnds.ValueCsv.ToArray())
    End Sub

    <Fact> Public Sub Transyt12CardFileGivesSignalledLinksSourcesAndStages()
        Dim network As Network = OpenByExtension("t12-two-links.dat")

        Assert.Equal(New String() {"101", "102", "201"}, network.Links.Links.Select(Function(l) l.UniqueID.Value).ToArray())
        Assert.Equal("1", network.FindLink("101").TrafficNode.Value)
        Assert.True(network.FindLink("101").IsSignalControlled.Value)
        Assert.False(network.FindLink("201").IsSignalControlled.Value)
        Assert.Equal(120.0, network.FindLink("102").Length.Value.metre, 3)
        ' Demo mode draws random flows on every update, so only the flows' places are checked.
        Assert.NotNull(network.FindLink("101").Flows.getFlowsObj(1))
        Assert.Equal("101", network.FindLink("201").Sources.Sources.Single().SourceLink.Value)

        Dim controller As ControllerStream = network.GetControllerStream("1")
        Assert.Equal(New String() {"101", "102"}, controller.Phases.Phases.Select(Function(p) p.UniqueID.Value).ToArray())
        Assert.Equal(2, controller.Stages.Stages.Count)
    End Sub

    <Fact> Public Sub Transyt7SetCardFileWithoutHeadingTakesItsStageMinimumsLessTheInterstage()
        Dim imported = WithoutDialogues(Function() New Global.TransytImport.Transyt12CardImporter().LoadDataFile(TestFilePath("t7set-two-links.in"), True))
        Dim data As TRANSYTDATA = DirectCast(imported, DataFileTransyt).TransytData

        ' An older file has no heading: its first line is the title.
        Assert.Equal("Two links 7-SET test", data.FileDescription.Title.Value)
        Assert.Equal(60, data.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value)
        Dim controller As ControllerStream = data.Network.GetControllerStream("1")
        Assert.Equal(New String() {"101", "102"}, controller.Phases.Phases.Select(Function(p) p.UniqueID.Value).ToArray())
        ' Card 12 gives stage minimums 12 and 7; the links' greens end 3 s into the next stage,
        ' so each stage keeps its minimum less that 3 s interstage.
        Assert.Equal(New Integer() {9, 4}, controller.StageLibrary.LibraryStages.Select(Function(s) CInt(s.UserStageMinimum.Value)).ToArray())
        Assert.Equal(New String() {"30", "0"}, controller.getStageSequenceObjByID("1").StageEnds.ValueCsv.ToArray())
    End Sub

    <Fact> Public Sub Transyt7SetCardFileStopWeightingIsPricedAtTheFilesDelayValue()
        ' Card 1, columns 16-20: a stop weighs as 36 s of delay.
        Dim lines As New List(Of String)(IO.File.ReadAllLines(TestFilePath("t7set-two-links.in")))
        lines(1) = lines(1).Substring(0, 15) & "   36" & lines(1).Substring(20)
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), "t7set-stop-weighting.in")
        IO.File.WriteAllLines(filePath, lines)

        Dim imported = WithoutDialogues(Function() New Global.TransytImport.Transyt12CardImporter().LoadDataFile(filePath, True))
        Dim economics = DirectCast(imported, DataFileTransyt).TransytData.Network.NetworkOptions.Economics

        Dim delayValue As Double = New DataFileTransyt(False).TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value
        Assert.Equal(delayValue, economics.VehicleMonetaryValueOfDelay.Value)
        Assert.Equal(delayValue, economics.VehicleMonetaryValueOfStops.Value, 6)
    End Sub

    <Fact> Public Sub Transyt7SetCardFileWithAControllerWithoutAStageCardImportsTheOthersStages()
        ' Card 10 names controller 2, which no older stage card (11 to 18, 21 to 23) gives stages.
        Dim lines As New List(Of String)(IO.File.ReadAllLines(TestFilePath("t7set-two-links.in")))
        lines.Insert(3, "   10    2        10    8")
        Dim filePath As String = IO.Path.Combine(IO.Path.GetTempPath(), "t7set-card-10.in")
        IO.File.WriteAllLines(filePath, lines)

        Dim imported = WithoutDialogues(Function() New Global.TransytImport.Transyt12CardImporter().LoadDataFile(filePath, True))
        Dim network As Network = DirectCast(imported, DataFileTransyt).TransytData.Network

        Assert.NotNull(network.GetControllerStream("2"))
        Assert.Equal(New Integer() {9, 4}, network.GetControllerStream("1").StageLibrary.LibraryStages.Select(Function(s) CInt(s.UserStageMinimum.Value)).ToArray())
    End Sub

    <Fact> Public Sub Transyt12LayoutFileBesideTheCardFilePlacesTheStopLineNodes()
        ' The layout file is read only in an interactive import.
        Dim imported = WithoutDialogues(Function() New Global.TransytImport.Transyt12CardImporter().LoadDataFile(TestFilePath("t12-two-links.dat"), False))
        Dim network As Network = DirectCast(imported, DataFileTransyt).TransytData.Network

        ' Link 101's drawn points end at its stop line, (300, 200) drawn downwards.
        Assert.Equal(300.0, network.GetTrafficNode("1").Netcon.Position.Value.x, 3)
        Assert.Equal(-200.0, network.GetTrafficNode("1").Netcon.Position.Value.y, 3)
    End Sub

    <Theory>
    <InlineData("t13-one-junction.t13")>
    <InlineData("t14-one-junction.t14")>
    Public Sub TableFileOpenedByItsExtensionGivesItsNodesLinksPhasesAndStages(fileName As String)
        Dim network As Network = WithoutDialogues(Function() OpenByExtension(fileName))

        Dim sets = network.Parent.AnalysisSets.AnalysisSets
        Assert.Equal("Morning peak", sets.Single().Name.Value)
        Assert.Equal("Junction One", network.GetTrafficNode("1").Name.Value)
        Assert.Equal(New String() {"101", "102"}, network.Links.Links.Select(Function(l) l.UniqueID.Value).ToArray())
        Assert.Equal("1", network.FindLink("102").TrafficNode.Value)
        Assert.Equal(120.0, network.FindLink("102").Length.Value.metre, 3)
        Dim controller As ControllerStream = network.GetControllerStream("1")
        Assert.Equal(New String() {"101", "102"}, controller.Phases.Phases.Select(Function(p) p.UniqueID.Value).ToArray())
        Assert.Equal(New String() {"102"}, controller.getLibraryStageObjByID("2").PhasesInStage.ValueCsv.ToArray())
        Assert.Equal(New String() {"25", "55"}, controller.getStageSequenceObjByID("1").StageEnds.ValueCsv.ToArray())
    End Sub

    <Fact> Public Sub BatchRunnerLoadsACardFileAndRefusesItsEvaluationRunInDemoMode()
        ' The batch runner's menu item is closed in demo mode; its file run is called directly.
        Dim folder As New IO.DirectoryInfo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles"))
        Dim cardFile As New IO.FileInfo(TestFilePath("t12-two-links.dat"))
        Assert.True(Global.App.RouteCreation.BatchRunner.IsSupportedFile(cardFile))
        Assert.False(Global.App.RouteCreation.BatchRunner.IsSupportedFile(New IO.FileInfo(TestFilePath("t7f-two-links.tin"))))

        Dim row = WithoutDialogues(Function() Global.App.RouteCreation.BatchRunner.RunFile(folder, cardFile, , , True))

        ' The file loaded; the demo notice is a warning, and any warning stops an evaluation run.
        Assert.Null(row.Item5)
        Assert.Equal(-9999999.0, row.Item1)
        Assert.Equal("Validation Errors (Due to Evaluation Mode)", row.Item2)
    End Sub

End Class
