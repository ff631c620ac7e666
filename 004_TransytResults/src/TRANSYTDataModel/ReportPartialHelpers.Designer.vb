Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData
Imports System.ComponentModel

Namespace TRANSYTDataModel
Partial Public Module ReportPartialHelpers

    <Serializable()> _
    Partial Friend NotInheritable Class SelectorCache

        Public Shared ReadOnly Instance As SelectorCache

        Public Shared RoundaboutEntries As Global.System.Func(Of Roundabout, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.EntriesEntry))

        Public Shared RoundaboutEntryIdentity As Global.System.Func(Of Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry)

        Public Shared TJunctionMajorRoads As Global.System.Func(Of TJunction, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MajorRoad))

        Public Shared TJunctionMajorRoadIdentity As Global.System.Func(Of TJunction, Global.TRANSYTDataModel.TRANSYTData.MajorRoad, Global.TRANSYTDataModel.TRANSYTData.MajorRoad)

        Public Shared TJunctionMinorRoads As Global.System.Func(Of TJunction, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MinorRoad))

        Public Shared TJunctionMinorRoadIdentity As Global.System.Func(Of TJunction, Global.TRANSYTDataModel.TRANSYTData.MinorRoad, Global.TRANSYTDataModel.TRANSYTData.MinorRoad)

        Public Shared TJunctionSlopeInterceptList As Global.System.Func(Of TJunction, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TJunctionSlopeAndIntercept))

        Public Shared TJunctionSlopeInterceptIdentity As Global.System.Func(Of TJunction, Global.TRANSYTDataModel.TRANSYTData.TJunctionSlopeAndIntercept, Global.TRANSYTDataModel.TRANSYTData.TJunctionSlopeAndIntercept)

        Public Shared CrossRoadMajorRoadsA As Global.System.Func(Of CrossRoad, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MajorRoadA))

        Public Shared CrossRoadMajorRoadAIdentity As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.MajorRoadA, Global.TRANSYTDataModel.TRANSYTData.MajorRoadA)

        Public Shared CrossRoadMajorRoadsC As Global.System.Func(Of CrossRoad, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MajorRoadC))

        Public Shared CrossRoadMajorRoadCIdentity As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.MajorRoadC, Global.TRANSYTDataModel.TRANSYTData.MajorRoadC)

        Public Shared CrossRoadMinorRoadsB As Global.System.Func(Of CrossRoad, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MinorRoadB))

        Public Shared CrossRoadMinorRoadBIdentity As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.MinorRoadB, Global.TRANSYTDataModel.TRANSYTData.MinorRoadB)

        Public Shared CrossRoadMinorRoadsD As Global.System.Func(Of CrossRoad, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MinorRoadD))

        Public Shared CrossRoadMinorRoadDIdentity As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.MinorRoadD, Global.TRANSYTDataModel.TRANSYTData.MinorRoadD)

        Public Shared CrossRoadSlopeInterceptList As Global.System.Func(Of CrossRoad, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.CrossRoadSlopeAndIntercept))

        Public Shared CrossRoadSlopeInterceptIdentity As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.CrossRoadSlopeAndIntercept, Global.TRANSYTDataModel.TRANSYTData.CrossRoadSlopeAndIntercept)

        Public Shared PathHasNormalFlows As Global.System.Func(Of ODMatrixPathsPath, Boolean)

        Public Shared PathNormalFlows As Global.System.Func(Of ODMatrixPathsPath, Global.TRANSYTDataModel.TRANSYTData.ODMatrixPathsPathNormalFlows)

        Public Shared PathHasBusFlows As Global.System.Func(Of ODMatrixPathsPath, Boolean)

        Public Shared PathBusFlows As Global.System.Func(Of ODMatrixPathsPath, Global.TRANSYTDataModel.TRANSYTData.ODMatrixPathsPathBusFlows)

        Public Shared PathHasTramFlows As Global.System.Func(Of ODMatrixPathsPath, Boolean)

        Public Shared PathTramFlows As Global.System.Func(Of ODMatrixPathsPath, Global.TRANSYTDataModel.TRANSYTData.ODMatrixPathsPathTramFlows)

        Public Shared PathHasPedestrianFlows As Global.System.Func(Of ODMatrixPathsPath, Boolean)

        Public Shared PathPedestrianFlows As Global.System.Func(Of ODMatrixPathsPath, Global.TRANSYTDataModel.TRANSYTData.ODMatrixPathsPathPedestrianFlows)

        Public Shared ControllerPhaseDelays As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.PhaseDelay))

        Public Shared ControllerPhaseDelayIdentity As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.PhaseDelay, Global.TRANSYTDataModel.TRANSYTData.PhaseDelay)

        Public Shared ControllerStageSequences As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.StageSequence))

        Public Shared ControllerStageSequenceIdentity As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.StageSequence, Global.TRANSYTDataModel.TRANSYTData.StageSequence)

        Public Shared ControllerResultantStages As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ResultantStage))

        Public Shared ControllerResultantStageIdentity As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.ResultantStage, Global.TRANSYTDataModel.TRANSYTData.ResultantStage)

        Public Shared ControllerSignalPhases As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.SignalPhase))

        Public Shared ControllerSignalPhaseGroup As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.SignalPhase, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStream, Global.TRANSYTDataModel.TRANSYTData.SignalPhase))

        Public Shared ControllerPhaseGroupGreenPeriods As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStream, Global.TRANSYTDataModel.TRANSYTData.SignalPhase), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.GreenPeriod))

        Public Shared ControllerPhaseGroupGreenPeriodIdentity As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStream, Global.TRANSYTDataModel.TRANSYTData.SignalPhase), Global.TRANSYTDataModel.TRANSYTData.GreenPeriod, Global.TRANSYTDataModel.TRANSYTData.GreenPeriod)

        Public Shared TrafficStreamLaneList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane))

        Public Shared TrafficStreamLaneIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamLanesLane)

        Public Shared ControllerLibraryStages As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LibraryStage))

        Public Shared ControllerLibraryStageIdentity As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.LibraryStage, Global.TRANSYTDataModel.TRANSYTData.LibraryStage)

        Public Shared LinkHasSources As Global.System.Func(Of Link, Boolean)

        Public Shared LinkSources As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkSources)

        Public Shared LinkFlowsAdvanced As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkFlowsAdvanced)

        Public Shared LinkSignals As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkSignals)

        Public Shared LinkResultsList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkResults))

        Public Shared LinkResultGroup As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkResults, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Link, Global.TRANSYTDataModel.TRANSYTData.LinkResults))

        Public Shared LinkResultGroupResults As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Link, Global.TRANSYTDataModel.TRANSYTData.LinkResults), Global.TRANSYTDataModel.TRANSYTData.LinkResults)

        Public Shared LinkModelling As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkModelling)

        Public Shared NetworkResultsIdentity As Global.System.Func(Of NetworkResults, Global.TRANSYTDataModel.TRANSYTData.NetworkResults)

        Public Shared LinkSourcesEntry As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesEntry)

        Public Shared LinkSourceList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public Shared LinkSourceIdentity As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource)

        Public Shared LinkHasGiveWayData As Global.System.Func(Of Link, Boolean)

        Public Shared LinkGiveWayData As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayData)

        Public Shared TrafficStreamSourcesGetter As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSources)

        Public Shared ControllerSignalPhaseList As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.SignalPhase))

        Public Shared ControllerSignalPhaseIdentity As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.SignalPhase, Global.TRANSYTDataModel.TRANSYTData.SignalPhase)

        Public Shared ControllerProperties As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.Properties)

        Public Shared ControllerResultsList As Global.System.Func(Of ControllerStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStreamResults))

        Public Shared ControllerResultGroup As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.ControllerStreamResults, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStream, Global.TRANSYTDataModel.TRANSYTData.ControllerStreamResults))

        Public Shared ControllerResultGroupResults As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.ControllerStream, Global.TRANSYTDataModel.TRANSYTData.ControllerStreamResults), Global.TRANSYTDataModel.TRANSYTData.ControllerStreamResults)

        Public Shared ControllerOptimisation As Global.System.Func(Of ControllerStream, Global.TRANSYTDataModel.TRANSYTData.Optimisation)

        Public Shared TrafficStreamHasConflicts As Global.System.Func(Of TrafficStream, Boolean)

        Public Shared TrafficStreamConflictList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.AllMovementsConflict))

        Public Shared TrafficStreamConflictIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.AllMovementsConflict, Global.TRANSYTDataModel.TRANSYTData.AllMovementsConflict)

        Public Shared TrafficStreamHasMovements As Global.System.Func(Of TrafficStream, Boolean)

        Public Shared TrafficStreamMovementList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.Movement))

        Public Shared TrafficStreamMovementIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Movement, Global.TRANSYTDataModel.TRANSYTData.Movement)

        Public Shared TrafficStreamHasMovementConflicts As Global.System.Func(Of TrafficStream, Boolean)

        Public Shared TrafficStreamMovementsForConflicts As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.Movement))

        Public Shared MovementGroup As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Movement, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Movement))

        Public Shared MovementGroupConflicts As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Movement), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.MovementConflict))

        Public Shared MovementGroupConflictIdentity As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Movement), Global.TRANSYTDataModel.TRANSYTData.MovementConflict, Global.TRANSYTDataModel.TRANSYTData.MovementConflict)

        Public Shared CrossingConflictList As Global.System.Func(Of PedestrianCrossing, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ConflictsConflict))

        Public Shared CrossingConflictIdentity As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.ConflictsConflict, Global.TRANSYTDataModel.TRANSYTData.ConflictsConflict)

        Public Shared TrafficStreamBusesPerPath As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.BusesPerPath))

        Public Shared TrafficStreamBusesPerPathIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.BusesPerPath, Global.TRANSYTDataModel.TRANSYTData.BusesPerPath)

        Public Shared TrafficStreamTramsPerPath As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TramsPerPath))

        Public Shared TrafficStreamTramsPerPathIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TramsPerPath, Global.TRANSYTDataModel.TRANSYTData.TramsPerPath)

        Public Shared TrafficStreamNormalPerPath As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.NormalPerPath))

        Public Shared TrafficStreamNormalPerPathIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.NormalPerPath, Global.TRANSYTDataModel.TRANSYTData.NormalPerPath)

        Public Shared TrafficStreamNormal As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Normal)

        Public Shared TrafficStreamNormalAdvanced As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.NormalAdvanced)

        Public Shared TrafficStreamBuses As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Buses)

        Public Shared TrafficStreamBusesAdvanced As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.BusesAdvanced)

        Public Shared TrafficStreamTrams As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.Trams)

        Public Shared TrafficStreamTramsAdvanced As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TramsAdvanced)

        Public Shared TrafficStreamModellingAdvanced As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamModellingAdvanced)

        Public Shared TrafficStreamSourceList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public Shared TrafficStreamSourceIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)

        Public Shared TrafficStreamSourcesEntry As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesEntry)

        Public Shared TrafficStreamHasGiveWayData As Global.System.Func(Of TrafficStream, Boolean)

        Public Shared TrafficStreamGiveWayData As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamGiveWayData)

        Public Shared TrafficStreamModelling As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamModelling)

        Public Shared ArmTrafficStreams As Global.System.Func(Of Arm, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmTrafficStreamIdentity As Global.System.Func(Of Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStream)

        Public Shared ArmTrafficStreamsForSignals As Global.System.Func(Of Arm, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmTrafficStreamSignals As Global.System.Func(Of Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSignals)

        Public Shared CrossingSelf As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing)

        Public Shared CrossingSides As Global.System.Func(Of PedestrianCrossing, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.Side))

        Public Shared CrossingSideIdentity As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side, Global.TRANSYTDataModel.TRANSYTData.Side)

        Public Shared CrossingSignals As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossingSignals)

        Public Shared CrossingSidesForModelling As Global.System.Func(Of PedestrianCrossing, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.Side))

        Public Shared CrossingSideModelling As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side, Global.TRANSYTDataModel.TRANSYTData.SideModelling)

        Public Shared LinkFlareList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkFlaresFlare))

        Public Shared LinkFlareIdentity As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkFlaresFlare, Global.TRANSYTDataModel.TRANSYTData.LinkFlaresFlare)

        Public Shared LinkHasGiveWayConflicts As Global.System.Func(Of Link, Boolean)

        Public Shared LinkGiveWayConflictList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict))

        Public Shared LinkGiveWayConflictIdentity As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict, Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict)

        Public Shared TrafficStreamFlareList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare))

        Public Shared TrafficStreamFlareIdentity As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamFlaresFlare)

        Public Shared LinkHasModellingAdvanced As Global.System.Func(Of Link, Boolean)

        Public Shared LinkModellingAdvancedGetter As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkModellingAdvanced)

        Public Shared LinkHasModellingAdvancedPrimary As Global.System.Func(Of Link, Boolean)

        Public Shared LinkModellingAdvancedPrimary As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkModellingAdvanced)

        Public Shared LinkHasModellingAdvancedSecondary As Global.System.Func(Of Link, Boolean)

        Public Shared LinkModellingAdvancedSecondary As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkModellingAdvanced)

        Public Shared TrafficStreamResultsList As Global.System.Func(Of TrafficStream, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamResults))

        Public Shared TrafficStreamResultGroup As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamResults, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamResults))

        Public Shared TrafficStreamResultGroupResults As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStreamResults), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamResults)

        Public Shared CrossingSideList As Global.System.Func(Of PedestrianCrossing, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.Side))

        Public Shared CrossingSideGroup As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side))

        Public Shared CrossingSideGroupResults As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.SideResults))

        Public Shared CrossingSideResultGroup As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side), Global.TRANSYTDataModel.TRANSYTData.SideResults, Global.System.Tuple(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side), Global.TRANSYTDataModel.TRANSYTData.SideResults))

        Public Shared CrossingSideResultGroupResults As Global.System.Func(Of Global.System.Tuple(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.Side), Global.TRANSYTDataModel.TRANSYTData.SideResults), Global.TRANSYTDataModel.TRANSYTData.SideResults)

        Public Shared TrafficStreamIsValid As Global.System.Func(Of TrafficStream, Boolean)

        Public Shared TrafficStreamSelf As Global.System.Func(Of TrafficStream, Global.TRANSYTDataModel.TRANSYTData.TrafficStream)

        Public Shared ArmTrafficStreamsList As Global.System.Func(Of Arm, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmStreamGroup As Global.System.Func(Of Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmStreamGroupSegments As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment))

        Public Shared ArmStreamGroupSegmentIdentity As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, Global.TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)

        Public Shared LinkConflictsForGiveWay As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict))

        Public Shared LinkConflictsIdentity As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict, Global.TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict)

        Public Shared TJunctionIsValid As Global.System.Func(Of TJunction, Boolean)

        Public Shared TJunctionSelf As Global.System.Func(Of TJunction, Global.TRANSYTDataModel.TRANSYTData.TJunction)

        Public Shared TJunctionIsActive As Global.System.Func(Of TJunction, Boolean)

        Public Shared TJunctionActiveSelf As Global.System.Func(Of TJunction, Global.TRANSYTDataModel.TRANSYTData.TJunction)

        Public Shared RoundaboutEntriesAlt As Global.System.Func(Of Roundabout, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.EntriesEntry))

        Public Shared RoundaboutEntryGroup As Global.System.Func(Of Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry))

        Public Shared RoundaboutEntryGroupIsValid As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry), Boolean)

        Public Shared RoundaboutEntryGroupSelf As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry), Global.TRANSYTDataModel.TRANSYTData.EntriesEntry)

        Public Shared RoundaboutEntriesCopy As Global.System.Func(Of Roundabout, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.EntriesEntry))

        Public Shared RoundaboutEntryGroupCopy As Global.System.Func(Of Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry))

        Public Shared RoundaboutEntryGroupIsValidCopy As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry), Boolean)

        Public Shared RoundaboutEntryGroupSelfCopy As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Roundabout, Global.TRANSYTDataModel.TRANSYTData.EntriesEntry), Global.TRANSYTDataModel.TRANSYTData.EntriesEntry)

        Public Shared CrossRoadIsValid As Global.System.Func(Of CrossRoad, Boolean)

        Public Shared CrossRoadSelf As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.CrossRoad)

        Public Shared CrossRoadIsActive As Global.System.Func(Of CrossRoad, Boolean)

        Public Shared CrossRoadActiveSelf As Global.System.Func(Of CrossRoad, Global.TRANSYTDataModel.TRANSYTData.CrossRoad)

        Public Shared AssignmentLocationList As Global.System.Func(Of AssignmentMatrix, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation))

        Public Shared AssignmentLocationIdentity As Global.System.Func(Of AssignmentMatrix, Global.TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation, Global.TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation)

        Public Shared ODMatrixLocationList As Global.System.Func(Of ODMatrix, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation))

        Public Shared ODMatrixLocationIdentity As Global.System.Func(Of ODMatrix, Global.TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation, Global.TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation)

        Public Shared LinkNetconBendList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkNetconBendsBend))

        Public Shared LinkNetconBendMetaVector As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkNetconBendsBend, MetaVector)

        Public Shared ArmNetconBendList As Global.System.Func(Of Arm, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend))

        Public Shared ArmNetconBendMetaVector As Global.System.Func(Of Arm, Global.TRANSYTDataModel.TRANSYTData.ArmNetconBendsBend, MetaVector)

        Public Shared TrafficNodeMetaVector As Global.System.Func(Of TrafficNode, MetaVector)

        Public Shared ControllerStreamMetaVector As Global.System.Func(Of ControllerStream, MetaVector)

        Public Shared ControllerStreamPositionVector As Global.System.Func(Of ControllerStream, MetaVector)

        Public Shared ODMatrixMetaVector As Global.System.Func(Of ODMatrix, MetaVector)

        Public Shared ODMatrixLocationsList As Global.System.Func(Of ODMatrix, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation))

        Public Shared ODMatrixLocationMetaVector As Global.System.Func(Of ODMatrix, Global.TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation, MetaVector)

        Public Shared AssignmentMetaVector As Global.System.Func(Of AssignmentMatrix, MetaVector)

        Public Shared AssignmentLocationsList As Global.System.Func(Of AssignmentMatrix, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation))

        Public Shared AssignmentLocationMetaVector As Global.System.Func(Of AssignmentMatrix, Global.TRANSYTDataModel.TRANSYTData.AssignmentMatrixLocationsLocation, MetaVector)

        Public Shared LinkSourcesList As Global.System.Func(Of Link, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public Shared LinkSourceGroup As Global.System.Func(Of Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public Shared LinkSourceGroupNetconBendList As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSourceNetconBendsBend))

        Public Shared LinkSourceGroupNetconBendMetaVector As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Link, Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSource), Global.TRANSYTDataModel.TRANSYTData.LinkSourcesSourceNetconBendsBend, MetaVector)

        Public Shared ArmStreamsList As Global.System.Func(Of Arm, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmStreamsGroup As Global.System.Func(Of Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream, Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream))

        Public Shared ArmStreamsGroupSourceList As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public Shared ArmStreamsSourceGroup As Global.System.Func(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource, Global.System.Tuple(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public Shared ArmStreamsSourceNetconBendList As Global.System.Func(Of Global.System.Tuple(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource), Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend))

        Public Shared ArmStreamsSourceNetconBendMetaVector As Global.System.Func(Of Global.System.Tuple(Of Global.System.Tuple(Of Global.TRANSYTDataModel.TRANSYTData.Arm, Global.TRANSYTDataModel.TRANSYTData.TrafficStream), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource), Global.TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend, MetaVector)

        Public Shared CrossingNetconBendList As Global.System.Func(Of PedestrianCrossing, Global.System.Collections.Generic.IEnumerable(Of Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossingNetconBendsBend))

        Public Shared CrossingNetconBendMetaVector As Global.System.Func(Of PedestrianCrossing, Global.TRANSYTDataModel.TRANSYTData.PedestrianCrossingNetconBendsBend, MetaVector)

    End Class

End Module
End Namespace
