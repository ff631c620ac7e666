Imports ArrowStyling
Imports App.Interaction
Imports App.Utilities
Imports Spatial

Namespace DiagramRendering
''' <summary>
''' Base of every drawn diagram item. It ties one diagram node to its pick shapes in the octree,
''' keeps the item's selection and highlight states, and runs the item's hooks in a fixed order:
''' Render (the flat pass) lays the item out, refreshes its pick shapes and draws it; ReconstructGraphics
''' (the lit 3D pass) draws its 3D part. Pointer input reaches a selected item through the
''' InteractionBase callbacks: OnMove (per move, starting a drag on a hit-selected item), OnDrop
''' (mouse up, ending the drag) and OnDoubleClick.
''' </summary>
Public MustInherit Class DiagramElement
    Inherits InteractionBase
    Implements IPickable

    ''' <summary>
    ''' The diagram node this item draws; subclasses read it through their typed properties.
    ''' </summary>
    Protected _diagramObject As DiagramNodes.DiagramNode

    ''' <summary>
    ''' False until Render has laid the item out and placed its pick shapes.
    ''' </summary>
    Protected _valid As Boolean = False

    Private ReadOnly _collisionObject As SpatialNode
    Private _view As NetconDataBase
    Private ReadOnly _states As New Dictionary(Of Integer, Integer)
    Private _selectionColour As Colour = DefaultSelectionColour()
    Private _hitSelected As Boolean = False
    Private _hoveringFlag As Boolean = False
    Private _isDragging As Boolean = False
    Private _disposed As Boolean = False

    Public MustOverride ReadOnly Property Parent As DiagramElement

    Protected Sub New(ByVal netconDataIn As NetconDataBase, ByVal diagramObjectIn As DiagramNodes.DiagramNode)
        MyBase.New()
        _diagramObject = diagramObjectIn
        _collisionObject = New SpatialNode(netconDataIn.Octree, Me)
        _view = netconDataIn
        _view.RegisterElement(Me)
    End Sub

    Private Shared Function DefaultSelectionColour() As Colour
        Return New Colour(1.0, 0.0, 0.0, 1.0, Colour.ColourSpace.OpenGl)
    End Function

#Region "Properties"

    Public ReadOnly Property DiagramObject As DiagramNodes.DiagramNode
        Get
            Return _diagramObject
        End Get
    End Property

    ''' <summary>
    ''' The pick shapes of this item, held in the view's octree.
    ''' </summary>
    Public ReadOnly Property CollisionObject As SpatialNode
        Get
            Return _collisionObject
        End Get
    End Property

    Public ReadOnly Property Disposed As Boolean
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' True while the item is selected through a click on the diagram (not from a data screen).
    ''' </summary>
    Public ReadOnly Property HitSelected As Boolean
        Get
            Return _hitSelected
        End Get
    End Property

    Public Property HoveringFlag As Boolean
        Get
            Return _hoveringFlag
        End Get
        Set(value As Boolean)
            _hoveringFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Red unless SetSelectionColour gave another colour; deselecting restores red.
    ''' </summary>
    Public ReadOnly Property SelectionColour As Colour
        Get
            Return _selectionColour
        End Get
    End Property

    Public Overridable ReadOnly Property MouseCursor As Cursor Implements IPickable.MouseCursor
        Get
            If _hitSelected Then
                Return Cursors.SizeAll
            End If
            Return Cursors.Hand
        End Get
    End Property

#End Region

#Region "Drawing"

    ''' <summary>
    ''' The flat pass: layout, pick shapes, then drawing.
    ''' </summary>
    Public Overridable Sub Render()
        If _disposed Then
            Return
        End If
        ComputeLayout()
        UpdateCollisionBounds()
        _valid = True
        Draw()
    End Sub

    ''' <summary>
    ''' The lit 3D pass, run after every item's flat pass.
    ''' </summary>
    Public Sub ReconstructGraphics()
        If _disposed Then
            Return
        End If
        Update()
    End Sub

    ''' <summary>
    ''' The world overlay is drawn by the view's render lists: Activate is the flat pass and
    ''' Deactivate the 3D pass.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        Render()
    End Sub

    Protected Overrides Sub OnDeactivated()
        ReconstructGraphics()
    End Sub

    Protected Overridable Sub ComputeLayout()
    End Sub

    Protected Overridable Sub UpdateCollisionBounds()
    End Sub

    Protected Overridable Sub Draw()
    End Sub

    Protected Overridable Sub Update()
    End Sub

#End Region

#Region "States"

    ''' <summary>
    ''' A state is held by this item or by one of its parents below stopAt. State 0 marks a
    ''' selected item, 1 a faded one and 4 a highlighted, animated one.
    ''' </summary>
    Public Function HasState(ByVal index As Integer, Optional ByVal stopAt As DiagramElement = Nothing) As Boolean
        Dim element As DiagramElement = Me
        While element IsNot Nothing AndAlso element IsNot stopAt
            If element._states.ContainsKey(index) Then
                Return True
            End If
            element = element.Parent
        End While
        Return False
    End Function

    ''' <summary>
    ''' The level stored with the state by the nearest holder, or 0 when no one holds it.
    ''' </summary>
    Public Function GetStateLevel(ByVal index As Integer) As Integer
        Dim element As DiagramElement = Me
        While element IsNot Nothing
            Dim level As Integer
            If element._states.TryGetValue(index, level) Then
                Return level
            End If
            element = element.Parent
        End While
        Return 0
    End Function

    Public Sub SetState(ByVal index As Integer, ByVal refresh As Boolean, ByVal level As Integer)
        _states(index) = level
        If refresh Then
            NetconData.OpenGLView.RefreshSurface()
        End If
    End Sub

    Public Sub ClearState(ByVal index As Integer)
        _states.Remove(index)
    End Sub

    Public Sub SetSelectionColour(ByVal colourIn As Colour)
        _selectionColour = colourIn
    End Sub

    Public Sub SelectElement(ByVal hitSelectedIn As Boolean) Implements IPickable.SelectElement
        _hitSelected = hitSelectedIn
        SetState(0, False, 0)
    End Sub

    Public Sub DeselectElement() Implements IPickable.DeselectElement
        _hitSelected = False
        _isDragging = False
        ClearState(0)
        _selectionColour = DefaultSelectionColour()
    End Sub

#End Region

#Region "Picking and pointer input"

    Public Function GetRayDistance(ByVal ray As App.Graphics.Ray) As Double Implements IPickable.GetRayDistance
        Return _collisionObject.DistanceToRay(ray)
    End Function

    ''' <summary>
    ''' The position moves this item asks for while it is dragged from startInput to endInput.
    ''' forceMove moves it even when it was not hit-selected.
    ''' </summary>
    Public Overridable Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Return New List(Of MoveRequest)
    End Function

    Public Overridable Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        Return ""
    End Function

    ''' <summary>
    ''' A move with the left button held on a hit-selected item starts a drag.
    ''' </summary>
    Public NotOverridable Overrides Sub OnMove(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        If currentInput.Button = MouseButtons.Left AndAlso _hitSelected AndAlso Not _isDragging Then
            _isDragging = True
            OnBeginChange(previousInput)
        End If
        OnDrag(previousInput, currentInput)
    End Sub

    ''' <summary>
    ''' Mouse up: a drag in progress ends and is logged before the item hears of the release.
    ''' </summary>
    Public NotOverridable Overrides Sub OnDrop(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        If _isDragging Then
            _isDragging = False
            OnEndChange(currentInput)
            LogMove(currentInput)
        End If
        OnMouseUp(previousInput, currentInput)
    End Sub

    Public Overridable Sub OnDrag(ByVal startInput As PickInput, ByVal currentInput As PickInput)
    End Sub

    Public Overridable Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
    End Sub

    Public Overridable Sub OnDoubleClick(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
    End Sub

    Public Overridable Sub OnBeginChange(ByVal pickInput As PickInput)
    End Sub

    Public Overridable Sub OnEndChange(ByVal pickInput As PickInput)
    End Sub

    ''' <summary>
    ''' Writes the finished move of this item to the event log.
    ''' </summary>
    Public Overridable Sub LogMove(ByVal pickInput As PickInput)
    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Runs ClearReferences once, then takes the item's pick shapes out of the octree.
    ''' </summary>
    Public NotOverridable Overrides Sub Dispose()
        If _disposed Then
            Return
        End If
        _disposed = True
        ClearReferences()
        _collisionObject.Detach()
        _view.UnregisterElement(Me)
        _view = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Drops the item's references and disposes the child items it built.
    ''' </summary>
    Protected Overridable Sub ClearReferences()
    End Sub

#End Region

End Class
End Namespace
