' Draws one local OD matrix as a light yellow square labelled "OD" plus its ID, with a
' half-transparent line to each of its locations, and owns one location view per model location.
' The constructor builds the location views from the matrix model, keyed as the model keys them.
' The overlay passes forward to each location view after drawing the matrix's own selection ring,
' and ClearReferences disposes them all. Moving, move logging and the right-click menu follow the
' same pattern as the location view, with a larger symbol.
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
''' View of one local OD matrix: a square symbol at the matrix position and the views of its
''' locations, each joined to the symbol by a thin line.
''' </summary>
Public Class ViewObjectLocalMatrix
    Inherits ViewObjectBase

    ''' <summary>
    ''' Twice the location symbol's size; it sets the square, the hit circle radius and the
    ''' selection ring, which runs from 4.2 to 5.2.
    ''' </summary>
    Private Const SymbolHalfSize As Double = 3.0

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Keyed by the same keys as Matrix.Locations. This class fills it only in the constructor, but
    ''' the public locations property hands out this same dictionary, so callers can change it
    ''' directly.
    ''' </summary>
    Private _locations As New Dictionary(Of String, ViewObjectLocalLocation)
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

    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property Matrix As OdMatrixNode
        Get
            Return DirectCast(_diagramObject, OdMatrixNode)
        End Get
    End Property

    ''' <summary>
    ''' The location views keyed by location ID.
    ''' </summary>
    Public ReadOnly Property locations As Dictionary(Of String, ViewObjectLocalLocation)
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

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal matrixIn As OdMatrixNode)
        MyBase.New(netconDataIn, matrixIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn
        CollisionObject.AddShape(_hitCircle)
        For Each entry As KeyValuePair(Of String, LocalLocation) In matrixIn.Locations
            ' Dictionary.Add throws if a key repeats, so the model's location keys must be unique.
            _locations.Add(entry.Key, New ViewObjectLocalLocation(netconDataIn, Me, entry.Value))
        Next
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        ' Location views are disposed here because this matrix created them.
        For Each location As ViewObjectLocalLocation In _locations.Values
            location.Dispose()
        Next
        _locations.Clear()
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        _hitCircle.sphereCenter = Matrix.Position.Value
        _hitCircle.Radius = SymbolHalfSize
        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        Dim fillColour As New Colour(Color.LightYellow)
        ' When state 1 is set both outline and fill fade toward white, unlike the location view,
        ' which keeps its white fill.
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
            fillColour = fillColour.BlendWithWhite()
        End If
        ' Each location is tied to the matrix symbol by a thin line.
        foreColour.ApplyGlColorWithAlpha(0.5)
        ' Lines are drawn before the square so the square covers their ends at the matrix
        ' position. They use the 50% alpha colour set just above, not the colour passed to the
        ' square.
        For Each location As ViewObjectLocalLocation In _locations.Values
            Rendering.GeometryRenderer.DrawLines(Matrix.Position.Value, location.Location.Position.Value)
        Next
        NodeSymbolRenderer.DrawSquare(Matrix.Position.Value, SymbolHalfSize, fillColour, foreColour)
        ' For matrix ID 3 the label reads "OD3".
        NodeSymbolRenderer.DrawLabel(NetconData, Matrix.Position.Value, "OD" & Matrix.ID, SymbolHalfSize, foreColour)
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            BendArrowRenderer.DrawRingStrip(Matrix.Position.Value, SelectionColour, SymbolHalfSize * 1.4, SymbolHalfSize * 1.4 + 1, 0, NetconData.Camera)
        End If
        ' Location views are rendered from the matrix's overlay pass, after its ring, so they draw
        ' on top of it.
        For Each location As ViewObjectLocalLocation In _locations.Values
            location.Render()
        Next
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        For Each location As ViewObjectLocalLocation In _locations.Values
            location.ReconstructGraphics()
        Next
    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Return NodeSymbolRenderer.GetPointMove(Me, Matrix.Position, forceMove, startInput, endInput)
    End Function

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - OD Matrix Move"), "", EnumEventType.None)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        If currentInput.Button = MouseButtons.Right AndAlso HitSelected Then
            Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)
            form.mnuOdMatrixAddCopyOf.Text = String.Format(Translator.Translate("Add copy of Matrix {0}"), Matrix.ID)
            form.mnuOdMatrixDelete.Text = String.Format(Translator.Translate("Delete Matrix {0}"), Matrix.ID)
            ' Tag holds this view so the matrix menu handlers can find the matrix that was
            ' clicked.
            form.ctxODMatrix.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(form.ctxODMatrix)
        End If
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' Counts the location views held here; for example, matrix 3 with four locations gives
        ' "<b>OD Matrix 3" then "Locations: 4".
        Return String.Format(Translator.Translate("<b>OD Matrix {0}"), Matrix.ID) & vbNewLine &
            String.Format(Translator.Translate("Locations: {0}"), _locations.Count)
    End Function

End Class
End Namespace
