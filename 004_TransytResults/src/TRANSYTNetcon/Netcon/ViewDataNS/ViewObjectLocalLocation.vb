' Draws one location of a local OD matrix as a square with its ID label. It also owns the views of
' its entry and exit connections and, when the model has one, its entry flow info box. The
' constructor builds those child views from the model location, and the overlay pass renders them
' after the location's own selection ring. ClearReferences disposes them before dropping its links
' to the parent matrix view and the netcon data. Hit testing uses a circle kept at the location
' position, while dragging, move logging and the right-click menu act on this location through
' shared helpers and the owning form.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.Utilities
Imports App.Views
Imports ArrowStyling
Imports AuditTrail
Imports DiagramRendering
Imports Localisation
Imports TransytDiagram

Namespace TRANSYTNetcon.Netcon.ViewDataNS
''' <summary>
''' View of one location of a local OD matrix: a small square at the location, its entry and exit
''' connections to links, traffic streams and crossings, and the flow box of an entry location.
''' </summary>
Public Class ViewObjectLocalLocation
    Inherits ViewObjectBase

    ''' <summary>
    ''' Half the side of the drawn square, and also the hit circle radius, so clicks near the
    ''' square's corners (about 2.12 from the centre for 1.5) miss it; it is also the base size of
    ''' the selection ring.
    ''' </summary>
    Private Const SymbolHalfSize As Double = 1.5

    Private _parentMatrix As ViewObjectLocalMatrix
    Private _netconDataTransyt As TransytNetconView
    Private _connections As New List(Of LocalConnectionView)
    Private _flowInfoBox As LaneQueueModel.EntryFlowInfoBox
    ''' <summary>
    ''' Added once to CollisionObject in the constructor and then moved in place by
    ''' UpdateCollisionBounds, so the same instance has to be kept for the life of the view.
    ''' </summary>
    Private ReadOnly _hitCircle As New BoundingCircle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentMatrix
        End Get
    End Property

    Public ReadOnly Property ParentLocalMatrix As ViewObjectLocalMatrix
        Get
            Return _parentMatrix
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property Location As LocalLocation
        Get
            Return DirectCast(_diagramObject, LocalLocation)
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

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As ViewObjectLocalMatrix, ByVal locationIn As LocalLocation)
        MyBase.New(netconDataIn, locationIn)
        _parentMatrix = parentIn
        _netconDataTransyt = netconDataIn
        CollisionObject.AddShape(_hitCircle)
        ' Entry connection views are added before exit ones, so _connections holds them, and
        ' renders them, in that order.
        For Each connection As TRANSYT.Netcon.DiagramDataNS.DiagramObjectLocalConnnection In locationIn.EntryConnections.Values
            _connections.Add(New LocalConnectionView(netconDataIn, Me, connection, ConnectionDirection.Entry))
        Next
        For Each connection As TRANSYT.Netcon.DiagramDataNS.DiagramObjectLocalConnnection In locationIn.ExitConnections.Values
            _connections.Add(New LocalConnectionView(netconDataIn, Me, connection, ConnectionDirection.[Exit]))
        Next
        If locationIn.FlowInfoBox IsNot Nothing Then
            _flowInfoBox = New LaneQueueModel.EntryFlowInfoBox(netconDataIn, Me, locationIn.FlowInfoBox)
        End If
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        ' Child views are disposed before the list is cleared, since after Clear they can no
        ' longer be reached from here.
        For Each connection As LocalConnectionView In _connections
            connection.Dispose()
        Next
        _connections.Clear()
        If _flowInfoBox IsNot Nothing Then
            _flowInfoBox.Dispose()
        End If
        _flowInfoBox = Nothing
        _parentMatrix = Nothing
        _netconDataTransyt = Nothing
    End Sub

    ''' <summary>
    ''' True when one of the location's connections joins an item that starts or ends at the
    ''' node, so the location moves with the node.
    ''' </summary>
    Public Function IsAtTrafficNode(ByVal node As TrafficNodeDisplay) As Boolean
        Dim nodeItem As TrafficNodeDiagram = node.TrafficNode
        ' Returns on the first connection, entry or exit, whose link, traffic stream's arm or
        ' crossing has this node at either end; a location with no connections gives False. Each
        ' of the three is null-checked, so a connection may carry any mix of them.
        For Each connection As TRANSYT.Netcon.DiagramDataNS.DiagramObjectLocalConnnection In Location.EntryConnections.Values.Concat(Location.ExitConnections.Values)
            If connection.Link IsNot Nothing AndAlso (connection.Link.StartTrafficNode Is nodeItem OrElse connection.Link.EndTrafficNode Is nodeItem) Then
                Return True
            End If
            If connection.TrafficStream IsNot Nothing AndAlso (connection.TrafficStream.ParentArm.StartTrafficNode Is nodeItem OrElse connection.TrafficStream.ParentArm.EndTrafficNode Is nodeItem) Then
                Return True
            End If
            If connection.PedestrianCrossing IsNot Nothing AndAlso connection.PedestrianCrossing.TrafficNode Is nodeItem Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub UpdateCollisionBounds()
        ' The circle follows the current position on each call, then the collision object
        ' recomputes its overall bounds from its shapes.
        _hitCircle.sphereCenter = Location.Position.Value
        _hitCircle.Radius = SymbolHalfSize
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        Dim fillColour As New Colour(Color.White)
        ' When state 1 is set only the outline and label fade toward white; the fill stays white.
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
        End If
        NodeSymbolRenderer.DrawSquare(Location.Position.Value, SymbolHalfSize, fillColour, foreColour)
        NodeSymbolRenderer.DrawLabel(NetconData, Location.Position.Value, Location.ID, SymbolHalfSize, foreColour)
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            ' The ring runs from radius 2.1 to 3.1 (1.5 × 1.4, plus 1), just outside the square's
            ' corners.
            BendArrowRenderer.DrawRingStrip(Location.Position.Value, SelectionColour, SymbolHalfSize * 1.4, SymbolHalfSize * 1.4 + 1, 0, NetconData.Camera)
        End If
        For Each connection As LocalConnectionView In _connections
            connection.Render()
        Next
        If _flowInfoBox IsNot Nothing Then
            _flowInfoBox.Render()
        End If
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        For Each connection As LocalConnectionView In _connections
            connection.ReconstructGraphics()
        Next
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Return NodeSymbolRenderer.GetPointMove(Me, Location.Position, forceMove, startInput, endInput)
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - OD Location Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        ' The menu opens only for a right-button release over this object while it is selected;
        ' Tag carries this view so the menu handlers know which location to act on.
        If currentInput.Button = MouseButtons.Right AndAlso HitSelected Then
            Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)
            form.mnuOdLocationAddCopyOf.Text = String.Format(Translator.Translate("Add copy of OD Location {0}"), Location.ID)
            form.mnuOdLocationDelete.Text = String.Format(Translator.Translate("Delete Location {0}"), Location.ID)
            form.ctxODLocation.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(form.ctxODLocation)
        End If
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The matrix ID comes from the model location's parent. For example, matrix 2, location 5,
        ' with three entries and one exit gives "<b>Local Location 2-5" then "Entries: 3, Exits:
        ' 1".
        Return String.Format(Translator.Translate("<b>Local Location {0}-{1}"), Location.ParentLocalMatrix.ID, Location.ID) & vbNewLine &
            String.Format(Translator.Translate("Entries: {0}, Exits: {1}"), Location.EntryConnections.Count, Location.ExitConnections.Count)
    End Function

End Class
End Namespace
