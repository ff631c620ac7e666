' Gathers priority-junction data and traffic-matrix locations from a Network into flat collections
' for report building. Each function runs a LINQ query over the network's nested lists and
' materializes it with ToArray or ToList, so callers get a new collection on each call rather than
' a live query. The functions share no state and can be called in any order.
Imports System.Drawing
Imports System.Math
Imports TRANSYTDataModel.TRANSYTData
Imports System.Reflection

Namespace TRANSYTDataModel
Partial Public Module ReportPartialHelpers

#Region "Priority"
    ''' <summary>
    ''' Flattens every roundabout's entries into one array in roundabout order, skipping null
    ''' entries.
    ''' </summary>
    Public Function GetRoundaboutEntries2(network As Network) As ICollection(Of EntriesEntry)
        ' The second From clause flattens per roundabout, so roundabouts holding 3 and 2 entries,
        ' one of them null, give 4 entries, with the first roundabout's entries first.
        Return (From rb In network.Priority.Roundabouts.Roundabouts, approach In rb.Entries.Entrys
                Where approach IsNot Nothing
                Select approach).ToArray()

    End Function

    ''' <summary>
    ''' The same entries as GetRoundaboutEntries2, skipping null entries.
    ''' </summary>
    Public Function GetRoundaboutEntriesSecondary(network As Network) As ICollection(Of EntriesEntry)
        ' Runs the same query as GetRoundaboutEntries2; the range variable's name does not change
        ' which list is read.
        Return (From rb In network.Priority.Roundabouts.Roundabouts, [exit] In rb.Entries.Entrys
                Where [exit] IsNot Nothing
                Select [exit]).ToArray()

    End Function

    ''' <summary>
    ''' Every crossroad of the network, as the secondary list.
    ''' </summary>
    Public Function GetFilteredCrossRoads(network As Network) As IList(Of CrossRoad)
        Return (From intersecion In network.Priority.CrossRoads.CrossRoads
                Where intersecion IsNot Nothing
                Select intersecion).ToList()

    End Function

    ''' <summary>
    ''' Same filter as GetFilteredCrossRoads; each call builds its own list, so a caller may add or
    ''' remove items without affecting the other function's result.
    ''' </summary>
    Public Function GetFilteredCrossRoadsSecondary(network As Network) As IList(Of CrossRoad)
        Return (From intersecion In network.Priority.CrossRoads.CrossRoads
                Where intersecion IsNot Nothing
                Select intersecion).ToList()

    End Function
#End Region

    Public Function GetAssignmentMatrixLocations(pNetwork As Network) As ICollection(Of AssignmentMatrixLocationsLocation)
        ' Unlike the priority functions, this has no null filter, so null locations pass through;
        ' locations come out matrix by matrix, in list order.
        Return (From matrix In pNetwork.AssignmentMatrices.AssignmentMatrixs,
            location In matrix.Locations.Locations
             Select location).ToArray()
    End Function

    Public Function GetODMatrixLocations(pNetwork As Network) As ICollection(Of ODMatrixLocationsLocation)
        ' Flattened the same way as the assignment matrix locations, matrix order first, with no
        ' null filtering.
        Return (From matrix In pNetwork.ODMatrices.ODMatrixs,
            location In matrix.Locations.Locations
             Select location).ToArray()
    End Function

End Module
End Namespace
