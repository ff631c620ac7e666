Imports TRANSYT.DataFileNS

Public Class SummaryFlowsTests

    ''' <summary>
    ''' After a run of two time segments the input report's Flows table of the summary shows each
    ''' traffic stream's flows over the modelled period: its segments' flows combined as the schema's
    ''' time aggregate for flows says (their mean), in every flow column (PCU/min, veh/min).
    ''' </summary>
    <Fact> Public Sub ReportSummaryFlowsTableShowsEachStreamsFlowsCombinedFromTheSegments()
        Dim file As DataFileTransyt = ReportTests.RunTwoSegments()

        Dim summaryTable = ReportTests.Tables(ReportTests.WriteReport(file), "Flows").First()

        Dim columns = summaryTable.First().Split("|"c)
        For Each arm In file.TransytData.Network.Arms.Arms
            Dim stream = arm.TrafficStreams.TrafficStreams.Single()
            Dim row = summaryTable.Single(Function(r) r.StartsWith(DirectCast(arm, Core.IUniquelyIdentified).UniqueID.Value & "|" & stream.UniqueID.Value & "|")).Split("|"c)
            For Each name In {"TotalFlowPCU", "TotalFlowVeh", "NormalFlowPCU", "NormalFlowVeh", "BusFlowPCU", "BusFlowVeh", "TramFlowPCU", "TramFlowVeh"}
                Dim perHour = Function(segment As Integer) DirectCast(CallByName(stream.Flowss(segment), name, CallType.Get), DataTypes.DoubleField).Value
                Dim column As Integer = Array.FindIndex(columns, Function(c) c.StartsWith(name & " "))
                Assert.Equal(((perHour(1) + perHour(2)) / 2 / 60).ToString("0.00"), row(column))
            Next
        Next
    End Sub

End Class
