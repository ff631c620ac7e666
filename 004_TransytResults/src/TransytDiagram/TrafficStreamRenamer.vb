' Carries a traffic stream's new display identifier through the TRANSYT data model, replacing each
' reference that still holds the old one. RenameStreamReferences walks OD matrix locations,
' collections, link sources and give-way conflicts, arm traffic streams and the priority junction
' definitions. It hands each single-value field to RenameMetaStringValue and each comma-separated
' field to RenameMetaCsvValues. Both helpers compare against the old identifier and write the new
' one into the field itself. The data file's refresh is raised once, after the whole walk.
Imports App.TransytHelpers
Imports App.Utilities
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytDiagram
Friend Class TrafficStreamRenamer
    ''' <summary>
    ''' The old identifier is the one the stream's references hold and the new one comes from the
    ''' data-model stream that now stands for it. Where the two already match, no value changes.
    ''' The data file is marked modified in either case.
    ''' </summary>
    Public Shared Sub RenameStreamReferences(ByVal diagramData As TransytDiagramData, ByVal displayid As String, ByVal transytMvtFrom As TrafficStream)
        ' Read once so every field below is compared against the same old and new pair; the stream
        ' passed in is only read.
        Dim newname As String = transytMvtFrom.DisplayID.ToString()
        For Each _matrix As ODMatrix In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.ODMatrices.ODMatrixs
            ' Entries and Exits hold lists of stream identifiers, so one location may carry the
            ' old identifier among several others.
            For Each _location As ODMatrixLocationsLocation In _matrix.Locations.Locations
                RenameMetaCsvValues(_location.Entries, displayid, newname)
                RenameMetaCsvValues(_location.Exits, displayid, newname)
            Next
        Next
        For Each cur_collection As TRANSYTDataModel.TRANSYTData.Collection In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Collections.Collections
            RenameMetaCsvValues(cur_collection.CollectionItems, displayid, newname)
        Next
        ' Links name streams both as feed sources and as the controlling side of give-way
        ' conflicts; each conflict names up to three streams, each compared on its own.
        For Each _link As Link In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Links.Links
            For Each _source As LinkSourcesSource In _link.Sources.Sources
                RenameMetaStringValue(_source.SourceTrafficStream, displayid, newname)
            Next
            For Each giveway As LinkGiveWayDataConflict In _link.GiveWayData.Conflicts
                RenameMetaStringValue(giveway.ControllingTrafficStream, displayid, newname)
                RenameMetaStringValue(giveway.ControllingFromTrafficStream, displayid, newname)
                RenameMetaStringValue(giveway.ControllingToTrafficStream, displayid, newname)
            Next
        Next
        For Each _arm As Arm In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Arms.Arms
            ' Within each arm stream the old identifier may sit in its sources, its visibility
            ' restriction, conflicts for all movements, or conflicts of single movements; all four
            ' places are rewritten.
            For Each _stream As TrafficStream In _arm.TrafficStreams.TrafficStreams
                For Each _source As TrafficStreamSourcesSource In _stream.Sources.Sources
                    RenameMetaStringValue(_source.SourceTrafficStream, displayid, newname)
                Next
                RenameMetaStringValue(_stream.GiveWayData.VisibilityRestrictedByTrafficStream, displayid, newname)
                For Each giveway As AllMovementsConflict In _stream.GiveWayData.AllMovements.Conflicts
                    RenameMetaStringValue(giveway.ControllingTrafficStream, displayid, newname)
                    RenameMetaStringValue(giveway.ControllingFromTrafficStream, displayid, newname)
                    RenameMetaStringValue(giveway.ControllingToTrafficStream, displayid, newname)
                Next
                For Each mvt As Movement In _stream.GiveWayData.Movements
                    For Each giveway As MovementConflict In mvt.Conflicts
                        RenameMetaStringValue(giveway.ControllingTrafficStream, displayid, newname)
                        RenameMetaStringValue(giveway.ControllingFromTrafficStream, displayid, newname)
                        RenameMetaStringValue(giveway.ControllingToTrafficStream, displayid, newname)
                    Next
                Next
            Next
        Next
        ' T-junctions carry six entry fields and three exit fields across arms A to C, and every
        ' one is compared.
        For Each _tjunc As TJunction In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Priority.TJunctions.TJunctions
            RenameMetaStringValue(_tjunc.EntryAB, displayid, newname)
            RenameMetaStringValue(_tjunc.EntryAC, displayid, newname)
            RenameMetaStringValue(_tjunc.ExitA, displayid, newname)
            RenameMetaStringValue(_tjunc.EntryBA, displayid, newname)
            RenameMetaStringValue(_tjunc.EntryBC, displayid, newname)
            RenameMetaStringValue(_tjunc.ExitB, displayid, newname)
            RenameMetaStringValue(_tjunc.EntryCA, displayid, newname)
            RenameMetaStringValue(_tjunc.EntryCB, displayid, newname)
            RenameMetaStringValue(_tjunc.ExitC, displayid, newname)
        Next
        ' Crossroads list only the twelve entry fields across arms A to D; no exit fields are
        ' compared here.
        For Each _crossroad As CrossRoad In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Priority.CrossRoads.CrossRoads
            RenameMetaStringValue(_crossroad.EntryAB, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryAC, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryAD, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryBA, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryBC, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryBD, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryCA, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryCB, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryCD, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryDA, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryDB, displayid, newname)
            RenameMetaStringValue(_crossroad.EntryDC, displayid, newname)
        Next

        For Each _roundabout As Roundabout In diagramData.WorldTransyt.XDataNodeItemTransytData.Network.Priority.Roundabouts.Roundabouts
            ' Each roundabout entry has two stream fields, Entry and Circulating, and both are
            ' compared.
            For Each _entry As EntriesEntry In _roundabout.Entries.Entrys
                RenameMetaStringValue(_entry.Entry, displayid, newname)
                RenameMetaStringValue(_entry.Circulating, displayid, newname)
            Next
        Next

        ' Raised once after every field has been visited, not once per changed field.
        diagramData.DataFile.RaiseRefresh(True, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces only on a whole-value match: a field holding the old identifier inside a longer
    ''' string is left alone.
    ''' </summary>
    Protected Shared Sub RenameMetaStringValue(ByVal metaString As Framework.DataModel.Types.MetaString, ByVal oldValue As String, ByVal newValue As String)
        If metaString.Value = oldValue Then
            metaString.Value = newValue
        End If
    End Sub

    ''' <summary>
    ''' The list read from ValueCsv goes through CommaSeparatedList.ReplaceItems, and whatever list
    ''' comes back is assigned to ValueCsv, even when no item matched.
    ''' </summary>
    Protected Shared Sub RenameMetaCsvValues(ByVal metaCsv As Framework.DataModel.Types.MetaCSV, ByVal oldValue As String, ByVal newValue As String)
        Dim _csv As List(Of String) = metaCsv.ValueCsv
        _csv = CommaSeparatedList.ReplaceItems(_csv, oldValue, newValue)
        metaCsv.ValueCsv = _csv
    End Sub
End Class
End Namespace
