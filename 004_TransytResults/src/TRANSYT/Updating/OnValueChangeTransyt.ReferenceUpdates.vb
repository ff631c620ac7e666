' When a referenced name changes, the method below gathers the network, reporting,
' origin-destination and assignment objects that can hold a link or traffic stream reference. It
' hands each group, with selectors for the referencing properties, to ReplaceStringValues or
' ReplaceCsvValues, together with the meta-string path and the changed value's path. The queries
' are built first and the replacement calls run afterwards. Because LINQ query expressions are
' deferred, each query is enumerated only when its helper walks it, so it sees the network as it
' stands at that call.
Imports Framework.DataModel.Types
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports DataFileRules

Namespace TRANSYT.Updating
Partial Public Class OnValueChangeTransyt
    Inherits ValueChangeHandlerBase

    'This file contains the code used to update the derived values when the user updates a value.

#Region "CoreData"

    ''' <summary>
    ''' Takes the data file and the two paths, which it passes on unchanged to the helpers; it
    ''' returns nothing, and every update is made by those helpers on objects reached from
    ''' DataFileTransyt.TransytData.
    ''' </summary>
    Private Sub ExportNetworkTables(ByVal DataFileTransyt As DataFileTransyt, ByVal pathToMetaString As String, ByVal pathToChangedValue As String)
        Dim network = DataFileTransyt.TransytData.Network

#Region "Network"

        ' Links
        Dim mspCrossingsLinkSourceOrigins = (From lnk In network.Links.Links
                                             From mov In lnk.Sources.Sources
                                             Select mov)

        ' Nested From clauses flatten the per-link conflict lists into one sequence, so the helper
        ' receives the conflicts of all links at once rather than one list per link.
        Dim mspCrossingsGiveWayDataConflicts = (From lnk In network.Links.Links
                                                From mov In lnk.GiveWayData.Conflicts
                                                Select mov)

        Dim mspCrossingsPedestrianCrossings = (From ped In network.PedestrianCrossings.PedestrianCrossings
                                               From mov In ped.Conflicts.Conflicts
                                               Select mov)

        ' The four queries below each walk this result again whenever they are enumerated.
        Dim trafficStreams = TRANSYTDataModel.ReportPartialHelpers.GetTrafficStreams(network)

        ' Movements in traffic streams and conflicts
        Dim movementsTrafficStreamSources = (From trs In trafficStreams
                                             From mov In trs.Sources.Sources
                                             Select mov)

        Dim movementsTrafficStreamsAllMovements = (From trs In trafficStreams
                                                   From mov In trs.GiveWayData.AllMovements.Conflicts
                                                   Select mov)

        Dim movementsTrafficStreamsMovements = (From trs In trafficStreams
                                                From mov In trs.GiveWayData.Movements
                                                Select mov)

        ' Goes three levels deep, from each traffic stream to its give-way movements and then to
        ' each movement's own conflicts, so conflicts nested under movements are covered as well
        ' as the AllMovements conflicts above.
        Dim movementsTrafficStreamsMovementsConflicts = (From trs In trafficStreams
                                                         From mov In trs.GiveWayData.Movements
                                                         From con In mov.Conflicts
                                                         Select con)


        Dim movementsRoundabout = (From rndb In network.Priority.Roundabouts.Roundabouts
                                   From ent In rndb.Entries.Entrys
                                   Select ent)

        ' Unlike the queries, T-junctions, collections and CFP graphs are passed as their existing
        ' collections with no flattening, because the referencing properties sit directly on their
        ' items.
        Dim movementsTJunctions = network.Priority.TJunctions.TJunctions


        Dim movementCollections = network.Collections.Collections


        ' CFP graphs live under Options.Reporting rather than Network, so reporting settings that
        ' name links or traffic streams are updated too.
        Dim movementsCFPGraphs = DataFileTransyt.TransytData.Options.Reporting.CFPGraphs.CFPGraphs

        Dim nodesLocationsOD = From odmtx In DataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
                               From nod In odmtx.Locations.Locations
                               Select nod

        Dim nodesPathOD = From odmtx In DataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
                          From nod In odmtx.Paths.Paths
                          Select nod

        Dim linkesPathAssignment = From asgmtx In DataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
                          From lnk In asgmtx.Paths.Paths
                          Select lnk

        ' Each selector names one property to check; passing several, as here with SourceLink and
        ' SourceTrafficStream, lets one call cover all listed reference fields on the same item
        ' type.
        ReplaceStringValues(mspCrossingsLinkSourceOrigins, pathToMetaString, pathToChangedValue, Function(p) p.SourceLink, Function(p) p.SourceTrafficStream)

        ReplaceStringValues(mspCrossingsGiveWayDataConflicts, pathToMetaString, pathToChangedValue, Function(p) p.ControllingTrafficStream,
                         Function(p) p.ControllingFromTrafficStream, Function(p) p.ControllingToTrafficStream)

        ReplaceStringValues(mspCrossingsPedestrianCrossings, pathToMetaString, pathToChangedValue, Function(p) p.ControllingTrafficStream)

        ReplaceStringValues(movementsTrafficStreamSources, pathToMetaString, pathToChangedValue, Function(p) p.SourceLink, Function(p) p.SourceTrafficStream)

        ReplaceStringValues(movementsTrafficStreamsAllMovements, pathToMetaString, pathToChangedValue, Function(p) p.ControllingTrafficStream,
                         Function(p) p.ControllingFromTrafficStream, Function(p) p.ControllingToTrafficStream)
        ReplaceStringValues(movementsTrafficStreamsMovements, pathToMetaString, pathToChangedValue, Function(p) p.DestinationTrafficStream)

        ReplaceStringValues(movementsTrafficStreamsMovementsConflicts, pathToMetaString, pathToChangedValue, Function(p) p.ControllingTrafficStream,
                         Function(p) p.ControllingFromTrafficStream, Function(p) p.ControllingToTrafficStream)


        ReplaceStringValues(movementsRoundabout, pathToMetaString, pathToChangedValue, Function(p) p.Entry,
                         Function(p) p.Circulating)

        ' All nine entry and exit properties for arms A, B and C are listed, so a change reaches
        ' whichever arm holds the reference.
        ReplaceStringValues(movementsTJunctions, pathToMetaString, pathToChangedValue, Function(p) p.EntryAB,
                         Function(p) p.EntryAC,
                         Function(p) p.ExitA,
                         Function(p) p.EntryBA,
                         Function(p) p.EntryBC,
                         Function(p) p.ExitB,
                         Function(p) p.EntryCA,
                         Function(p) p.EntryCB,
                         Function(p) p.ExitC)

        ' From here on the helper is ReplaceCsvValues, used for properties such as CollectionItems
        ' and PathItems that hold several items in one value rather than a single name.
        ReplaceCsvValues(movementCollections, pathToMetaString, pathToChangedValue, Function(p) p.CollectionItems)

        ReplaceCsvValues(movementsCFPGraphs, pathToMetaString, pathToChangedValue, Function(p) p.LinksAndTrafficStreams)

        ' Both Entries and Exits of each OD location are passed, so both sides of a location are
        ' updated in one call.
        ReplaceCsvValues(nodesLocationsOD, pathToMetaString, pathToChangedValue, Function(p) p.Entries,
                         Function(p) p.Exits)

        ReplaceCsvValues(nodesPathOD, pathToMetaString, pathToChangedValue, Function(p) p.PathItems)

        ' Assignment matrix paths are handled like OD matrix paths, through PathItems; this is the
        ' last group the method updates.
        ReplaceCsvValues(linkesPathAssignment, pathToMetaString, pathToChangedValue, Function(p) p.PathItems)

#End Region 'Network
    End Sub

#End Region 'CoreData

End Class
End Namespace
