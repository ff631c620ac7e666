' Imports two-junction and three-junction comma-separated files through SyncroImport and checks
' the network built from them: traffic nodes, arms, streams, stream sources and flows. Each test
' starts the program services and loads a file from TestFiles. Streams are then picked out by
' their node and name, and sources are compared by DisplayID text.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Public Class SynchroImportTests

    <Fact> Public Sub TwoJunctionFileGivesNodesArmsStreamsSourcesAndFlows()
        ProgramServices.Start()
        Dim filePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles", "synchro-two-junctions.csv")

        Dim imported = DirectCast(New Global.TRANSYT.ImportExport.SyncroImport().LoadDataFile(filePath, True), DataFileTransyt)
        Dim network As Network = imported.TransytData.Network

        ' External nodes 11 and 12 are not junctions.
        Assert.Equal(New String() {"1", "2"}, network.TrafficNodes.TrafficNodes.Select(Function(n) n.UniqueID.Value).ToArray())
        Assert.Equal("West Junction, High St", network.GetTrafficNode("1").Name.Value)
        Assert.Equal(4, network.Arms.Arms.Count)

        ' Eastbound at junction 2 is fed by junction 1's eastbound stream, which also carries the
        ' shared right turn (600 + 50).
        Dim eastboundAt1 As TrafficStream = network.GetAllTrafficStreams().Single(Function(s) s.Parent.Parent.TrafficNode.Value = "1" AndAlso s.Name.Value = "EBT")
        Dim eastboundAt2 As TrafficStream = network.GetAllTrafficStreams().Single(Function(s) s.Parent.Parent.TrafficNode.Value = "2" AndAlso s.Name.Value = "EBT")
        ' A source names its upstream stream by DisplayID text, so the feeding stream's DisplayID
        ' is turned into a string for the comparison.
        Assert.Equal(eastboundAt1.DisplayID.ToString(), eastboundAt2.Sources.Sources.Single().SourceTrafficStream.Value)
        Assert.Empty(eastboundAt1.Sources.Sources)
        Assert.Equal(650.0, eastboundAt1.Flowss(1).TotalFlow.Value.hour, 3)
        Assert.Equal(150.0, eastboundAt1.Length.Value.metre, 3)

        ' Junction 2's eastbound stream is signalled on phase 4, and a controller stream with the
        ' node's ID exists.
        Assert.True(eastboundAt2.IsSignalControlled.Value)
        Assert.Equal("4", eastboundAt2.Signals.Phase.Value)
        Assert.NotNull(network.GetControllerStream("2"))
    End Sub

    <Fact> Public Sub ThreeJunctionFileGivesJustItsStreamsNumberedFromOne()
        ProgramServices.Start()
        Dim filePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestFiles", "synchro-three-junctions.csv")

        Dim imported = DirectCast(New Global.TRANSYT.ImportExport.SyncroImport().LoadDataFile(filePath, True), DataFileTransyt)

        ' Each arm holds one stream per movement with lanes, numbered from 1; the middle
        ' junction's southbound arm carries its left and right turns.
        Dim arms As String() = imported.TransytData.Network.Arms.Arms.Select(Function(arm) arm.TrafficNode.Value & ": " & String.Join(", ", arm.TrafficStreams.TrafficStreams.Select(Function(s) CType(s, Core.IUniquelyIdentified).UniqueID.Value & " " & s.Name.Value))).ToArray()
        ' Each entry is one arm with its stream IDs and names; the arm with two streams shows that
        ' IDs restart at 1 on each arm.
        Assert.Equal(New String() {"1: 1 EBT", "1: 1 WBT", "2: 1 EBT", "2: 1 WBT", "2: 1 SBL, 2 SBR", "3: 1 EBT", "3: 1 WBT"}, arms)

        ' Westbound traffic into junction 1 leaves junction 2 by its through stream and its
        ' southbound right turn.
        Dim streams = imported.TransytData.Network.GetAllTrafficStreams()
        ' This relies on each node holding just one stream of each name; Single throws otherwise,
        ' which fails the test.
        Dim streamAt = Function(node As String, name As String) streams.Single(Function(s) s.Parent.Parent.TrafficNode.Value = node AndAlso s.Name.Value = name)
        ' Both sides are sorted, so the check does not depend on the order in which the import
        ' lists the two sources.
        Assert.Equal(New String() {streamAt("2", "WBT").DisplayID.ToString(), streamAt("2", "SBR").DisplayID.ToString()}.OrderBy(Function(id) id), streamAt("1", "WBT").Sources.Sources.Select(Function(s) s.SourceTrafficStream.Value).OrderBy(Function(id) id))
    End Sub

End Class
