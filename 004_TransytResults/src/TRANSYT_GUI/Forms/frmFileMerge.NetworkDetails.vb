' Two routines read the network from the loaded _transytDataFile and pass its collections to
' ProcessEachItem or MapAndApply. Each call pairs a collection with a selector from
' DelegateCache.Instance and with a callback that receives the selected MetaString.
' WriteNetworkDetails covers links, traffic streams, pedestrian crossings and the advanced
' optimisation options, sending results through an AffixWrapContext. WriteConflictDetails covers
' links, sources, conflicts, priority T-junctions, roundabout entries and crossroads, sending
' results through a MergeTextWriter. In both routines the prefix and suffix are set on the
' callback's owner before any item is processed, and _transytDataFile and its TransytData must be
' set before either routine runs.
Imports FrameworkGui.Classes
Imports FrameworkGui.Forms
Imports System.Drawing.Design
Imports Framework.DataModel.Types
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTUserControls.TimingsUserControls
Imports FrameworkGui
Imports Core

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Applies the prefix and suffix through one AffixWrapContext in four passes: links, then
    ''' traffic streams, then pedestrian crossings, then the advanced optimisation options, made in
    ''' that order.
    ''' </summary>
    Private Sub WriteNetworkDetails(prefix As String, suffix As String)
        ' The context carries the form and both affixes, so the delegates bound to it below need
        ' only the value to wrap.
        Dim context As New AffixWrapContext()
        context.Form = Me
        context.Prefix = prefix
        context.Suffix = suffix
        ' One delegate bound to this context is reused by the three per-item passes, so they all
        ' see the same prefix and suffix.
        Dim applyAffix As Action(Of MetaString) = AddressOf context.ApplyAffix
        Dim transytNetwork As Network = Me._transytDataFile.TransytData.Network
        Dim links As IUniqueIndexed(Of Link) = transytNetwork.Links.Links
        Me.ProcessEachItem(Of Link, MetaString)(links, AddressOf DelegateCache.Instance.LinkControllerStream, applyAffix)
        ' Traffic streams are gathered by a helper from the whole network rather than read from a
        ' single collection property.
        Dim trafficStreams As ICollection(Of TrafficStream) = ReportPartialHelpers.GetTrafficStreams(transytNetwork)
        Me.ProcessEachItem(Of TrafficStream, MetaString)(trafficStreams, AddressOf DelegateCache.Instance.TrafficStreamControllerStream, applyAffix)
        Dim crossings As IUniqueIndexed(Of PedestrianCrossing) = transytNetwork.PedestrianCrossings.PedestrianCrossings
        Me.ProcessEachItem(Of PedestrianCrossing, MetaString)(crossings, AddressOf DelegateCache.Instance.PedestrianCrossingControllerStream, applyAffix)
        ' The advanced options are one object, not a collection, so MapAndApply is called once
        ' with a MetaCSV selector and the context's CSV variant of the affix callback.
        Dim advanced As OptimisationOptionsAdvanced = transytNetwork.NetworkOptions.OptimisationOptions.Advanced
        Me.MapAndApply(Of OptimisationOptionsAdvanced, MetaCSV)(advanced, AddressOf DelegateCache.Instance.OptimisationAdvancedOrder, AddressOf context.ApplyAffixCsv)
    End Sub

    ''' <summary>
    ''' Applies the prefix and suffix to link-related values across every conflict-bearing part of
    ''' the network, calling ProcessEachItem once per collection and selector pair in the order
    ''' written.
    ''' </summary>
    Private Sub WriteConflictDetails(prefix As String, suffix As String)
        ' The writer stores the affixes before any callback runs, and every pass below shares this
        ' single instance through wrap.
        Dim writer As New MergeTextWriter() With {.Prefix = prefix, .Suffix = suffix}
        ' Binding Wrap once means every ProcessEachItem call in this method reports into the same
        ' writer.
        Dim wrap As Action(Of MetaString) = AddressOf writer.Wrap
        Dim transytNetwork As Network = Me._transytDataFile.TransytData.Network
        Dim links As IUniqueIndexed(Of Link) = transytNetwork.Links.Links
        Me.ProcessEachItem(Of Link, MetaString)(links, AddressOf DelegateCache.Instance.LinkMajorLink, wrap)
        ' Link sources and traffic stream sources are fetched by separate helpers and each gets
        ' its own selector.
        Dim linkSources As ICollection(Of LinkSourcesSource) = ReportPartialHelpers.GetLinkSourcesSources(transytNetwork)
        Me.ProcessEachItem(Of LinkSourcesSource, MetaString)(linkSources, AddressOf DelegateCache.Instance.LinkSourceLink, wrap)
        Dim trafficStreamSources As ICollection(Of TrafficStreamSourcesSource) = ReportPartialHelpers.GetTrafficStreamSources2(transytNetwork)
        Me.ProcessEachItem(Of TrafficStreamSourcesSource, MetaString)(trafficStreamSources, AddressOf DelegateCache.Instance.TrafficStreamSourceLink, wrap)
        ' The next three passes cover give-way conflicts, all-movements conflicts and movement
        ' conflicts, each with its own helper and selector.
        Dim giveWayConflicts As ICollection(Of LinkGiveWayDataConflict) = ReportPartialHelpers.GetLinkGiveWayDataConflicts2(transytNetwork)
        Me.ProcessEachItem(Of LinkGiveWayDataConflict, MetaString)(giveWayConflicts, AddressOf DelegateCache.Instance.LinkGiveWayConflictControllingLink, wrap)
        Dim allMovementsConflicts As ICollection(Of AllMovementsConflict) = ReportPartialHelpers.SelectAllMovementsConflicts(transytNetwork)
        Me.ProcessEachItem(Of AllMovementsConflict, MetaString)(allMovementsConflicts, AddressOf DelegateCache.Instance.AllMovementsConflictControllingLink, wrap)
        Dim movementConflicts As ICollection(Of MovementConflict) = ReportPartialHelpers.SelectMovementConflicts(transytNetwork)
        Me.ProcessEachItem(Of MovementConflict, MetaString)(movementConflicts, AddressOf DelegateCache.Instance.MovementConflictControllingLink, wrap)
        ' Pedestrian conflicts use the ConflictsConflict type with a selector separate from the
        ' movement conflicts.
        Dim pedestrianConflicts As ICollection(Of ConflictsConflict) = ReportPartialHelpers.SelectPedestrianConflicts(transytNetwork)
        Me.ProcessEachItem(Of ConflictsConflict, MetaString)(pedestrianConflicts, AddressOf DelegateCache.Instance.ConflictsConflictControllingLink, wrap)
        ' GetPriorityTJunctions is called again before each of the six T-junction passes, which
        ' differ only in the entry selector: AB, AC, BA, BC, CA, CB.
        Dim tJunctionsAB As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsAB, AddressOf DelegateCache.Instance.TJunctionEntryAB, wrap)
        Dim tJunctionsAC As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsAC, AddressOf DelegateCache.Instance.TJunctionEntryAC, wrap)
        Dim tJunctionsBA As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsBA, AddressOf DelegateCache.Instance.TJunctionEntryBA, wrap)
        Dim tJunctionsBC As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsBC, AddressOf DelegateCache.Instance.TJunctionEntryBC, wrap)
        Dim tJunctionsCA As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsCA, AddressOf DelegateCache.Instance.TJunctionEntryCA, wrap)
        Dim tJunctionsCB As ICollection(Of TJunction) = ReportPartialHelpers.GetPriorityTJunctions(transytNetwork)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctionsCB, AddressOf DelegateCache.Instance.TJunctionEntryCB, wrap)
        ' The same helper supplies roundabout entries twice; the first pass uses the entry
        ' selector and the second the circulating selector.
        Dim entries As ICollection(Of EntriesEntry) = ReportPartialHelpers.GetRoundaboutEntries2(transytNetwork)
        Me.ProcessEachItem(Of EntriesEntry, MetaString)(entries, AddressOf DelegateCache.Instance.EntriesEntryEntry, wrap)
        Dim circulatingEntries As ICollection(Of EntriesEntry) = ReportPartialHelpers.GetRoundaboutEntries2(transytNetwork)
        Me.ProcessEachItem(Of EntriesEntry, MetaString)(circulatingEntries, AddressOf DelegateCache.Instance.EntriesEntryCirculating, wrap)
        ' Unlike the T-junctions, the filtered crossroads list is fetched once and reused by all
        ' sixteen passes that follow.
        Dim crossRoads As IList(Of CrossRoad) = ReportPartialHelpers.GetFilteredCrossRoads(transytNetwork)
        ' Twelve entry selectors run first, one for each ordered pair of the arms A to D, such as
        ' AB, AC, AD.
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAB, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAC, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAD, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBA, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBC, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBD, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCA, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCB, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCD, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDA, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDB, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDC, wrap)
        ' Four exit selectors follow the entries, one for each arm from A to D.
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitA, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitB, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitC, wrap)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitD, wrap)
    End Sub

End Class
End Namespace
