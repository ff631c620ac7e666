' Renames a referenced value throughout the TRANSYT network data so that items pointing at the old
' value point at the new one. Each Replace...Values method gathers the items that can refer to one
' kind of thing, such as OD matrix locations, traffic nodes or assignment matrix locations. It
' passes them, with one selector per property, to the generic helpers ReplaceStringValues and
' ReplaceCsvValues. MetaString properties change only on a whole trimmed match, while MetaCSV
' lists are rewritten through CommaSeparatedList.ReplaceItems.
Imports Framework.DataModel.Types
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports DataFileRules
Imports App.Utilities

Namespace TRANSYT.Updating
    Partial Public Class OnValueChangeTransyt
        Inherits ValueChangeHandlerBase


        Private Sub ReplaceOdMatrixFlowValues(dataFile As DataFileTransyt, linkCentres As ODMatrixLocationsLocation, oldValue As String, newValue As String)
            ' Flow elements come from the object two parents above the given location, so only
            ' that one flow matrix is searched, while assignment matrix locations are searched
            ' across every assignment matrix.
            Dim flowElements = From fe In linkCentres.Parent.Parent.FlowMatrix.Flowelements _
                               Select fe
            Dim assigMatLoc = From am In dataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs _
                               From amLoc In am.Locations.Locations _
                               Select amLoc

            ' FromLocation and ToLocation are checked in separate passes, so an element whose ends
            ' both equal oldValue has both replaced.
            ReplaceStringValues(flowElements, oldValue, newValue, Function(x) x.FromLocation, Function(x) x.ToLocation)
            ReplaceStringValues(assigMatLoc, oldValue, newValue, Function(x) x.UniqueID)



        End Sub

        ''' <summary>
        ''' Links, arms and pedestrian crossings across the whole network are searched, not only
        ''' items under the given node.
        ''' </summary>
        Private Sub ReplaceNetworkNodeValues(dataFile As DataFileTransyt, node As TrafficNode, oldValue As String, newValue As String)
            'Should links and arms be updated or the values preserved
            'If they have the same value as the one updated then they will... 
            'Else they wont.
            Dim linkList As IEnumerable(Of Link) = dataFile.TransytData.Network.Links.Links

            Dim armList As IEnumerable(Of Arm) = dataFile.TransytData.Network.Arms.Arms

            Dim pedCrossingList As IEnumerable(Of PedestrianCrossing) = dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings


            ' The traffic node of links, arms and crossings changes only when the whole trimmed
            ' value equals oldValue; values that merely contain it stay as they are.
            ReplaceStringValues(linkList, oldValue, newValue, Function(x) x.TrafficNode)
            ReplaceStringValues(armList, oldValue, newValue, Function(x) x.TrafficNode)
            ReplaceStringValues(pedCrossingList, oldValue, newValue, Function(x) x.TrafficNode)

        End Sub

        ''' <summary>
        ''' Updates the UniqueID of every location in every assignment matrix, using the same query
        ''' as ReplaceOdMatrixFlowValues.
        ''' </summary>
        Private Sub ReplaceAssignmentMatrixValues(dataFile As DataFileTransyt, oldValue As String, newValue As String)
            Dim assigMatLoc = From am In dataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs _
                               From amLoc In am.Locations.Locations _
                               Select amLoc


            ReplaceStringValues(assigMatLoc, oldValue, newValue, Function(x) x.UniqueID)



        End Sub
        Private Sub ReplaceOdMatrixLocationValues(dataFile As DataFileTransyt, oldValue As String, newValue As String)

            ' Flattens the locations of all OD matrices into one sequence.
            Dim linkCentres = From am In dataFile.TransytData.Network.ODMatrices.ODMatrixs _
                               From amLoc In am.Locations.Locations _
                               Select amLoc

            Dim pccList As IEnumerable(Of PedestrianCrossingConnector) = dataFile.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors


            ' Entries and Exits are comma-separated lists, so matching entries are replaced inside
            ' the list; the connector's two crossing sides are single values and must match whole.
            ReplaceCsvValues(linkCentres, oldValue, newValue, Function(x) x.Entries, Function(x) x.Exits)
            ReplaceStringValues(pccList, oldValue, newValue, Function(x) x.PedestrianCrossing1, Function(x) x.PedestrianCrossing2)


        End Sub


        ''' <summary>
        ''' Runs one full pass over items for each selector given; with no selectors nothing is
        ''' changed.
        ''' </summary>
        Private Sub ReplaceStringValues(Of T)(items As IEnumerable(Of T), oldValue As String, newValue As String, ParamArray fn() As Func(Of T, MetaString))

            For Each fun In fn
                ' The query is deferred, so fun is called on each item only as
                ' ReplaceMetaStringValues enumerates it.
                Dim metaStrings = From item In items _
                            Select fun(item)
                ReplaceMetaStringValues(metaStrings, oldValue, newValue)
            Next

        End Sub
        Private Sub ReplaceCsvValues(Of T)(items As IEnumerable(Of T), oldValue As String, newValue As String, ParamArray fn() As Func(Of T, MetaCSV))

            For Each fun In fn
                Dim metaStrings = From item In items _
                            Select fun(item)
                ReplaceMetaCsvValues(metaStrings, oldValue, newValue)
            Next

        End Sub

        Private Sub ReplaceMetaStringValues(items As IEnumerable(Of MetaString), oldValue As String, newValue As String)
            For Each item In items

                ' Both sides are trimmed only for the test: oldValue " A1 " matches "A1" but not
                ' "A10", and the stored value becomes newValue exactly as passed, untrimmed.
                If item.Value.Trim = oldValue.Trim Then
                    item.Value = newValue
                End If

            Next
            Dim test = items.Count
        End Sub

        Private Sub ReplaceMetaCsvValues(items As IEnumerable(Of MetaCSV), oldValue As String, newValue As String)
            For Each item In items
                ' The list is read, rewritten by CommaSeparatedList.ReplaceItems and assigned
                ' back, so the change reaches the item only through the ValueCsv setter.
                Dim csv = item.ValueCsv
                csv = CommaSeparatedList.ReplaceItems(csv, oldValue, newValue)
                item.ValueCsv = csv

            Next
            Dim test = items.Count
        End Sub



        ''' <summary>
        ''' Empty in this class, so calling it does nothing unless a derived class overrides it.
        ''' </summary>
        Public Overridable Sub OnUpdating()

        End Sub

    End Class

End Namespace
