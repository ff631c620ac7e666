' Draws one wide-area matrix as a light cyan square labelled WA and its ID, with a
' half-transparent line from the square to each of its locations, and owns the location views. The
' constructor builds one LocationViewObject per model location, passing itself as parent. The
' overlay passes then render each location after the matrix's selection ring, and ClearReferences
' disposes them. A drag of the matrix moves the matrix's own position alone, so its lines stretch
' to the locations that stay put.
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
''' View of one wide-area (assignment) matrix: a square symbol at the matrix position and the views
''' of its locations, each joined to the symbol by a thin line.
''' </summary>
Public Class MatrixViewObject
    Inherits ViewObjectBase

    ''' <summary>
    ''' Half the side of the square, larger than the controller's 2.5 and the location's 1.5; the
    ''' selection ring's radii come out as 4.2 and 5.2.
    ''' </summary>
    Private Const SymbolHalfSize As Double = 3.0

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Built once from the model's locations in the constructor; the locations property hands out
    ''' this same list.
    ''' </summary>
    Private _locations As New List(Of LocationViewObject)
    Private ReadOnly _hitCircle As New BoundingCircle

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As NetworkViewModel
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property matrix As AssignmentMatrixNode
        Get
            Return DirectCast(_diagramObject, AssignmentMatrixNode)
        End Get
    End Property

    Public ReadOnly Property locations As ICollection(Of LocationViewObject)
        Get
            Return _locations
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

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal matrixIn As AssignmentMatrixNode)
        MyBase.New(netconDataIn, matrixIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn
        CollisionObject.AddShape(_hitCircle)
        ' Each location view gets this matrix view as its parent, which its ParentWideAreaMatrix
        ' property returns.
        For Each location As AssignmentLocation In matrixIn.locations
            _locations.Add(New LocationViewObject(netconDataIn, Me, location))
        Next
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        For Each location As LocationViewObject In _locations
            location.Dispose()
        Next
        _locations.Clear()
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        ' The hit circle follows the matrix position with radius 3.0; bounds must be recalculated
        ' after the in-place change.
        _hitCircle.sphereCenter = matrix.position.Value
        _hitCircle.Radius = SymbolHalfSize
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = _netconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        Dim fillColour As New Colour(Color.LightCyan)
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
            fillColour = fillColour.BlendWithWhite()
        End If
        ' The outline colour at alpha 0.5 is set for the lines; DrawSquare then sets the colour
        ' again at full alpha for its own fill and outline.
        foreColour.ApplyGlColorWithAlpha(0.5)
        ' The lines are drawn before the square so the square covers their ends at the matrix
        ' position.
        For Each location As LocationViewObject In _locations
            Rendering.GeometryRenderer.DrawLines(matrix.position.Value, location.location.position.Value)
        Next
        NodeSymbolRenderer.DrawSquare(matrix.position.Value, SymbolHalfSize, fillColour, foreColour)
        ' The label prefixes the ID with WA, so matrix 3 is labelled WA3.
        NodeSymbolRenderer.DrawLabel(NetconData, matrix.position.Value, "WA" & matrix.ID, SymbolHalfSize, foreColour)
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            BendArrowRenderer.DrawRingStrip(matrix.position.Value, SelectionColour, SymbolHalfSize * 1.4, SymbolHalfSize * 1.4 + 1, 0, NetconData.Camera)
        End If
        For Each location As LocationViewObject In _locations
            location.Render()
        Next
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        For Each location As LocationViewObject In _locations
            location.ReconstructGraphics()
        Next
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        ' The matrix position is the single move; location views are not added, unlike the
        ' controller view, which adds its timing wheel.
        Return NodeSymbolRenderer.GetPointMove(Me, matrix.position, forceMove, startInput, endInput)
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Wide-Area Matrix Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The count is of the location views built at construction.
        Return String.Format(Translator.Translate("<b>Wide-Area Matrix {0}"), matrix.ID) & vbNewLine &
            String.Format(Translator.Translate("Locations: {0}"), _locations.Count)
    End Function

End Class
End Namespace
