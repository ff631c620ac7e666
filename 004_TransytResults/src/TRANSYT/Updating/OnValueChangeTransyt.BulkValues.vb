' When an identifier changes from an old value (startCategory) to a new one (endCategory), these
' routines carry the change into the other TRANSYT data items that refer to it. Each routine
' gathers the collections that can hold the reference and hands them, with selectors for the
' referring properties, to ReplaceStringValues for single-value fields or ReplaceCsvValues for
' comma-separated lists. ExportNetworkValues covers controller-stream references across the whole
' network. ExportSignalPhaseValues covers phase references, limited to the phase's own controller
' stream. ExportStageValues covers stage references in the delays and stage sequences of the
' stage's grandparent.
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
            ' Links, traffic streams and pedestrian crossings all name their controller stream
            ' through Signals.ControllerStream, so the same selector is used for all three below.
            Dim links = dataFileTransyt.TransytData.Network.Links.Links
            ' Traffic streams are not read from a single network collection but are gathered
            ' through ReportPartialHelpers.GetTrafficStreams.
            Dim trafficStreams = ReportPartialHelpers.GetTrafficStreams(dataFileTransyt.TransytData.Network)
            Dim pedestrianCrossings = dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            Dim controllerStreams = dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            ' The single OptimisationOptions object is wrapped in a one-element array so it can go
            ' through the same enumerable-based replace routine as the collections.
            Dim nodule As IEnumerable(Of OptimisationOptions) = New OptimisationOptions() {dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions}

            ReplaceStringValues(Of Link)(links, startCategory, endCategory, {Function(x) x.Signals.ControllerStream})
            ReplaceStringValues(Of TrafficStream)(trafficStreams, startCategory, endCategory, {Function(x) x.Signals.ControllerStream})
            ReplaceStringValues(Of PedestrianCrossing)(pedestrianCrossings, startCategory, endCategory, {Function(x) x.Signals.ControllerStream})
            ' Controller streams refer to other controller streams only through
            ' CycleTimeControllerStream.
            ReplaceStringValues(Of ControllerStream)(controllerStreams, startCategory, endCategory, {Function(x) x.CycleTimeControllerStream})

            ' This pass matches plain entries in the order list; for example, with old value "1"
            ' and new value "2", this call targets "1", and the next call targets "-1" and writes
            ' "-2".
            ReplaceCsvValues(Of OptimisationOptions)(nodule, startCategory, endCategory, {Function(x) x.Advanced.OptimisationOrder})
            ' Both the old and new values get a leading "-", so only the minus-prefixed entries in
            ' the optimisation order are matched, and the minus is kept when they are rewritten.
            ReplaceCsvValues(Of OptimisationOptions)(nodule, "-" + startCategory, "-" + endCategory, {Function(x) x.Advanced.OptimisationOrder})
        End Sub

        ' ========================================
        ' Bulk value setting
        ' ========================================
        Private Sub ExportSignalPhaseValues(dataFileTransyt As DataFileTransyt, signalPhase As SignalPhase, startCategory As String, endCategory As String)
            ' Queries here are deferred and only run when the replace calls enumerate them. Only
            ' items on the phase's own controller stream can name the phase.
            Dim controllerStreamId As String = signalPhase.Parent.Parent.UniqueID.Value
            ' The filter compares each link's stream ID to the UniqueID of the phase's
            ' grandparent, which is taken to be its controller stream.
            Dim linksAllowingPhase = From c In dataFileTransyt.TransytData.Network.Links.Links Where c.Signals.ControllerStream.Value = controllerStreamId
            ' This projection passes the filtered links through unchanged.
            Dim selectedLinks = From l In linksAllowingPhase Select l

            Dim trafficStreamsAllowingPhase = From c In ReportPartialHelpers.GetTrafficStreams(dataFileTransyt.TransytData.Network) Where c.Signals.ControllerStream.Value = controllerStreamId
            Dim selectedTrafficStreams = From l In trafficStreamsAllowingPhase Select l

            Dim pedestrianCrossingsAllowingPhase =
                From c In dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings Where c.Signals.ControllerStream.Value = controllerStreamId
            Dim selectedpedestrianCrossings = From l In pedestrianCrossingsAllowingPhase Select l

            ' The intergreen matrix and stage library are read from the same grandparent, so they
            ' cover only the phase's own controller stream.
            Dim intergreenMatrix As IEnumerable(Of IGelement) = signalPhase.Parent.Parent.IntergreenMatrix.IGelements
            Dim stageLibrary As IEnumerable(Of LibraryStage) = signalPhase.Parent.Parent.StageLibrary.LibraryStages

            ' Both signal phases of each item are checked for the old value.
            ReplaceStringValues(Of Link)(selectedLinks, startCategory, endCategory,
                                         {Function(x) x.Signals.Phase, Function(x) x.Signals.Phase2})
            ' Traffic streams use the same two selectors as links, restricted to the matching
            ' controller stream.
            ReplaceStringValues(Of TrafficStream)(selectedTrafficStreams, startCategory, endCategory,
                                                  {Function(x) x.Signals.Phase, Function(x) x.Signals.Phase2})
            ReplaceStringValues(Of PedestrianCrossing)(selectedpedestrianCrossings, startCategory, endCategory,
                                                       {Function(x) x.Signals.Phase, Function(x) x.Signals.Phase2})

            ' An intergreen entry may name the phase at either end, so FromPhase and ToPhase are
            ' both passed.
            ReplaceStringValues(Of IGelement)(intergreenMatrix, startCategory, endCategory,
                                              {Function(x) x.FromPhase, Function(x) x.ToPhase})

            ' PhasesInStage is a comma-separated list, so it uses the CSV replacement rather than
            ' a whole-string match.
            ReplaceCsvValues(Of LibraryStage)(stageLibrary, startCategory, endCategory,
                                              {Function(x) x.PhasesInStage})

            ' Phase delays are also taken from the grandparent and name a phase through their
            ' single Phase field.
            Dim phaseDelays As IEnumerable(Of PhaseDelay) = signalPhase.Parent.Parent.Delays.Delays
            ReplaceStringValues(Of PhaseDelay)(phaseDelays, startCategory, endCategory,
                                               {Function(x) x.Phase})
        End Sub

        ' ========================================
        ' Bulk value setting
        ' ========================================
        Private Sub ExportStageValues(dataFileTransyt As DataFileTransyt, libraryStage As LibraryStage, startCategory As String, endCategory As String)
            ' Delays and stage sequences are taken from the stage's grandparent, so only that
            ' group's references are touched.
            Dim phaseDelays As IEnumerable(Of PhaseDelay) = libraryStage.Parent.Parent.Delays.Delays
            ' Both ends of each delay are checked, so a stage that is either the from or the to
            ' stage gets renamed.
            Dim stageSequences As IEnumerable(Of StageSequence) = libraryStage.Parent.Parent.StageSequences.StageSequences
            ReplaceStringValues(Of PhaseDelay)(phaseDelays, startCategory, endCategory,
                                               {Function(x) x.FromStage, Function(x) x.ToStage})

            ' Each stage sequence holds two ID lists, the normal and the multiple-cycling one, and
            ' both go through the CSV replacement so a renamed stage is updated in either list.
            ReplaceCsvValues(Of StageSequence)(stageSequences, startCategory, endCategory,
                                               {Function(x) x.StageIDs, Function(x) x.MultipleCyclingStageIDs})
        End Sub

    End Class
End Namespace
