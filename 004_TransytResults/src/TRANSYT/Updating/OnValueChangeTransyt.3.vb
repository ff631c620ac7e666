Option Strict On
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TRANSYT.Updating
    Partial Public Class OnValueChangeTransyt
        Inherits Global.DataFileRules.ValueChangeHandlerBase

        ' ========================================
        ' Bulk value setting
        ' ========================================
        Private Sub ExportNetworkValues(dataFileTransyt As DataFileTransyt, startCategory As String, endCategory As String)
            Dim links = dataFileTransyt.TransytData.Network.Links.Links
            Dim trafficStreams = ReportPartialHelpers.GetTrafficStreams(dataFileTransyt.TransytData.Network)
            Dim pedestrianCrossings = dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            Dim controllerStreams = dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            ' The network has a single OptimisationOptions, so it is wrapped in a one-element
            ' array to fit the sequence-based helpers.
            Dim nodule As IEnumerable(Of OptimisationOptions) = New OptimisationOptions() {dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions}

            ReplaceStringValues(Of Link)(links, startCategory, endCategory, {Function(x) x.FriendlyName})
            ReplaceStringValues(Of TrafficStream)(trafficStreams, startCategory, endCategory, {Function(x) x.FriendlyName})
            ReplaceStringValues(Of PedestrianCrossing)(pedestrianCrossings, startCategory, endCategory, {Function(x) x.FriendlyName})
            ReplaceStringValues(Of ControllerStream)(controllerStreams, startCategory, endCategory, {Function(x) x.FriendlyName})

            ReplaceCsvValues(Of OptimisationOptions)(nodule, startCategory, endCategory, {Function(x) x.KConstraintType})
            ' Both the old and new values get a leading "-", so only the minus-prefixed entries in
            ' KConstraintTypeOffset are matched, and the minus is kept when they are rewritten.
            ReplaceCsvValues(Of OptimisationOptions)(nodule, "-" + startCategory, "-" + endCategory, {Function(x) x.KConstraintTypeOffset})
        End Sub

        ' ========================================
        ' Bulk value setting
        ' ========================================
        Private Sub ExportSignalPhaseValues(dataFileTransyt As DataFileTransyt, signalPhase As SignalPhase, startCategory As String, endCategory As String)
            ' Queries here are deferred and only run when the replace calls enumerate them. Links
            ' with no destination signal group are skipped. AndAlso stops the chain before it
            ' dereferences a null SignalGroup.
            Dim linksAllowingPhase = From c In dataFileTransyt.TransytData.Network.Links.Links Where c.Destination.SignalGroup IsNot Nothing AndAlso c.Destination.SignalGroup.ControllerStream.SignalAspects.AspectAssignments.
                Any(Function(a) a.SignalPhase Is signalPhase)
            Dim selectedLinks = From l In linksAllowingPhase Select l

            Dim trafficStreamsAllowingPhase = From c In ReportPartialHelpers.GetTrafficStreams(dataFileTransyt.TransytData.Network) Where c.SignalGroup IsNot Nothing AndAlso c.SignalGroup.ControllerStream.SignalAspects.AspectAssignments.
                Any(Function(a) a.SignalPhase Is signalPhase)
            Dim selectedTrafficStreams = From l In trafficStreamsAllowingPhase Select l

            Dim pedestrianCrossingsAllowingPhase =
                From c In dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings Where c.SignalGroup IsNot Nothing AndAlso
                    c.SignalGroup.ControllerStream.SignalAspects.AspectAssignments.
                        Any(Function(a) a.SignalPhase Is signalPhase)
            Dim selectedpedestrianCrossings = From l In pedestrianCrossingsAllowingPhase Select l

            ' The intergreen matrix, stage library and delays all belong to the phase's
            ' grandparent.
            Dim intergreenMatrix As IEnumerable(Of IGelement) = signalPhase.Parent.Parent.IntergreenMatrix.IGelements
            Dim stageLibrary As IEnumerable(Of LibraryStage) = signalPhase.Parent.Parent.StageLibrary.LibraryStages

            ' Both the link's own name and its destination's name are checked for the old value.
            ReplaceStringValues(Of Link)(selectedLinks, startCategory, endCategory,
                                         {Function(x) x.FriendlyName, Function(x) x.Destination.FriendlyName})
            ReplaceStringValues(Of TrafficStream)(selectedTrafficStreams, startCategory, endCategory,
                                                  {Function(x) x.FriendlyName, Function(x) x.DestinationSignal.FriendlyName})
            ReplaceStringValues(Of PedestrianCrossing)(selectedpedestrianCrossings, startCategory, endCategory,
                                                       {Function(x) x.FriendlyName, Function(x) x.DestinationSignal.FriendlyName})

            ReplaceStringValues(Of IGelement)(intergreenMatrix, startCategory, endCategory,
                                              {Function(x) x.OriginPhase.FriendlyName, Function(x) x.DestinationPhase.FriendlyName})

            ' SignalAspects is a comma-separated list, so it uses the CSV replacement rather than
            ' a whole-string match.
            ReplaceCsvValues(Of LibraryStage)(stageLibrary, startCategory, endCategory,
                                              {Function(x) x.SignalAspects})

            Dim phaseDelays As IEnumerable(Of PhaseDelay) = signalPhase.Parent.Parent.Delays.Delays
            ' Both ends of each delay are checked, so a phase that is either upstream or
            ' downstream gets renamed.
            ReplaceStringValues(Of PhaseDelay)(phaseDelays, startCategory, endCategory,
                                               {Function(x) x.DownstreamPhase.FriendlyName, Function(x) x.UpstreamPhase.FriendlyName})
        End Sub

        ' ========================================
        ' Bulk value setting
        ' ========================================
        Private Sub ExportStageValues(dataFileTransyt As DataFileTransyt, libraryStage As LibraryStage, startCategory As String, endCategory As String)
            Dim phaseDelays As IEnumerable(Of PhaseDelay) = libraryStage.Parent.Parent.Delays.Delays
            Dim stageSequences As IEnumerable(Of StageSequence) = libraryStage.Parent.Parent.StageSequences.StageSequences
            ReplaceStringValues(Of PhaseDelay)(phaseDelays, startCategory, endCategory,
                                               {Function(x) x.DownstreamPhase.FriendlyName, Function(x) x.UpstreamPhase.FriendlyName})

            ' Both stage lists in each sequence are comma-separated, and they are updated together
            ' so they stay in step.
            ReplaceCsvValues(Of StageSequence)(stageSequences, startCategory, endCategory,
                                               {Function(x) x.SignalAspects, Function(x) x.SignalAspectsDuration})
        End Sub

    End Class
End Namespace
