Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports TRANSYTNetcon.Netcon
Imports App.Views
Imports App.NetconUpdates
Imports DiagramRendering

Namespace TRANSYTNetcon.Netcon.Highlighting


Public Class NormalHighlighter
    Implements IItemProvider

    Public Function GetItems(ByVal isolatedView As NetworkViewModel) As ICollection(Of DiagramElement) Implements IItemProvider.GetItems

        ' collection holds the items to dim; list2 holds the items that normal traffic uses, which
        ' are kept lit.
        Dim collection As New List(Of DiagramElement)
        Dim list2 As New List(Of DiagramElement)
        For Each current As ViewObjectLink In isolatedView.Links

            For Each current2 As ViewObjectConnectedLink In current.UpstreamLinks
                ' Connections into a non-normal link are dimmed directly, even if the link itself
                ' is kept.
                If current2.ConnectedLink.TrafficType <> TRANSYTDataModel.TRANSYTData.MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal Then
                    collection.Add(current2)
                End If
            Next

            ' Bus, tram and pedestrian links are dimmed and add nothing to the keep set.
            If current.link.xDataNodeItemLink.IsBusLink Or current.link.xDataNodeItemLink.IsTramLink Or current.link.xDataNodeItemLink.TrafficType.Value = TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian Then
                collection.Add(current)
            Else

                If (Not (current.EndTrafficNode Is Nothing)) AndAlso (Not list2.Contains(current.EndTrafficNode)) Then
                    list2.Add(current.EndTrafficNode)
                End If

                If Not list2.Contains(current.ControllerStream) Then
                    list2.Add(current.ControllerStream)
                End If
                ' Keep every OD location whose entry or exit connection uses this link. Repeated
                ' entries in the keep set do no harm, because it is only queried with Contains.
                list2.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.EntryConnections, Function(c, entries) New With {c, entries}).Where(Function(c) c.entries.Value.Link Is current.link).Select(Function(c) c.c.location.Value).ToList())
                list2.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.ExitConnections, Function(c, exits) New With {c, exits}).Where(Function(c) c.exits.Value.Link Is current.link).Select(Function(c) c.c.location.Value).ToList())
            End If

        Next

        For Each current3 As ViewObjectArm In isolatedView.Arms
            For Each current4 As ViewObjectTrafficStream In current3.TrafficStreams
                ' A stream that permits normal traffic keeps its arm, node and controller. An
                ' upstream connection is kept only when its upstream stream also permits normal
                ' traffic.
                If current4.Trafficstream.NormalPermitted Then
                    list2.Add(current4)
                    list2.Add(current3)
                    For Each viewObjectConnectedStream As ViewObjectConnectedStream In current4.Upstreams.Values()
                        If viewObjectConnectedStream.UpstreamTrafficStream.Trafficstream.NormalPermitted Then list2.Add(viewObjectConnectedStream)
                    Next
                    If Not current3.TrafficNode Is Nothing AndAlso Not list2.Contains(current3.TrafficNode) Then list2.Add(current3.TrafficNode)
                    If Not list2.Contains(current4.SignalController) Then list2.Add(current4.SignalController)
                    list2.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.EntryConnections, Function(c, entries) New With {c, entries}).Where(Function(c) c.entries.Value.TrafficStream Is current4.Trafficstream).Select(Function(c) c.c.location.Value).ToList())
                    list2.AddRange(isolatedView.OdMatrices.SelectMany(Function(local_matrix) local_matrix.locations, Function(local_matrix, location) New With {local_matrix, location}).SelectMany(Function(c) c.location.Value.Location.ExitConnections, Function(c, exits) New With {c, exits}).Where(Function(c) c.exits.Value.TrafficStream Is current4.Trafficstream).Select(Function(c) c.c.location.Value).ToList())
                End If
            Next
        Next

        ' This pass must run only after the keep set is complete, because an arm or node can be
        ' kept by any one of its streams or links.
        For Each current3 As ViewObjectArm In isolatedView.Arms
            If Not list2.Contains(current3) Then collection.Add(current3)
            For Each current4 As ViewObjectTrafficStream In current3.TrafficStreams
                If Not list2.Contains(current4) Then collection.Add(current4)
                For Each viewObjectConnectedStream2 As ViewObjectConnectedStream In current4.Upstreams.Values()
                    If Not list2.Contains(viewObjectConnectedStream2) Then collection.Add(viewObjectConnectedStream2)
                Next
            Next
        Next

        ' Pedestrian crossings are always dimmed, whatever the keep set holds.
        For Each current5 As PedestrianCrossingView In isolatedView.Pedestrians.PedestrianCrossings
            collection.Add(current5)
        Next

        For Each current6 As PedestrianCrossingConnectorView In isolatedView.Pedestrians.PedestrianConnectors
            If Not list2.Contains(current6) Then collection.Add(current6)
        Next

        For Each current7 As TrafficNodeDisplay In isolatedView.TrafficNodes
            If Not list2.Contains(current7) Then collection.Add(current7)
        Next

        For Each current8 As ControllerStreamView In isolatedView.ControllerStreams
            If Not list2.Contains(current8) Then
                ' A dimmed controller stream also dims its timing wheel.
                collection.Add(current8)
                collection.Add(current8.TimingWheel)
            End If
        Next

        For Each viewObjectLocalMatrix2 As ViewObjectLocalMatrix In isolatedView.OdMatrices
            ' A matrix is dimmed only when none of its locations is kept. An empty matrix is
            ' always dimmed, since the flag stays True.
            Dim flag As Boolean = True
            For Each current9 As KeyValuePair(Of String, ViewObjectLocalLocation) In viewObjectLocalMatrix2.locations
                If Not list2.Contains(current9.Value) Then
                    collection.Add(current9.Value)
                Else
                    flag = False
                End If
            Next

            If flag Then collection.Add(viewObjectLocalMatrix2)
        Next

        Return collection
    End Function
End Class

End Namespace
