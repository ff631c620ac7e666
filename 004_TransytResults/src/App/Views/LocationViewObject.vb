' Draws one location of a wide-area matrix as a small white square with its ID, and owns the views
' of the location's connections to local OD locations. The constructor builds one connection view
' per entry in the model's Connections at that time. The overlay passes render and rebuild them
' after the location's own selection ring, and ClearReferences disposes them. Dragging moves the
' location's own position alone.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.Utilities
Imports ArrowStyling
Imports AuditTrail
Imports DiagramRendering
Imports Localisation
Imports TransytDiagram

Namespace App.Views
''' <summary>
''' View of one location of a wide-area matrix: a small square at the location and its
''' connections to local OD locations.
''' </summary>
Public Class LocationViewObject
    Inherits ViewObjectBase

    ''' <summary>
    ''' Half the side of the square: 1.5, half the matrix symbol's 3.0; the selection ring's radii
    ''' come out as 2.1 and 3.1.
    ''' </summary>
    Private Const SymbolHalfSize As Double = 1.5

    Private _parentMatrix As MatrixViewObject
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Filled once in the constructor and emptied in ClearReferences; connections added to the
    ''' model later get no view from this code.
    ''' </summary>
    Private _connections As New List(Of WideAreaConnectionView)
    ''' <summary>
    ''' Registered with the collision object once; UpdateCollisionBounds moves and resizes it in
    ''' place.
    ''' </summary>
    Private ReadOnly _hitCircle As New BoundingCircle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentMatrix
        End Get
    End Property

    Public ReadOnly Property ParentWideAreaMatrix As MatrixViewObject
        Get
            Return _parentMatrix
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property location As AssignmentLocation
        Get
            Return DirectCast(_diagramObject, AssignmentLocation)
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

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As MatrixViewObject, ByVal locationIn As AssignmentLocation)
        MyBase.New(netconDataIn, locationIn)
        _parentMatrix = parentIn
        _netconDataTransyt = netconDataIn
        CollisionObject.AddShape(_hitCircle)
        ' One view per value of the model's Connections dictionary; the keys are not used.
        For Each connection As WideAreaLocalLocation In locationIn.Connections.Values
            _connections.Add(New WideAreaConnectionView(netconDataIn, Me, connection))
        Next
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        ' Each child view is disposed before the list is cleared, since this view created them.
        For Each connection As WideAreaConnectionView In _connections
            connection.Dispose()
        Next
        _connections.Clear()
        _parentMatrix = Nothing
        _netconDataTransyt = Nothing
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        ' The hit circle is centred on the location with the square's half-size as radius, and the
        ' bounds are recalculated after the change.
        _hitCircle.sphereCenter = location.position.Value
        _hitCircle.Radius = SymbolHalfSize
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = _netconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        ' Only the outline fades when the item has state 1; the fill stays white.
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
        End If
        NodeSymbolRenderer.DrawSquare(location.position.Value, SymbolHalfSize, New Colour(Color.White), foreColour)
        NodeSymbolRenderer.DrawLabel(NetconData, location.position.Value, location.ID, SymbolHalfSize, foreColour)
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            BendArrowRenderer.DrawRingStrip(location.position.Value, SelectionColour, SymbolHalfSize * 1.4, SymbolHalfSize * 1.4 + 1, 0, NetconData.Camera)
        End If
        ' Connections are drawn after the selection ring, so they lie over it.
        For Each connection As WideAreaConnectionView In _connections
            connection.Render()
        Next
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        For Each connection As WideAreaConnectionView In _connections
            connection.ReconstructGraphics()
        Next
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        ' The location's own position is the single move; its connection views get no move
        ' requests from here.
        Return NodeSymbolRenderer.GetPointMove(Me, location.position, forceMove, startInput, endInput)
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Wide-Area Location Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The text joins the parent matrix ID and the location ID with a hyphen, so location 5 of
        ' matrix 2 reads "Wide-Area Location 2-5".
        Return String.Format(Translator.Translate("<b>Wide-Area Location {0}-{1}"), location.ParentAssignmentMatrix.ID, location.ID)
    End Function

End Class
End Namespace
