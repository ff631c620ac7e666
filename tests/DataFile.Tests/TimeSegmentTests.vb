Imports TRANSYT.DataFileNS

Public Class TimeSegmentTests

    Public Sub New()
        ProgramServices.Start()
    End Sub

    <Fact>
    Public Sub Scratch()
        Dim file As New DataFileTransyt(True)
        Dim net = file.TransytData.Network
        net.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 3
        Dim sw = Diagnostics.Stopwatch.StartNew()
        file.RaiseRefresh(True, Nothing)
        Console.WriteLine("refresh ms " & sw.ElapsedMilliseconds)
        Console.WriteLine("mgr " & file.TimeSegmentManager.NumberOfTimeSegments)
        For Each m In net.ODMatrices.ODMatrixs
            For Each fe In m.FlowMatrix.Flowelements
                Console.WriteLine("od el " & String.Join(",", fe.FlowsAndResultss.Select(Function(f) f.AttTimesegment.Value)))
            Next
        Next
        For Each ts In net.Arms.Arms.SelectMany(Function(a) a.TrafficStreams.TrafficStreams)
            Console.WriteLine("ts flows " & String.Join(",", ts.Flowss.Select(Function(f) f.AttTimesegment.Value)) & " res " & String.Join(",", ts.Resultss.Select(Function(f) f.AttTimesegment.Value)))
        Next
        Console.WriteLine("cs res " & String.Join(",", net.ControllerStreams.ControllerStreams.First().Resultss.Select(Function(f) f.AttTimesegment.Value)))
        net.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 1
        file.RaiseRefresh(True, Nothing)
        Console.WriteLine("cs res " & String.Join(",", net.ControllerStreams.ControllerStreams.First().Resultss.Select(Function(f) f.AttTimesegment.Value)))
        For Each m In net.ODMatrices.ODMatrixs
            For Each fe In m.FlowMatrix.Flowelements
                Console.WriteLine("od el " & String.Join(",", fe.FlowsAndResultss.Select(Function(f) f.AttTimesegment.Value)))
            Next
        Next
    End Sub

End Class
