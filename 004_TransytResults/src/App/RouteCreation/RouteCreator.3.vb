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
        MsgBox(String.Format(Translator.Translate("{0} routes have been added to the file."), routes.Count), MsgBoxStyle.Information, My.Application.Info.Title)

    End Sub

    ''' <summary>
    ''' Adds a route: a collection of the links and traffic streams it runs along, in order. An
    ''' empty ID takes the next free one; a name, description or further items given are stored
    ''' with it.
    ''' </summary>
    Friend Shared Function AddRoute(ByVal dataFileTransyt As DataFileTransyt, ByVal routeId As String, ByVal linkIds As List(Of String), ByVal name As String, ByVal description As String, ByVal items As List(Of String)) As TRANSYTDataModel.TRANSYTData.Collection

        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim route As New TRANSYTDataModel.TRANSYTData.Collection(collections)
        route.UniqueID.Value = routeId
        If routeId = "" Then Global.Utilities.DataModelUtilities.UtilDataModelId.AssignUniqueId(collections, route)
        route.Links.ValueCsv = New List(Of String)(linkIds)
        If name IsNot Nothing Then route.Name.Value = name
        If description IsNot Nothing Then route.Description.Value = description
        If items IsNot Nothing Then route.CollectionItems.ValueCsv = New List(Of String)(items)
        collections.Collections.Add(route)
        dataFileTransyt.TransytData.RefreshCache()
        Return route

    End Function

End Class
End Namespace
