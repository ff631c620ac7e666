' Computes which diagram elements to dim when the network view is highlighted for normal traffic.
' GetItems first walks links and then arms, building a kept set of nodes, controller streams,
' arms, streams, stream connections and OD locations that normal traffic reaches. Later loops dim
' every element of those kinds that is not in the kept set, plus items that are dimmed outright.
' The kept set must be complete before any dimming check runs, which is why both collection passes
' come first.
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports TRANSYTNetcon.Netcon
Imports App.Views
Imports App.NetconUpdates
Imports DiagramRendering

Namespace TRANSYTNetcon.Netcon.Highlighting


Public Class NormalHighlighter
    Implements IItemProvider

    ''' <summary>
    ''' Only the dimmed list is returned, and anything absent from it stays lit. An item can appear
    ''' more than once in either list, which does no harm because keptItems is only ever tested for
    ''' membership.
    ''' </summary>
    Public Function GetItems(ByVal isolatedView As NetworkViewModel) As ICollection(Of DiagramElement) Implements IItemProvider.GetItems

        ' dimmedItems holds the items to dim; keptItems holds the items that normal traffic uses, which
        ' are kept lit.
        Dim dimmedItems As New List(Of DiagramElement)
        Dim keptItems As New List(Of DiagramElement)
        For Each viewLink As ViewObjectLink In isolatedView.Links

            For Each upstreamConnection As ViewObjectConnectedLink In viewLink.UpstreamLinks
                ' An upstream connection is dimmed when the link feeding it is not Normal traffic,
                ' whether or not this link itself is kept.
                If upstreamConnection.ConnectedLink.TrafficType <> TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal Then
                    dimmedItems.Add(upstreamConnection)
                End If
            Next

            ' Bus, tram and pedestrian links are dimmed and add nothing to the kept set. Their end
            ' nodes and controller streams stay lit only if some other normal link or stream keeps
            ' them.
            If viewLink.link.xDataNodeItemLink.IsBusLink Or viewLink.link.xDataNodeItemLink.IsTramLink Or viewLink.link.xDataNodeItemLink.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                dimmedItems.Add(viewLink)
            Else

                If (Not (viewLink.EndTrafficNode Is Nothing)) AndAlso (Not keptItems.Contains(viewLink.EndTrafficNode)) Then
                    keptItems.Add(viewLink.EndTrafficNode)
                End If

                If Not keptItems.Contains(viewLink.ControllerStream) Then
                    keptItems.Add(viewLink.ControllerStream)
                End If
                ' Flattens every matrix's locations into their entry connections, keeps those
                ' whose link is this same link object (reference comparison) and adds the owning
                ' location view. A location with two matching entries is added twice.
                keptItems.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.EntryConnections, Function(c, entries) New With {c, entries}).Where(Function(c) c.entries.Value.Link Is viewLink.link).Select(Function(c) c.c.location.Value).ToList())
                ' Same search over exit connections, so a location that this link touches in
                ' either direction is kept.
                keptItems.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.ExitConnections, Function(c, exits) New With {c, exits}).Where(Function(c) c.exits.Value.Link Is viewLink.link).Select(Function(c) c.c.location.Value).ToList())
            End If

        Next

        For Each viewArm As ViewObjectArm In isolatedView.Arms
            For Each viewStream As ViewObjectTrafficStream In viewArm.TrafficStreams
                ' Only streams that permit normal traffic keep anything; their arm, node, signal
                ' controller and matching OD locations are kept along with them.
                If viewStream.Trafficstream.NormalPermitted Then
                    keptItems.Add(viewStream)
                    keptItems.Add(viewArm)
                    For Each viewObjectConnectedStream As ViewObjectConnectedStream In viewStream.Upstreams.Values()
                        ' A connection between two streams is kept only when both ends permit
                        ' normal traffic.
                        If viewObjectConnectedStream.UpstreamTrafficStream.Trafficstream.NormalPermitted Then keptItems.Add(viewObjectConnectedStream)
                    Next
                    If Not viewArm.TrafficNode Is Nothing AndAlso Not keptItems.Contains(viewArm.TrafficNode) Then keptItems.Add(viewArm.TrafficNode)
                    If Not keptItems.Contains(viewStream.SignalController) Then keptItems.Add(viewStream.SignalController)
                    keptItems.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.EntryConnections, Function(c, entries) New With {c, entries}).Where(Function(c) c.entries.Value.TrafficStream Is viewStream.Trafficstream).Select(Function(c) c.c.location.Value).ToList())
                    keptItems.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.ExitConnections, Function(c, exits) New With {c, exits}).Where(Function(c) c.exits.Value.TrafficStream Is viewStream.Trafficstream).Select(Function(c) c.c.location.Value).ToList())
                End If
            Next
        Next

        ' Dimming starts only after both collection passes, so an arm kept by any one normal
        ' stream stays lit even if its other streams are dimmed.
        For Each viewArm As ViewObjectArm In isolatedView.Arms
            If Not keptItems.Contains(viewArm) Then dimmedItems.Add(viewArm)
            For Each viewStream As ViewObjectTrafficStream In viewArm.TrafficStreams
                If Not keptItems.Contains(viewStream) Then dimmedItems.Add(viewStream)
                For Each upstream As ViewObjectConnectedStream In viewStream.Upstreams.Values()
                    If Not keptItems.Contains(upstream) Then dimmedItems.Add(upstream)
                Next
            Next
        Next

        ' Pedestrian crossings are dimmed unconditionally.
        For Each crossing As PedestrianCrossingView In isolatedView.Pedestrians.PedestrianCrossings
            dimmedItems.Add(crossing)
        Next

        For Each connector As PedestrianCrossingConnectorView In isolatedView.Pedestrians.PedestrianConnectors
            If Not keptItems.Contains(connector) Then dimmedItems.Add(connector)
        Next

        For Each nodeDisplay As TrafficNodeDisplay In isolatedView.TrafficNodes
            If Not keptItems.Contains(nodeDisplay) Then dimmedItems.Add(nodeDisplay)
        Next

        For Each streamView As ControllerStreamView In isolatedView.ControllerStreams
            If Not keptItems.Contains(streamView) Then
                dimmedItems.Add(streamView)
                ' The timing wheel is dimmed together with its controller stream and is never
                ' checked against the kept set on its own.
                dimmedItems.Add(streamView.TimingWheel)
            End If
        Next

        For Each odMatrix As ViewObjectLocalMatrix In isolatedView.OdMatrices
            ' flag stays True while no location of this matrix is kept. For example, locations A
            ' (kept) and B (not kept) dim only B and leave the matrix lit, while a matrix with no
            ' locations, or with none kept, is dimmed itself.
            Dim flag As Boolean = True
            For Each locationEntry As KeyValuePair(Of String, ViewObjectLocalLocation) In odMatrix.locations
                If Not keptItems.Contains(locationEntry.Value) Then
                    dimmedItems.Add(locationEntry.Value)
                Else
                    flag = False
                End If
            Next

            If flag Then dimmedItems.Add(odMatrix)
        Next

        Return dimmedItems
    End Function
End Class

End Namespace
