' Works out which diagram elements of a network view have nothing to do with trams. Two gathering
' passes collect tram-related elements into a highlighted list: tram links and tram-permitted arm
' streams, plus their nodes, controllers and the OD matrix locations they connect to. Later passes
' sweep each element kind in the model and collect whatever is absent from that list. Only that
' complement is returned; the highlighted list is used just for membership checks.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.Netcon.DiagramDataNS
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports DiagramRendering
Imports App.Views
Imports App.NetconUpdates

Namespace TRANSYTNetcon.Netcon.Highlighting

Public Class TramHighlighter
    Implements IItemProvider

    ''' <summary>
    ''' Both gathering loops must finish before the sweeps start, since each sweep relies on
    ''' highlit.Contains to decide what to leave out of the result.
    ''' </summary>
    Public Function GetItems(model As NetworkViewModel) As ICollection(Of DiagramElement) Implements IItemProvider.GetItems
        Dim notHighlit As List(Of DiagramElement) = New List(Of DiagramElement)()
        ' highlit can hold the same arm or location more than once, because an arm is added once
        ' per tram-permitted stream. This is harmless because the list is only queried with
        ' Contains.
        Dim highlit As List(Of DiagramElement) = New List(Of DiagramElement)()

        For Each viewObjectLink In model.Links
            Dim ol = viewObjectLink
            For Each connectedLink In ol.UpstreamLinks
                ' A connection into a link goes to the result unless the connected link carries
                ' trams, whatever the current link's own type. Tram-to-tram connections are never
                ' added here.
                If connectedLink.ConnectedLink.TrafficType <> MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams Then
                    notHighlit.Add(connectedLink)
                End If
            Next

            If Not viewObjectLink.link.xDataNodeItemLink.IsTramLink Then
                notHighlit.Add(viewObjectLink)
            Else
                ' The end node is optional, so a missing one is skipped. The node is also added
                ' only once even when several tram links share it.
                If viewObjectLink.EndTrafficNode IsNot Nothing AndAlso Not highlit.Contains(viewObjectLink.EndTrafficNode) Then
                    highlit.Add(viewObjectLink.EndTrafficNode)
                End If

                If Not highlit.Contains(viewObjectLink.ControllerStream) Then
                    highlit.Add(viewObjectLink.ControllerStream)
                End If

                ' Matches locations whose entry connections point at this same link object (Is
                ' compares references, not values). The next query does the same for exit
                ' connections.
                Dim iosToHighlight = From local_matrix In model.OdMatrices From location In local_matrix.locations From entries In location.Value.Location.EntryConnections Where entries.Value.Link Is viewObjectLink.link Select location.Value

                Dim iosToHighlightEx = From local_matrix In model.OdMatrices From location In local_matrix.locations From exits In location.Value.Location.ExitConnections Where exits.Value.Link Is viewObjectLink.link Select location.Value

                highlit.AddRange(iosToHighlight.ToList())
                highlit.AddRange(iosToHighlightEx.ToList())
            End If
        Next

        For Each arm In model.Arms
            For Each ts In arm.TrafficStreams
                Dim viewObjectTrafficStream = ts
                If viewObjectTrafficStream.Trafficstream.TramPermitted Then
                    highlit.Add(viewObjectTrafficStream)
                    highlit.Add(arm)

                    For Each upstream In viewObjectTrafficStream.Upstreams.Values
                        ' The connection is highlighted only if the stream it comes from also
                        ' permits trams. A tram stream fed by general traffic leaves that
                        ' connection unhighlighted, so the sweep below returns it.
                        If upstream.UpstreamTrafficStream.Trafficstream.TramPermitted Then
                            highlit.Add(upstream)
                        End If
                    Next

                    If arm.TrafficNode IsNot Nothing AndAlso Not highlit.Contains(arm.TrafficNode) Then
                        highlit.Add(arm.TrafficNode)
                    End If

                    If Not highlit.Contains(viewObjectTrafficStream.SignalController) Then
                        highlit.Add(viewObjectTrafficStream.SignalController)
                    End If

                    ' Here locations are matched by traffic stream object rather than by link, in
                    ' both the entry and the exit direction.
                    Dim IOstoHighlight = From localMatrix In model.OdMatrices From location In localMatrix.locations From entries In location.Value.Location.EntryConnections Where entries.Value.TrafficStream Is viewObjectTrafficStream.Trafficstream Select location.Value

                    Dim IOsToHighlightEx = From localMatrix In model.OdMatrices From location In localMatrix.locations From exits In location.Value.Location.ExitConnections Where exits.Value.TrafficStream Is viewObjectTrafficStream.Trafficstream Select location.Value

                    highlit.AddRange(IOstoHighlight.ToList())
                    highlit.AddRange(IOsToHighlightEx.ToList())
                End If
            Next
        Next

        ' From here on, each element kind is swept and anything not marked in the gathering passes
        ' is collected.
        For Each newVieArm In model.Arms
            Dim viewObjectArm = newVieArm
            If Not highlit.Contains(viewObjectArm) Then
                notHighlit.Add(viewObjectArm)
            End If

            For Each ts In newVieArm.TrafficStreams
                If Not highlit.Contains(ts) Then
                    notHighlit.Add(ts)
                End If

                For Each link In ts.Upstreams.Values
                    If Not highlit.Contains(link) Then
                        notHighlit.Add(link)
                    End If
                Next
            Next
        Next

        ' Pedestrian crossings are never highlighted, so every one is returned.
        For Each pl In model.Pedestrians.PedestrianCrossings
            Dim ptrafficCrossing = pl
            notHighlit.Add(ptrafficCrossing)
        Next

        For Each link In model.Pedestrians.PedestrianConnectors
            Dim pc = link
            If Not highlit.Contains(pc) Then
                notHighlit.Add(pc)
            End If
        Next

        For Each tn In model.TrafficNodes
            Dim tn2 = tn
            If Not highlit.Contains(tn2) Then
                notHighlit.Add(tn2)
            End If
        Next

        For Each cs In model.ControllerStreams
            Dim cs2 = cs
            If Not highlit.Contains(cs2) Then
                notHighlit.Add(cs2)
                ' A controller stream's timing wheel is returned only together with its
                ' non-highlighted stream.
                notHighlit.Add(cs2.TimingWheel)
            End If
        Next

        For Each matrix In model.OdMatrices
            Dim viewObjectLocalMatrix = matrix
            ' The flag starts True and is cleared by any highlighted location. For example, a
            ' matrix with three locations, one highlighted, returns the other two and leaves the
            ' matrix itself out. A matrix with no locations keeps True and is returned.
            Dim isInHighlightedMatrix = True

            For Each loc As KeyValuePair(Of String, ViewObjectLocalLocation) In viewObjectLocalMatrix.locations
                Dim location = loc
                If Not highlit.Contains(location.Value) Then
                    notHighlit.Add(location.Value)
                Else
                    isInHighlightedMatrix = False
                End If
            Next

            If isInHighlightedMatrix Then
                notHighlit.Add(viewObjectLocalMatrix)
            End If
        Next

        ' Priority crossroads, roundabouts and T-junctions are never highlighted, so all of them
        ' are returned.
        For Each intersection In model.PriorityCrossroads
            Dim priorityCrossroad = intersection
            notHighlit.Add(priorityCrossroad)
        Next

        For Each intersection In model.PriorityRoundabouts
            Dim priorityRoundabout = intersection
            notHighlit.Add(priorityRoundabout)
        Next

        For Each intersection In model.PriorityTJunctions
            Dim priorityJunction = intersection
            notHighlit.Add(priorityJunction)
        Next

        Return notHighlit
    End Function
End Class
End Namespace
