' Round-trips data files through the program's data file class. A file built in memory is written
' to a temporary path, opened again, and compared value by value and as serialised XML. Writing
' goes through WriteBehindTheDemoGate, which stamps the version and serialises the data as Save
' does, because SaveAs throws in demo mode. Other tests work on an unsaved file in memory to check
' analysis-set independence, undo, index-keyed lists and time segments. xUnit builds a new
' instance for each test, so the constructor starts the program's services before every test, and
' files on disk are deleted in Finally blocks.
Imports TRANSYT.DataFileNS

''' <summary>
''' New, open and save of data files, switching analysis sets, and undo, through the program's own
''' data file class. Saving is refused in demo mode, so the files are written by the code Save runs
''' once past the demo check.
''' </summary>
Public Class DataFileTests

    Public Sub New()
        ProgramServices.Start()
    End Sub

    ''' <summary>What Save stamps and writes once past the demo check.</summary>
    Private Shared Sub WriteBehindTheDemoGate(ByVal file As DataFileTransyt, ByVal path As String)
        ' Stamped before serialising, so the written file records the running program's version as
        ' the one it was last saved from.
        file.Data.AttVersionLastSavedFrom.Value = App.Common.AppHost.ElvitroApplication.Version.VersionText()
        ' WriteFile takes the serialised stream rather than the file object, so nothing here
        ' passes through SaveAs and its demo check.
        Framework.DataFileNS.DataFile.WriteFile(path, Utilities.DataModelUtilities.UtilDataModelSerialisation.SerializeToStream(file.Data))
    End Sub

    <Fact>
    Public Sub NewFileSavedAndOpenedAgainHoldsTheSameData()
        ' Built with False; the tests that take First() of the network's streams and matrices
        ' build with True instead.
        Dim created As New DataFileTransyt(False)
        ' The ampersand and angle brackets must survive XML escaping on write and unescaping on
        ' read.
        created.TransytData.FileDescription.Title.Value = "Saved & opened <again>"
        created.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.Value = "A&B,<C>"
        Dim path As String = ProgramServices.TempFileName()
        Try
            WriteBehindTheDemoGate(created, path)
            Dim opened As New DataFileTransyt(path, True)

            Assert.Equal("Saved & opened <again>", opened.TransytData.FileDescription.Title.Value)
            Assert.Equal("A&B,<C>", opened.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.Value)
            ' Comparing the whole serialised XML catches any value lost or changed in the round
            ' trip, not just the two checked above.
            Assert.Equal(created.SerialiseToXml().OuterXml, opened.SerialiseToXml().OuterXml)
            ' A freshly opened file reports no unsaved changes.
            Assert.False(opened.Dirty)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ATemplatePictureIsKeptWhenTheFileIsOpenedAndUpdated()
        Dim created As New DataFileTransyt(False)
        created.TransytData.FileDescription.TemplateImage.Value = "picture"
        Dim path As String = ProgramServices.TempFileName()
        Try
            WriteBehindTheDemoGate(created, path)
            Dim opened As New DataFileTransyt(path, True)
            ' The rule updater runs over the opened file and must not clear the template image.
            DataFileRules.RuleRegistry.DataFileUpdater.Update(opened, False)

            Assert.Equal("picture", opened.TransytData.FileDescription.TemplateImage.Value)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub SaveIsRefusedInDemoMode()
        Dim created As New DataFileTransyt(False)
        Dim path As String = ProgramServices.TempFileName()

        ' SaveAs must throw before anything is written, so the path is then checked to still not
        ' exist.
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Sub() created.SaveAs(path))

        Assert.Contains("Demo", refused.Message)
        Assert.False(IO.File.Exists(path))
    End Sub

    <Fact>
    Public Sub HandMadePlainFileIsOpenedWithItsValues()
        Dim version As String = App.Common.AppHost.ElvitroApplication.Version.VersionText()
        ' A minimal hand-written file: only some elements are given, and the namespace matches the
        ' schema's. Both version attributes are set to the running version, and equal versions are
        ' what CompareVersions treats as needing no upgrade message.
        Dim text As String =
            "<?xml version='1.0'?>" &
            "<x:TRANSYTDATA Version=""" & version & """ VersionLastSavedFrom=""" & version & """ FileOrigin=""Hand"" xmlns:x=""http://www.schemas.example/schemas/TRANSYT13FILE"">" &
            "<FileDescription><Title>Hand made</Title><Location>Test Street</Location></FileDescription>" &
            "<AnalysisSets>" &
            "<AnalysisSet Index=""1""><ID>1</ID><Name>Morning</Name></AnalysisSet>" &
            "<AnalysisSet Index=""2""><ID>2</ID><Name>Evening</Name></AnalysisSet>" &
            "</AnalysisSets>" &
            "<TRANSYTNetwork><NetworkOptions><NetworkTimings><NetworkCycleTime>72</NetworkCycleTime></NetworkTimings></NetworkOptions></TRANSYTNetwork>" &
            "<CurrentAnalysisSet>2</CurrentAnalysisSet>" &
            "</x:TRANSYTDATA>"
        Dim path As String = ProgramServices.TempFileName()
        Try
            IO.File.WriteAllText(path, text)
            Dim opened As New DataFileTransyt(path, True)

            Assert.Equal("Hand made", opened.TransytData.FileDescription.Title.Value)
            Assert.Equal("Test Street", opened.TransytData.FileDescription.Location.Value)
            Assert.Equal(72, opened.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value)
            Assert.Equal(2, opened.TransytData.AnalysisSets.AnalysisSets.Count)
            ' CurrentAnalysisSet 2 selects the set whose index is 2, the one named Evening.
            Assert.Equal("Evening", opened.AnalysisSetManager.CurrentDataSet.Name.Value)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub SwitchingAnalysisSetsKeepsTheValuesOfEachSet()
        Dim file As New DataFileTransyt(False)
        Dim sets = file.TransytData.AnalysisSets.AnalysisSets
        ' A second set is added at index 2. The first set is fetched by index 1 and selected
        ' before any value is set.
        Dim second As New TRANSYTDataModel.TRANSYTData.AnalysisSet(file.TransytData.AnalysisSets)
        second.Index.Value = 2
        sets.Add(second)
        Dim first As Framework.FrameworkData.IFrameworkAnalysisSet = file.AnalysisSetManager.GetDataSetByIndex(1)
        file.AnalysisSetManager.SelectAnalysisSet(first, False, True)
        Dim cycleTime As DataTypes.IntNode = file.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime
        ' 90 is set while the item is not yet independent, so it becomes the global value that the
        ' second set later shows.
        cycleTime.Value = 90

        ' Independent in the first set: its own value there, the global one in the second.
        file.AnalysisSetManager.ActivateIndependence(cycleTime)
        ' Once independence is activated in the first set, this 60 is held for the first set only.
        cycleTime.Value = 60
        ' Selecting a set changes what the same node reads: 90 in the second set, then 60 again
        ' back in the first.
        file.AnalysisSetManager.SelectAnalysisSet(second, False, True)
        Assert.Equal(90, cycleTime.Value)
        Assert.False(file.AnalysisSetManager.IsItemInCurrentAnalysisSet(cycleTime))

        file.AnalysisSetManager.SelectAnalysisSet(first, False, True)
        Assert.Equal(60, cycleTime.Value)
        Assert.True(file.AnalysisSetManager.IsItemInCurrentAnalysisSet(cycleTime))

        ' Back to the global value.
        file.AnalysisSetManager.SetDefault(cycleTime)
        ' SetDefault drops the first set's own value and leaves the global 90.
        Assert.Equal(90, cycleTime.Value)
    End Sub

    <Fact>
    Public Sub AnEditMarksTheFileChangedAndUndoRestoresIt()
        Dim file As New DataFileTransyt(False)
        Dim title As Framework.DataModel.Types.MetaString = file.TransytData.FileDescription.Title
        title.Value = "Before"
        ' The undo point captures the state holding Before; the edit after it marks the file
        ' changed, and Undo returns to the stored point.
        file.UndoManager.StoreUndoPoint("Title")
        title.Value = "After"

        Assert.True(file.Dirty)
        file.UndoManager.Undo()

        Assert.Equal("Before", file.TransytData.FileDescription.Title.Value)
    End Sub

    <Fact>
    Public Sub ItemsAddedToIndexKeyedListsAreFoundByTheirIndex()
        Dim file As New DataFileTransyt(True)
        Dim stream As TRANSYTDataModel.TRANSYTData.ControllerStream = file.TransytData.Network.ControllerStreams.ControllerStreams.First()
        Dim lists As New List(Of Tuple(Of Core.IModelObject, String)) From {
            Tuple.Create(Of Core.IModelObject, String)(stream.IntergreenMatrix, "IGelement"),
            Tuple.Create(Of Core.IModelObject, String)(stream.InterstageMatrix, "ISelement"),
            Tuple.Create(Of Core.IModelObject, String)(file.TransytData.Graphs, "Graph")}
        For Each list In lists
            Dim first = Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, list.Item1, list.Item1.Schema.Children(list.Item2), True)
            Dim second = Utilities.DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(file, list.Item1, list.Item1.Schema.Children(list.Item2), True)
            Dim items As IList = Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(list.Item1, list.Item2)

            ' The collection is looked up by each item's index value, not by zero-based position.
            ' The last item added carries an index equal to the count, and the one added before it
            ' carries one less.
            Dim secondIndex As Integer = DirectCast(second, Framework.DataModel.IHasIndex).Index.Value
            Assert.Equal(items.Count, secondIndex)
            Assert.Same(second, items(secondIndex))
            Assert.Same(first, items(secondIndex - 1))
        Next
    End Sub

    ''' <summary>
    ''' More time segments in the network: the refresh gives each stream and OD flow its entries for
    ''' the new segments, and switching segment (as the main window's selection does) shows that
    ''' segment's values.
    ''' </summary>
    <Fact>
    Public Sub RaisingTheSegmentCountGivesEachSegmentItsEntriesAndSwitchingShowsItsValues()
        Dim file As New DataFileTransyt(True)
        Dim network As TRANSYTDataModel.TRANSYTData.Network = file.TransytData.Network
        network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 3
        file.RaiseRefresh(True, Nothing)

        Assert.Equal(3, file.TimeSegmentManager.NumberOfTimeSegments)
        Dim element As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement = network.ODMatrices.ODMatrixs.First().FlowMatrix.Flowelements.First()
        For Each segment As Integer In {0, 1, 2, 3}
            Assert.NotNull(element.FlowsAndResultss(segment))
            For Each stream As TRANSYTDataModel.TRANSYTData.TrafficStream In network.GetAllTrafficStreams()
                Assert.NotNull(stream.Flowss(segment))
                Assert.NotNull(stream.Resultss(segment))
            Next
        Next

        ' 120 per hour is given to segment 2 only. A refresh follows each switch of segment before
        ' the helper reads, and the value shows only while segment 2 is current.
        element.FlowsAndResultss(2).BusFlow.Value = New Cpdm.Units.FlowValue(120, Cpdm.Units.Kind.Hours)
        ' Built once and used after both switches, so it reads whichever segment is current when
        ' asked.
        Dim flows As New TRANSYT.Utilities.MatrixResultantFlowsHelper(file)
        file.TimeSegmentManager.SetCurrentTimeSegment(2)
        file.RaiseRefresh(True, Nothing)
        Assert.Equal(120.0, flows.GetBusFlow(element).Value)
        file.TimeSegmentManager.SetCurrentTimeSegment(1)
        file.RaiseRefresh(True, Nothing)
        Assert.NotEqual(120.0, flows.GetBusFlow(element).Value)

        ' Back to one segment: the entries of the others go.
        network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 1
        file.RaiseRefresh(True, Nothing)
        Assert.Equal(1, element.FlowsAndResultss.Count())
    End Sub

End Class
