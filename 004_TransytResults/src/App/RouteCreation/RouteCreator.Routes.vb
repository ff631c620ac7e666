Imports Framework.DataModel
Imports Localisation
Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
Partial Friend Class RouteCreator

    ''' <summary>
    ''' Adds a route for every way through the network: from each link or traffic stream that
    ''' nothing feeds, downstream to one that feeds nothing.
    ''' </summary>
    Public Shared Sub CalculateAllRoutes(ByVal dataFileTransyt As DataFileTransyt)

        Dim network As TRANSYTDataModel.TRANSYTData.Network = dataFileTransyt.TransytData.Network
        Dim startingItems As New List(Of IisConnectableObject)
        For Each link As IisConnectableObject In network.Links.Links
            If Not link.Upstreams.Any() Then startingItems.Add(link)
        Next
        For Each arm In network.Arms.Arms
            For Each stream As IisConnectableObject In arm.TrafficStreams.TrafficStreams
                If Not stream.Upstreams.Any() Then startingItems.Add(stream)
            Next
        Next

        Dim routes As New List(Of Route)
        For Each startingItem In startingItems
            CalculateForwardsLinks(routes, dataFileTransyt, New Route(startingItem))
        Next

        If routes.Count = 0 Then
            MsgBox(Translator.Translate("No routes were found through the network."), MsgBoxStyle.Information, My.Application.Info.Title)
            Exit Sub
        End If

        AuditTrail.EventLogHelper.LogEvent(dataFileTransyt, Translator.Translate("Calculate All Routes"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        For Each route In routes
            AddRoute(dataFileTransyt, "", route.LinkIds, Nothing, Nothing, Nothing)
        Next
        dataFileTransyt.RaiseRefresh(True, Nothing)
        MsgBox(String.Format(Translator.Translate("{0} routes have been added to the file."), routes.Count), MsgBoxStyle.Information, My.Application.Info.Title)

    End Sub

    ''' <summary>
    ''' Adds a route: a collection of the links and traffic streams it runs along, in order. An
    ''' empty ID takes the next free one; a name, description or further items given are stored
    ''' with it. The caller refreshes the file once its routes are added: the refresh fills their
    ''' resultant controller streams and crossings, which a run totals.
    ''' </summary>
    Friend Shared Function AddRoute(ByVal dataFileTransyt As DataFileTransyt, ByVal routeId As String, ByVal linkIds As List(Of String), ByVal name As String, ByVal description As String, ByVal items As List(Of String)) As TRANSYTDataModel.TRANSYTData.Collection

        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim route As New TRANSYTDataModel.TRANSYTData.Collection(collections)
        route.UniqueID.Value = routeId
        If routeId = "" Then Global.Utilities.DataModelUtilities.UtilDataModelId.AssignUniqueId(collections, route)
        route.Links.ValueCsv = New List(Of String)(linkIds)
        ' A collection along links is a route (its route journey time is shown); the results total its items, so they are the route's own unless others are given.
        route.IsRoute.Value = linkIds.Count > 0
        If name IsNot Nothing Then route.Name.Value = name
        If description IsNot Nothing Then route.Description.Value = description
        route.CollectionItems.ValueCsv = New List(Of String)(If(items, linkIds))
        collections.Collections.Add(route)
        dataFileTransyt.TransytData.RefreshCache()
        Return route

    End Function

    ''' <summary>
    ''' Appends the selected links and traffic streams to the collection with the given ID, each
    ''' once: links by ID, traffic streams by their arm/stream ID. Other selected items are
    ''' passed over, and an unknown collection ID adds nothing.
    ''' </summary>
    Public Shared Sub AddSelectionToCollection(ByVal dataFileTransyt As DataFileTransyt, ByVal collectionId As String)

        Dim collection As TRANSYTDataModel.TRANSYTData.Collection = dataFileTransyt.TransytData.Network.Collections.Collections.FirstOrDefault(Function(c) c.UniqueID.Value = collectionId)
        If collection Is Nothing Then Exit Sub

        Dim items As List(Of String) = collection.CollectionItems.ValueCsv
        Dim added As Integer = 0
        For Each element As ActiveDataNavigation.ActiveElement In dataFileTransyt.SelectedItems.ActiveDataItems
            If Not element.Alive Then Continue For
            Dim itemId As String = Nothing
            If TypeOf element.DataNode Is TRANSYTDataModel.TRANSYTData.Link Then
                itemId = DirectCast(element.DataNode, TRANSYTDataModel.TRANSYTData.Link).UniqueID.Value
            ElseIf TypeOf element.DataNode Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
                itemId = DirectCast(element.DataNode, TRANSYTDataModel.TRANSYTData.TrafficStream).DisplayID.ToString()
            End If
            If itemId IsNot Nothing AndAlso Not items.Contains(itemId) Then
                items.Add(itemId)
                added += 1
            End If
        Next
        If added = 0 Then Exit Sub

        AuditTrail.EventLogHelper.LogEvent(dataFileTransyt, String.Format(Translator.Translate("Add Selection To Collection {0}"), collectionId), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        collection.CollectionItems.ValueCsv = items
        dataFileTransyt.RaiseRefresh(True, Nothing)

    End Sub

End Class
End Namespace
