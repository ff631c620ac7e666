' Sets editor display rules for pedestrian crossings, their connectors, and the sides and
' conflicts nested under a crossing. The crossing-level rules run first. An item with a Side
' ancestor is then passed to ApplySideChanges and returned immediately, so it is never checked
' against conflict rules. Only items with no Side ancestor reach the ConflictsConflict lookup. The
' other helpers take a node of their own type and follow the same pattern: every matching rule
' adjusts displayState, and the result is returned.
Namespace App.TrafficStreamValidation
    Partial Friend Class CrossingChangeChecker

        Public Shared Function ApplyPedestrianCrossingChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, pedestrianCrossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            ' The second signal phase is hidden until Phase2Enabled is set.
            If item.Equals(pedestrianCrossing.Signals.Phase2) AndAlso Not pedestrianCrossing.Signals.Phase2Enabled.Value Then
                displayState.HideAndWarn()
            End If
            ' Cruise time and cruise speed follow the network-wide choice. Example: with Speeds
            ' selected, CruiseTime is marked intermediate and CruiseSpeed is left plain; with
            ' Times it is the other way round.
            If item.Equals(pedestrianCrossing.CruiseTime) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                displayState.MarkIntermediate()
            End If
            If item.Equals(pedestrianCrossing.CruiseSpeed) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Times Then
                displayState.MarkIntermediate()
            End If
            ' Lane count, crossing width and the bunching factor are hidden unless walking on red
            ' is allowed.
            If (item.Equals(pedestrianCrossing.NumberOfLanes) Or item.Equals(pedestrianCrossing.CrossingWidth) Or item.Equals(pedestrianCrossing.VehicleBunchingScalingFactor)) AndAlso Not pedestrianCrossing.AllowWalkOnRed.Value Then
                displayState.HideAndWarn()
            End If
            Dim side As TRANSYTDataModel.TRANSYTData.Side = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Side)(item.Parent)
            If side IsNot Nothing Then
                ' Returning here means the conflict lookup below runs only for items with no Side
                ' ancestor.
                Return ApplySideChanges(dataFile, side, item, displayState)
            End If
            Dim conflict As TRANSYTDataModel.TRANSYTData.ConflictsConflict = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ConflictsConflict)(item.Parent)
            If conflict IsNot Nothing Then
                Return ApplyConflictChanges(dataFile, conflict, item, displayState)
            End If
            Return displayState
        End Function

        ''' <summary>
        ''' Hides side-modelling fields: some always, others only while the flag that enables them
        ''' is off. The rules are independent, so every one that matches is applied.
        ''' </summary>
        Private Shared Function ApplySideModellingChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, sideModelling As TRANSYTDataModel.TRANSYTData.SideModelling, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            ' The traffic model field is always hidden here.
            If item.Equals(sideModelling.TrafficModel) Then
                displayState.HideAndWarn()
            End If
            ' Each limit and its penalties are hidden together while the matching Has flag is off.
            ' Example: with HasDegreeOfSaturationLimit off, the limit and both its penalties are
            ' hidden.
            If (item.Equals(sideModelling.QueueLimit) Or item.Equals(sideModelling.ExcessQueuePenalty)) AndAlso Not sideModelling.HasQueueLimit.Value Then
                displayState.HideAndWarn()
            End If
            If (item.Equals(sideModelling.DegreeOfSaturationLimit) Or item.Equals(sideModelling.ExcessDegreeOfSaturationPenalty) Or item.Equals(sideModelling.LowDegreeOfSaturationPenalty)) AndAlso Not sideModelling.HasDegreeOfSaturationLimit.Value Then
                displayState.HideAndWarn()
            End If
            If (item.Equals(sideModelling.GapAcceptingLimit) Or item.Equals(sideModelling.ExcessGapAcceptingPenalty)) AndAlso Not sideModelling.HasPedGapAcceptingPenalty.Value Then
                displayState.HideAndWarn()
            End If
            ' Stop weighting, the vehicle-in-service and random-parameter fields, initial queue,
            ' and the normal dispersal fields are all hidden unconditionally.
            If item.Equals(sideModelling.StopWeighting) Then
                displayState.HideAndWarn()
            End If
            If item.Equals(sideModelling.Advanced.TypeOfVehicleInService) Or item.Equals(sideModelling.Advanced.TypeOfRandomParameter) Or item.Equals(sideModelling.Advanced.VehicleInService) Or item.Equals(sideModelling.Advanced.RandomParameter) Then
                displayState.HideAndWarn()
            End If
            If item.Equals(sideModelling.Advanced.InitialQueue) Then
                displayState.HideAndWarn()
            End If
            If item.Equals(sideModelling.Advanced.NormalDispersalType) Or item.Equals(sideModelling.Advanced.NormalDispersalCoefficient) Or item.Equals(sideModelling.Advanced.NormalTravelTimeCoefficient) Then
                displayState.HideAndWarn()
            End If
            ' The cycle-time stream reference is hidden while AutoCycleTime is on.
            If item.Equals(sideModelling.Advanced.CycleTimeControllerStream) AndAlso sideModelling.Advanced.AutoCycleTime.Value Then
                displayState.HideAndWarn()
            End If
            ' The pedestrian gap-accepting switch depends on AllowWalkOnRed, read from the node
            ' two levels above the side modelling.
            If item.Equals(sideModelling.HasPedGapAcceptingPenalty) AndAlso Not sideModelling.Parent.Parent.AllowWalkOnRed.Value Then
                displayState.HideAndWarn()
            End If
            Return displayState
        End Function

        ''' <summary>
        ''' Shows each conflict field only under the setting that uses it.
        ''' </summary>
        Private Shared Function ApplyConflictChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, conflict As TRANSYTDataModel.TRANSYTData.ConflictsConflict, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            ' Example: with ControllingType LinkShare, ControllingLink stays shown and
            ' ControllingTrafficStream is hidden by the next rule. With TrafficStream it is the
            ' reverse. Any other type hides both.
            If item.Equals(conflict.ControllingLink) AndAlso conflict.ControllingType.Value <> TransytResults.ControllingTypeSetting.ControllingType.LinkShare Then
                displayState.HideAndWarn()
            End If
            If item.Equals(conflict.ControllingTrafficStream) AndAlso conflict.ControllingType.Value <> TransytResults.ControllingTypeSetting.ControllingType.TrafficStream Then
                displayState.HideAndWarn()
            End If
            ' Vehicle saturation flow is shown only when the direction is OutOfJunction.
            If item.Equals(conflict.VehicleSaturationFlow) AndAlso conflict.PedestrianTrafficDirection.Value <> TransytResults.FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction Then
                displayState.HideAndWarn()
            End If
            Return displayState
        End Function

        ''' <summary>
        ''' Connectors use the same cruise time/speed rule as crossings, so the field not selected
        ''' by the network option is marked intermediate.
        ''' </summary>
        Public Shared Function ApplyPedestrianConnectorChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, pedestrianCrossingConnector As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            If item.Equals(pedestrianCrossingConnector.CruiseTime) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds Then
                displayState.MarkIntermediate()
            End If
            If item.Equals(pedestrianCrossingConnector.CruiseSpeed) AndAlso dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Times Then
                displayState.MarkIntermediate()
            End If
            Return displayState
        End Function

        ''' <summary>
        ''' Hides side result fields: queue, blocking and stop results are always hidden, and the
        ''' period flows are hidden only when walking on red is not allowed.
        ''' </summary>
        Private Shared Function ApplySideResultsChanges(dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, sideResults As TRANSYTDataModel.TRANSYTData.SideResults, item As Core.IXmlTextSerializable, displayState As DataEditorFields.FieldDisplayState) As DataEditorFields.FieldDisplayState
            If item.Equals(sideResults.Advanced.MaxEndOfGreenQueueEoTS) Or item.Equals(sideResults.Advanced.MaxEndOfRedQueueEoTS) Or item.Equals(sideResults.QueuesAndBlocking.InitialQueue) Or item.Equals(sideResults.QueuesAndBlocking.MaxEndOfGreenQueue) Or item.Equals(sideResults.QueuesAndBlocking.MaxEndOfRedQueue) Or item.Equals(sideResults.QueuesAndBlocking.WastedTimeBlockingBack) Or item.Equals(sideResults.QueuesAndBlocking.WastedTimeStarvation) Or item.Equals(sideResults.QueuesAndBlocking.WastedTimeTotal) Or item.Equals(sideResults.QueuesAndBlocking.EstimatedBlocking) Or item.Equals(sideResults.StopsAndDelays.MeanStopsPerPCU) Or item.Equals(sideResults.StopsAndDelays.UniformStops) Or item.Equals(sideResults.StopsAndDelays.RandomStops) Or item.Equals(sideResults.StopsAndDelays.TotalStops) Or item.Equals(sideResults.StopsAndDelays.UnweightedCostOfStops) Or item.Equals(sideResults.StopsAndDelays.SignalledLoS) Or item.Equals(sideResults.StopsAndDelays.WeightedCostOfStops) Then
                displayState.HideAndWarn()
            End If
            ' Flow on red and the warm-up and penalty results are always hidden.
            If item.Equals(sideResults.FlowsAndSignals.FlowOnRed) Or item.Equals(sideResults.Advanced.WarmedUp) Or item.Equals(sideResults.Advanced.WarmedUpError) Or item.Equals(sideResults.Advanced.ControllerStreamPenalties) Then
                displayState.HideAndWarn()
            End If
            ' The walk-on-red flag is read from the node two levels above the results, as in the
            ' side-modelling rule.
            If (item.Equals(sideResults.PedestrianSummary.FlowDuringGapAccepting) Or item.Equals(sideResults.FlowsAndSignals.FlowDuringAfterGreen) Or item.Equals(sideResults.FlowsAndSignals.FlowDuringBeforeGreen) Or item.Equals(sideResults.FlowsAndSignals.FlowDuringGapAccepting) Or item.Equals(sideResults.FlowsAndSignals.FlowDuringGreen)) AndAlso Not sideResults.Parent.Parent.AllowWalkOnRed.Value Then
                displayState.HideAndWarn()
            End If
            Return displayState
        End Function
    End Class
End Namespace
