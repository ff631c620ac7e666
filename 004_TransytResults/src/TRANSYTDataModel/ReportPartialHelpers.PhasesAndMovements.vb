' Flattens the nested collections of a TRANSYT network into arrays for reports. Each function
' starts at the network, walks down through its controller streams, the traffic streams returned
' by GetTrafficStreams, or its pedestrian crossings, and concatenates the items in source order.
' Duplicates are kept. ToArray runs each query at once, so callers get a fixed snapshot. The
' functions share no state and can be called in any order.
Namespace TRANSYTDataModel
  Partial Public Module ReportPartialHelpers
    Public Function SelectSignalPhases(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.SignalPhase)
      ' Phases of every controller stream are concatenated in stream order; streams with 2 and 3
      ' phases give 5 entries.
      Return network.ControllerStreams.ControllerStreams.SelectMany(Function(x) x.Phases.Phases).ToArray
    End Function

    Public Function SelectProperties(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.Properties)
      ' Select keeps exactly one entry per controller stream, so the array lines up
      ' index-for-index with the streams, including any Nothing values.
      Return network.ControllerStreams.ControllerStreams.Select(Function(x) x.Properties).ToArray
    End Function

    Public Function FilterControllerStreamResults(network As TRANSYTData.Network, _cFilter As Func(Of TRANSYTData.ControllerStreamResults, Boolean)) As ICollection(Of TRANSYTData.ControllerStreamResults)
      ' Each result is paired with its stream, but only the result is passed to the filter and
      ' returned. With two streams of 2 and 3 results where the filter passes one of each, 2
      ' results come back.
      Return network.ControllerStreams.ControllerStreams.SelectMany(Function(xCtrlrs) xCtrlrs.Resultss, Function(xCtrlrs, xCtrlrsResult) Tuple.Create(xCtrlrs, xCtrlrsResult)).Where(Function(x) _cFilter(x.Item2)).Select(Function(x) x.Item2).ToArray
    End Function

    Public Function SelectOptimisations(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.Optimisation)
      ' Gives one entry per controller stream, in the same order as SelectProperties.
      Return network.ControllerStreams.ControllerStreams.Select(Function(x) x.Optimisation).ToArray
    End Function

    ''' <summary>
    ''' Reads the conflicts held directly on each stream's AllMovements, not the per-movement
    ''' conflicts gathered by SelectMovementConflicts.
    ''' </summary>
    Public Function SelectAllMovementsConflicts(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.AllMovementsConflict)
      ' Traffic streams whose give-way data is Nothing are skipped.
      Return GetTrafficStreams(network).Where(Function(x) x.GiveWayData Is Nothing = False).SelectMany(Function(xStream) xStream.GiveWayData.AllMovements.Conflicts, Function(xStream, xConf) xConf).ToArray
    End Function

    Public Function SelectMovements(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.Movement)
      ' Traffic streams whose give-way data is Nothing are skipped, not counted as empty.
      Return GetTrafficStreams(network).Where(Function(x) x.GiveWayData Is Nothing = False).SelectMany(Function(xStream) xStream.GiveWayData.Movements, Function(xStream, xMov) xMov).ToArray
    End Function

    Public Function SelectMovementConflicts(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.MovementConflict)
      ' Flattens two levels: stream to movements, then movement to conflicts. A stream with 2
      ' movements holding 1 and 3 conflicts gives 4 entries.
      Return GetTrafficStreams(network).Where(Function(x) x.GiveWayData Is Nothing = False).SelectMany(Function(xTrStr) xTrStr.GiveWayData.Movements, Function(xTrStr, xMov) Tuple.Create(xTrStr, xMov)).SelectMany(Function(xMov) xMov.Item2.Conflicts, Function(xMov, xMovC) xMovC).ToArray
    End Function

    Public Function SelectPedestrianConflicts(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.ConflictsConflict)
      ' Gathers the conflicts of every pedestrian crossing, not of the traffic streams.
      Return network.PedestrianCrossings.PedestrianCrossings.SelectMany(Function(xPedCross) xPedCross.Conflicts.Conflicts, Function(xPedCross, xConf) xConf).ToArray
    End Function

    Public Function SelectBusesPerPath(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.BusesPerPath)
      ' Every bus path entry of every traffic stream goes into one array, with no grouping by
      ' stream.
      Return GetTrafficStreams(network).SelectMany(Function(xTrStream) xTrStream.Buses.PerPaths, Function(xTrStream, xBusesPerPath) xBusesPerPath).ToArray
    End Function

    Public Function SelectTramsPerPath(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.TramsPerPath)
      Return GetTrafficStreams(network).SelectMany(Function(xTrStream) xTrStream.Trams.PerPaths, Function(xTrStream, xTramsPerPath) xTramsPerPath).ToArray
    End Function

    Public Function SelectNormalPerPath(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.NormalPerPath)
      Return GetTrafficStreams(network).SelectMany(Function(xTrStream) xTrStream.Normal.PerPaths, Function(xTrStream, xNormalPerPath) xNormalPerPath).ToArray
    End Function

    Public Function SelectNormals(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.Normal)
      ' Gives one entry per traffic stream, in the same order as SelectBuses and
      ' SelectNormalAdvanced.
      Return GetTrafficStreams(network).Select(Of TRANSYTData.Normal)(Function(xTrStream) xTrStream.Normal).ToArray
    End Function

    Public Function SelectNormalAdvanced(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.NormalAdvanced)
      ' Reaches Advanced through each stream's Normal, so the output also has one entry per
      ' traffic stream.
      Return GetTrafficStreams(network).Select(Of TRANSYTData.NormalAdvanced)(Function(xTrStream) xTrStream.Normal.Advanced).ToArray
    End Function

    Public Function SelectBuses(network As TRANSYTData.Network) As ICollection(Of TRANSYTData.Buses)
      Return GetTrafficStreams(network).Select(Of TRANSYTData.Buses)(Function(xTrStream) xTrStream.Buses).ToArray
    End Function

  End Module
End Namespace
