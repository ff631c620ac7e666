' Walks a TRANSYT data file's network and reporting options, passing every object that carries
' identifiers or references to a replacement helper along with the same prefix and suffix. First,
' LINQ queries flatten nested items out of their parents: link sources, give-way and
' pedestrian-crossing conflicts, traffic-stream sources and movement conflicts, roundabout entries
' and OD-matrix locations. Single-value properties go through ReplaceStringValues, and the rest go
' through ReplaceCsvValues. Each call names the properties to touch with selector lambdas.
Imports Framework.DataModel
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports DataFileRules

Namespace TRANSYT.Updating
Partial Public Class OnValueChangeTransyt
    Inherits ValueChangeHandlerBase

    Private Sub WriteNetworkValues(dataFileTransyt As DataFileTransyt, prefix As String, suffix As String)
        Dim links = dataFileTransyt.TransytData.Network.Links.Links
        ' The From…From queries are deferred, so each flattened sequence is built only when the
        ' helper below enumerates it, reading the model as it stands at that moment.
        Dim linkSources = (From link In links
                           From linkSource In link.Sources
                           Select linkSource)

        Dim linkGiveWayDataConflicts = (From link In links
                                        From linkGiveWayDataConflict In link.GiveWayData.Conflicts
                                        Select linkGiveWayDataConflict)

        Dim conflicts = (From pedestrianCrossing In dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                         From conflict In pedestrianCrossing.Conflicts
                         Select conflict)

        ' Traffic streams are fetched once through the report helper and shared by the three
        ' queries that follow.
        Dim trafficStreams = ReportPartialHelpers.GetTrafficStreams(dataFileTransyt.TransytData.Network)

        Dim trafficStreamSources = (From trafficStream In trafficStreams
                                    From trafficStreamSource In trafficStream.Sources
                                    Select trafficStreamSource)

        Dim allMovementsConflicts = (From trafficStream In trafficStreams
                                     From allMovementsConflict In trafficStream.AllMovementsConflicts
                                     Select allMovementsConflict)

        Dim movementConflicts = (From trafficStream In trafficStreams
                                 From movement In trafficStream.Movements
                                 From movementConflict In movement.MovementConflicts
                                 Select movementConflict)

        Dim entriesRoundabouts = (From roundabout In dataFileTransyt.TransytData.Network.Priority.Roundabouts.Roundabouts
                                  From entry In roundabout.EntriesRoundabouts
                                  Select entry)


        Dim tJunctions = dataFileTransyt.TransytData.Network.Priority.TJunctions.TJunctions
        ' Square brackets only escape the identifier, so this is an ordinary local holding the
        ' list of collections.
        Dim [Collections] = dataFileTransyt.TransytData.Network.Collections.Collections
        Dim cfpGraphs = dataFileTransyt.TransytData.Options.Reporting.CFPGraphs.CFPGraphs

        Dim locations = (From odMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
                         From location In odMatrix.Locations
                         Select location)

        ' Links, their sources, and all the conflict and traffic-stream source items are handed
        ' over through their Matching_id property alone.
        ReplaceStringValues(links, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(linkSources, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(linkGiveWayDataConflicts, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(trafficStreamSources, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(allMovementsConflicts, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(conflicts, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(movementConflicts, prefix, suffix, Function(x) x.Matching_id)
        ReplaceStringValues(entriesRoundabouts, prefix, suffix, Function(x) x.DisplayName, Function(x) x.Value)
        ' T-junctions pass their display name plus eight gap, headway and capacity-factor
        ' properties, and the number of selectors varies between calls. Covering another property
        ' means adding one more lambda here.
        ReplaceStringValues(tJunctions, prefix, suffix, Function(x) x.DisplayName, Function(x) x.InnerMinTimeGap, Function(x) x.InnerMinTimeHeadway, Function(x) x.MajorAdjustedTimeGap, Function(x) x.MajorAdjustedTimeMinHeadway, Function(x) x.MajorCapacityAdjustmentFactor, Function(x) x.MinorAdjustedTimeHeadway, Function(x) x.MinorAdjustedTimeMajorMinTimeGap, Function(x) x.MinorAdjustedTimeMinTotalTimeGap)
        ' Collection items, CFP graph references, and OD-matrix location references and origin
        ' zones use the CSV variant rather than the string one.
        ReplaceCsvValues([Collections], prefix, suffix, Function(x) x.CollectionItems)
        ReplaceCsvValues(cfpGraphs, prefix, suffix, Function(x) x.Reference)
        ReplaceCsvValues(locations, prefix, suffix, Function(x) x.Reference, Function(x) x.OriginZone)
    End Sub

End Class
End Namespace
