' Represents one source connection that feeds a traffic stream on the diagram, and it is drawn
' only in 2D. It is built with its owning stream view and a connector data object.
' UpdateUpstreamConnection then resolves the upstream end as either a link or another stream view,
' looking up IDs through the parent arm's world. Layout pins the end of the drawn line to the
' start of the connected stream's line. The description, severity and give-way conflict checks all
' read the same connector data, and severity follows the current time segment.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTNetcon.TRANSYTDLLNS
Imports TRANSYTNetcon.TRANSYTNetconLayoutInterfaceNS
Imports TRANSYTNetcon.TRANSYTNetconNS
Imports App.Views
Imports DiagramRendering
Imports ValidationResults
Imports Cpdm.Timing
Imports TransytDiagram

Namespace TRANSYTNetcon.Netcon.ViewDataNS
    Public Class ViewObjectConnectedStream

        Inherits ViewObjectConnection

        ''' <summary>
        ''' Owning stream view, returned both as Parent and as ParentTrafficstream and released in
        ''' ClearReferences.
        ''' </summary>
        Private _parentTrafficstream As ViewObjectTrafficStream

        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentTrafficstream
            End Get
        End Property

        ReadOnly Property ParentTrafficstream As ViewObjectTrafficStream
            Get
                Return _parentTrafficstream
            End Get
        End Property

        ReadOnly Property ConnectedTrafficstream As TrafficStreamSourceConnector
            Get
                ' DirectCast throws InvalidCastException if the SourceConnector given to the
                ' constructor is not a TrafficStreamSourceConnector.
                Return DirectCast(_diagramObject, TrafficStreamSourceConnector)
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(netconDataIn As TransytNetconView, parentIn As ViewObjectTrafficStream, doConnectionIn As SourceConnector)
            MyBase.New(netconDataIn, doConnectionIn)
            _parentTrafficstream = parentIn
            _valid = False
        End Sub

        Public Sub UpdateUpstreamConnection()
            ' With no upstream link the source is another traffic stream, found first by its arm's
            ' ID and then by the stream's ID within that arm.
            If ConnectedTrafficstream.UpstreamLink Is Nothing Then
                SetUpstreamTrafficStream(ParentTrafficstream.ParentArm.ParentWorld.FindArm(ConnectedTrafficstream.UpstreamTrafficstream.ParentArm.ID).FindTrafficStream(ConnectedTrafficstream.UpstreamTrafficstream.ID))
            Else
                ' An upstream link and an upstream stream exclude each other, so data with both
                ' set throws instead of silently picking one.
                If ConnectedTrafficstream.UpstreamTrafficstream IsNot Nothing Then
                    Throw New Exception("stream and link should never ever both be initialised")
                End If
                SetLink(ParentTrafficstream.ParentArm.ParentWorld.FindLink(ConnectedTrafficstream.UpstreamLink.ID))
            End If
        End Sub

        Protected Overrides Sub ClearReferences()
            MyBase.ClearReferences()
            _parentTrafficstream = Nothing
        End Sub

        Protected Overrides Sub ComputeLayout()
            MyBase.ComputeLayout()
            ' The connection line's end point is copied from the start bend of the line of the
            ' stream it feeds, so the connector always meets that stream.
            line.EndBend.Bend.Position.RawValue = ConnectedTrafficstream.ParentTrafficstream.Line.StartBend.Position
        End Sub

        Public Overrides Function GetDescription(Optional unitPositionIn As DiagramElement = Nothing) As String
            ' Built by appending to the implicit return variable: the first line names the
            ' upstream end, or stays empty if neither end is resolved, and the second gives the
            ' source index. For example, "Link 5 to Traffic Stream 3" followed by "Source: 1".
            GetDescription = ""
            If Link IsNot Nothing Then
                GetDescription += String.Format(Localisation.Translator.Translate("Link {0} to Traffic Stream {1}"), Link.link.ID, ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.DisplayID)
            Else
                If UpstreamTrafficStream IsNot Nothing Then
                    GetDescription += String.Format(Localisation.Translator.Translate("Traffic Stream {0} to Traffic Stream {1}"), UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.DisplayID, ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.DisplayID)
                End If
            End If
            GetDescription += vbNewLine
            GetDescription += String.Format(Localisation.Translator.Translate("Source: {0}"), ConnectedTrafficstream.Index)
            Return GetDescription
        End Function

        Protected Overrides Function GetSeverity() As ViewMode
            ' Severity comes from the source's flow in the current time segment, so it can change
            ' when the segment changes.
            Return FlowClassifier.ClassifyUpstreamFlow(ConnectedTrafficstream.xDataNodeItemSource, NetconData.DataFile.TimeSegmentManager.CurrentTimeSegment)
        End Function

        Protected Overrides Function HasGiveWayConflicts() As Boolean

            ' Only a give-way upstream stream can report conflicts; link-fed connections and
            ' non-give-way streams return False.
            If UpstreamTrafficStream IsNot Nothing Then

                If UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.IsGiveWay.Value Then

                    Select Case UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.GiveWayData.OpposedTraffic.Value

                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement

                            ' Picks the upstream movement whose destination text equals this
                            ' parent stream's display ID as a string, for example "3"; if no
                            ' movement matches, the result is False.
                            Dim giveWayMovement As Movement = UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.GiveWayData.Movements.Cast(Of Movement)().FirstOrDefault(Function(item) item.DestinationTrafficStream.Value = ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.DisplayID.ToString())
                            If giveWayMovement Is Nothing Then
                                Return False
                            Else
                                Return giveWayMovement.Conflicts.Count > 0
                            End If

                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic

                            ' For AllTraffic, any conflict in the shared all-movements data
                            ' counts; other opposed-traffic types fall through to False.
                            If UpstreamTrafficStream.Trafficstream.xDataNodeItemTrafficstream.GiveWayData.AllMovements.Conflicts.Count > 0 Then
                                Return True
                            End If


                    End Select
                End If

            End If
            Return False

        End Function
    End Class
End Namespace
