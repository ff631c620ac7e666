' Runs one prefix-and-suffix replace action over MetaString fields of the objects in a TRANSYT
' network, as part of the file-merge form. BuildMergeReport binds the form and the affix pair into
' a single action. It then walks each kind of network object it handles: link and stream sources,
' T-junction and crossroad arms, roundabout entries, movements and three kinds of conflict. Each
' pass calls ProcessEachItem with a collection from ReportPartialHelpers, an accessor from
' DelegateCache.Instance that picks one MetaString out of each item, and the shared action.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types
Imports TRANSYTDataModel

Namespace TRANSYT_GUI.Forms


Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild


    ''' <summary>
    ''' The prefix and suffix are captured once in the context below, so every pass in this method
    ''' uses the same pair. To apply a different pair, call the method again.
    ''' </summary>
    Private Sub BuildMergeReport(prefix As String, suffix As String)
        ' The context holds the form as well as the affixes, so ReplaceValue can work with both.
        ' Building it once keeps a single shared instance behind all passes.
        Dim replaceContext As New AffixReplaceContext() With {.Form = Me, .Prefix = prefix, .Suffix = suffix}
        ' Wrapping the instance method in an Action(Of MetaString) gives ProcessEachItem a uniform
        ' callback that takes only the MetaString, with the prefix, suffix and form already bound.
        Dim replaceAction As Action(Of MetaString) = New Action(Of MetaString)(AddressOf replaceContext.ReplaceValue)
        ' The network is read once from the form's current data file, and each helper below builds
        ' its collection from this same object.
        Dim network As TRANSYTDataModel.TRANSYTData.Network = Me._transytDataFile.TransytData.Network
        ' The type arguments name the item type and the field type. The accessor's result type,
        ' MetaString, matches the parameter of the shared action, and traffic stream sources
        ' follow the same pattern on the next line.
        Me.ProcessEachItem(Of LinkSourcesSource, MetaString)(ReportPartialHelpers.GetLinkSourcesSources(network), AddressOf DelegateCache.Instance.LinkSourceTrafficStream, replaceAction)
        Me.ProcessEachItem(Of TrafficStreamSourcesSource, MetaString)(ReportPartialHelpers.GetTrafficStreamSources2(network), AddressOf DelegateCache.Instance.TrafficStreamSourceTrafficStream, replaceAction)
        ' The T-junction collection is fetched once and reused for nine passes, one per arm field:
        ' entries AB, AC, BA, BC, CA and CB, and exits A, B and C.
        Dim tJunctions As System.Collections.Generic.ICollection(Of TRANSYTDataModel.TRANSYTData.TJunction) = ReportPartialHelpers.GetTJunctionsOfPriorityCopy(network)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryAB, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryAC, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionExitA, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryBA, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryBC, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionExitB, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryCA, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionEntryCB, replaceAction)
        Me.ProcessEachItem(Of TJunction, MetaString)(tJunctions, AddressOf DelegateCache.Instance.TJunctionExitC, replaceAction)
        ' Roundabout entries are visited for two fields, entry and circulating. Each of those
        ' passes fetches its own collection from the same helper.
        Dim entries As System.Collections.Generic.ICollection(Of EntriesEntry) = ReportPartialHelpers.GetRoundaboutEntriesSecondary(network)
        Me.ProcessEachItem(Of EntriesEntry, MetaString)(entries, AddressOf DelegateCache.Instance.EntriesEntryEntry, replaceAction)
        Dim circulatingEntries As System.Collections.Generic.ICollection(Of EntriesEntry) = ReportPartialHelpers.GetRoundaboutEntriesSecondary(network)
        Me.ProcessEachItem(Of EntriesEntry, MetaString)(circulatingEntries, AddressOf DelegateCache.Instance.EntriesEntryCirculating, replaceAction)
        ' Movements are visited for one field only, the destination traffic stream.
        Dim movements As System.Collections.Generic.ICollection(Of Movement) = ReportPartialHelpers.SelectMovements(network)
        Me.ProcessEachItem(Of Movement, MetaString)(movements, AddressOf DelegateCache.Instance.MovementDestinationTrafficStream, replaceAction)
        ' The all-movements conflicts and the movement conflicts get three passes each: the
        ' controlling stream, then its from stream, then its to stream. Pedestrian conflicts
        ' further down get only the controlling pass.
        Dim allMovementsConflicts As System.Collections.Generic.ICollection(Of AllMovementsConflict) = ReportPartialHelpers.SelectAllMovementsConflicts(network)
        Me.ProcessEachItem(Of AllMovementsConflict, MetaString)(allMovementsConflicts, AddressOf DelegateCache.Instance.AllMovementsConflictControllingTrafficStream, replaceAction)
        Me.ProcessEachItem(Of AllMovementsConflict, MetaString)(allMovementsConflicts, AddressOf DelegateCache.Instance.AllMovementsConflictControllingFromTrafficStream, replaceAction)
        Me.ProcessEachItem(Of AllMovementsConflict, MetaString)(allMovementsConflicts, AddressOf DelegateCache.Instance.AllMovementsConflictControllingToTrafficStream, replaceAction)
        Dim movementConflicts As System.Collections.Generic.ICollection(Of MovementConflict) = ReportPartialHelpers.SelectMovementConflicts(network)
        Me.ProcessEachItem(Of MovementConflict, MetaString)(movementConflicts, AddressOf DelegateCache.Instance.MovementConflictControllingTrafficStream, replaceAction)
        Me.ProcessEachItem(Of MovementConflict, MetaString)(movementConflicts, AddressOf DelegateCache.Instance.MovementConflictControllingFromTrafficStream, replaceAction)
        Me.ProcessEachItem(Of MovementConflict, MetaString)(movementConflicts, AddressOf DelegateCache.Instance.MovementConflictControllingToTrafficStream, replaceAction)
        Me.ProcessEachItem(Of ConflictsConflict, MetaString)(ReportPartialHelpers.SelectPedestrianConflicts(network), AddressOf DelegateCache.Instance.ConflictsConflictControllingTrafficStream, replaceAction)
        ' The crossroad list is held as an IList and reused for sixteen passes. Twelve are entry
        ' fields, one for each ordered pair of distinct arms A to D (4 × 3 = 12), and four are
        ' exits.
        Dim crossRoads As System.Collections.Generic.IList(Of CrossRoad) = ReportPartialHelpers.GetFilteredCrossRoadsSecondary(network)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAB, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAC, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryAD, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBA, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBC, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryBD, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCA, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCB, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryCD, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDA, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDB, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadEntryDC, replaceAction)
        ' The exit fields for arms A through D are the last crossroad passes and the final work
        ' this method does.
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitA, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitB, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitC, replaceAction)
        Me.ProcessEachItem(Of CrossRoad, MetaString)(crossRoads, AddressOf DelegateCache.Instance.CrossRoadExitD, replaceAction)
    End Sub


End Class
End Namespace
