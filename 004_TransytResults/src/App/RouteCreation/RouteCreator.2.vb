Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
Partial Friend Class RouteCreator
    ''' <summary>
    ''' Adds an empty collection with the given ID to the network's collections and refreshes the
    ''' data file's lookups, so the new collection can be found by ID at once.
    ''' </summary>
    Private Shared Function CreateCollection(ByVal dataFileTransyt As DataFileTransyt, ByVal collectionId As String) As TRANSYTDataModel.TRANSYTData.Collection
        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim newCollection As New TRANSYTDataModel.TRANSYTData.Collection(collections)
        newCollection.UniqueID.Value = collectionId
        collections.Collections.Add(newCollection)
        dataFileTransyt.TransytData.RefreshCache()
        Return newCollection
    End Function

    ''' <summary>
    ''' Stores a route: a collection marked as a route whose items are the given link and traffic
    ''' stream IDs, in order. Lists passed as Nothing leave those fields empty.
    ''' </summary>
    Private Shared Sub AddRoute(ByVal dataFileTransyt As DataFileTransyt, ByVal routeId As String, ByVal collectionItems As List(Of String), ByVal links As List(Of String), ByVal trafficNodes As List(Of String), ByVal controllerStreams As List(Of String))
        Dim route As TRANSYTDataModel.TRANSYTData.Collection = CreateCollection(dataFileTransyt, routeId)
        route.IsRoute.Value = True
        If collectionItems IsNot Nothing Then route.CollectionItems.ValueCsv = collectionItems
        If links IsNot Nothing Then route.Links.ValueCsv = links
        If trafficNodes IsNot Nothing Then route.TrafficNodes.ValueCsv = trafficNodes
        If controllerStreams IsNot Nothing Then route.ControllerStreams.ValueCsv = controllerStreams
    End Sub

    ''' <summary>
    ''' Stores every route through the network as a collection: each starts at a link or traffic
    ''' stream that nothing feeds and follows the connections downstream to a dead end.
    ''' </summary>
    Public Shared Sub CalculateAllRoutes(ByVal dataFileTransyt As DataFileTransyt)
        Dim netXMLRoutes As New List(Of Route)
        For Each item As Framework.DataModel.IisConnectableObject In Global.TRANSYT.FileValidation.Validators.ValidatorChecks.ConnectableItems(dataFileTransyt)
            If item.Upstreams.Count = 0 Then
                CalculateForwardsLinks(netXMLRoutes, dataFileTransyt, New Route(item))
            End If
        Next
        If netXMLRoutes.Count = 0 Then
            MsgBox(Localisation.Translator.Translate("No routes were found in the network."), MsgBoxStyle.Information, My.Application.Info.Title)
            Exit Sub
        End If
        AuditTrail.EventLogHelper.LogEvent(dataFileTransyt, Localisation.Translator.Translate("Calculate All Routes"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        For Each netRoute As Route In netXMLRoutes
            Dim routeId As String = Global.Utilities.DataModelUtilities.UtilDataModelId.GenerateUniqueId(collections, collections.Collections.Schema, String.Format("Route {0}", collections.Collections.Count + 1))
            AddRoute(dataFileTransyt, routeId, netRoute.LinkIds, Nothing, Nothing, Nothing)
        Next
        dataFileTransyt.RaiseRefresh(True, Nothing)
        MsgBox(String.Format(Localisation.Translator.Translate("{0} routes have been added to the file."), netXMLRoutes.Count), MsgBoxStyle.Information, My.Application.Info.Title)
    End Sub

    ''' <summary>
    ''' Adds the selected links and traffic streams, traffic nodes and controller streams to the
    ''' collection with the given ID. Items it already holds are not added twice.
    ''' </summary>
    Public Shared Sub AddSelectionToCollection(ByVal dataFileTransyt As DataFileTransyt, ByVal collectionId As String)
        Dim collection As TRANSYTDataModel.TRANSYTData.Collection = dataFileTransyt.TransytData.Network.Collections.Collections.FirstOrDefault(Function(c) c.UniqueID.Value = collectionId)
        If collection Is Nothing Then Exit Sub
        AuditTrail.EventLogHelper.LogEvent(dataFileTransyt, String.Format(Localisation.Translator.Translate("Add selection to collection {0}"), collectionId), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        Dim items As List(Of String) = collection.CollectionItems.ValueCsv
        Dim trafficNodes As List(Of String) = collection.TrafficNodes.ValueCsv
        Dim controllerStreams As List(Of String) = collection.ControllerStreams.ValueCsv
        For Each element As ActiveDataNavigation.ActiveElement In dataFileTransyt.SelectedItems.ActiveDataItems
            Dim node As Core.IModelObject = element.DataNode
            If TypeOf node Is Framework.DataModel.IisConnectableObject Then
                AddIfMissing(items, DirectCast(node, Framework.DataModel.IisConnectableObject).ID)
            ElseIf TypeOf node Is TRANSYTDataModel.TRANSYTData.TrafficNode Then
                AddIfMissing(trafficNodes, DirectCast(node, TRANSYTDataModel.TRANSYTData.TrafficNode).UniqueID.Value)
            ElseIf TypeOf node Is TRANSYTDataModel.TRANSYTData.ControllerStream Then
                AddIfMissing(controllerStreams, DirectCast(node, TRANSYTDataModel.TRANSYTData.ControllerStream).UniqueID.Value)
            End If
        Next
        collection.CollectionItems.ValueCsv = items
        collection.TrafficNodes.ValueCsv = trafficNodes
        collection.ControllerStreams.ValueCsv = controllerStreams
        dataFileTransyt.RaiseRefresh(True, Nothing)
    End Sub

    Private Shared Sub AddIfMissing(ByVal values As List(Of String), ByVal value As String)
        If Not values.Contains(value) Then values.Add(value)
    End Sub
End Class
End Namespace
