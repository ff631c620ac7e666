' Models the straight piece of an offset line between two bends and answers where points lie on
' it. Before drawing, OnPreRaise derives a unit direction and a sideways unit perpendicular from
' the bends' stored positions, and the bends use that perpendicular to place their offset
' positions. Positions along the whole line are handled as fractions: each bend's
' PositionAlongLine divided by the line's GraphicalLength. IsWithinRange, OverlapsRange and
' GetPointAt use these fractions to decide whether a line-wide parameter falls on this segment,
' and GetPointAt interpolates between the drawn bend positions.
Imports Framework.GenericClasses.Geometry


Namespace DiagramNodes
Public Class OffsetLineSegment
    Inherits DiagramNode
    Private _diagramData As DiagramContext
    Private _parentLine As OffsetLine
    Private _startBend As OffsetLineBend
    Private _endBend As OffsetLineBend
    Private _direction As Framework.GenericClasses.Geometry.Vector3D
    Private _perpendicular As Framework.GenericClasses.Geometry.Vector3D

    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return _diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return _parentLine
        End Get
    End Property

    Public ReadOnly Property ParentLine As OffsetLine
        Get
            Return _parentLine
        End Get
    End Property

    ''' <summary>
    ''' A segment has no model item of its own; only its bends map to data.
    ''' </summary>
    Public Overrides ReadOnly Property XDataNodeItem As Core.IModelObject
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property StartBend As OffsetLineBend
        Get
            Return _startBend
        End Get
    End Property

    Public Sub SetStartBend(bend As OffsetLineBend)
        _startBend = bend
    End Sub

    Public ReadOnly Property EndBend As OffsetLineBend
        Get
            Return _endBend
        End Get
    End Property

    Public Sub SetEndBend(bend As OffsetLineBend)
        _endBend = bend
    End Sub

    Public ReadOnly Property VectorDirection As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _direction
        End Get
    End Property

    Public ReadOnly Property VectorPerpendicular As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _perpendicular
        End Get
    End Property

    Public Sub New(diagramDataIn As DiagramContext, parentIn As OffsetLine)
        MyBase.New()
        _diagramData = diagramDataIn
        _parentLine = parentIn
    End Sub

    ''' <summary>
    ''' Disposing a segment disposes both of its bends, and each bend disposes its own segments, so
    ''' disposal also spreads along the line from here.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        _diagramData = Nothing
        _parentLine = Nothing
        If (_startBend Is Nothing) = False Then
            _startBend.Dispose()
        End If
        _startBend = Nothing
        If (_endBend Is Nothing) = False Then
            _endBend.Dispose()
        End If
        _endBend = Nothing
    End Sub

    ''' <summary>
    ''' Any change rebuilds the node that owns the parent line.
    ''' </summary>
    Protected Overrides Sub OnRebuilt()
        ParentLine.Parent.Rebuild()
    End Sub

    Protected Overrides Sub OnRecalculated()

    End Sub

    ''' <summary>
    ''' The perpendicular is the segment vector crossed with +z, so it points to the right of the
    ''' direction in the xy plane: a segment along +x gets (0,-1,0). Internal positions are used so
    ''' the frame does not shift as offsets are applied.
    ''' </summary>
    Protected Overrides Sub OnPreRaise()
        Dim v2 As Framework.GenericClasses.Geometry.Vector3D = EndBend.PositionInternal.Value
        Dim v1 As Framework.GenericClasses.Geometry.Vector3D = StartBend.PositionInternal.Value
        _direction = (v2 - v1).Normalized()
        _perpendicular = (v2 - v1).Cross(New Vector3D(0, 0, 1)).Normalized()
        ' When the bends coincide there is no direction, so a fixed x-axis direction with a +y
        ' perpendicular gives later offsetting a usable frame.
        If _direction.Length() = 0 Then
            _direction = New Vector3D(1, 0, 0)
            _perpendicular = New Vector3D(0, 1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Both ends are inclusive, so a fraction exactly at a shared bend belongs to both neighbouring
    ''' segments. Example: bends at 20 and 50 on a line of length 100 give 0.2 to 0.5; 0.3 and 0.5
    ''' are in range, 0.55 is not.
    ''' </summary>
    Public Function IsWithinRange(fraction As Double) As Boolean
        Dim startFraction As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim endFraction As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength
        If (fraction >= startFraction And fraction <= endFraction) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Closed-interval overlap test against the segment's fractions: with the segment at 0.2 to
    ''' 0.5, a range of 0.4 to 0.9 overlaps and 0.6 to 0.9 does not.
    ''' </summary>
    Public Function OverlapsRange(rangeStart As Double, rangeEnd As Double) As Boolean
        Dim startFraction As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim endFraction As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength
        If (rangeStart <= endFraction And rangeEnd >= startFraction) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the drawn, offset point for a line-wide fraction, together with this segment's
    ''' direction and perpendicular. Inside the segment it interpolates linearly: bends at 0.2 and
    ''' 0.5 with parameter 0.35 give a local fraction of 0.5, which is the midpoint. Outside the
    ''' segment it clamps to the nearer bend only when offsetMode extends that side; otherwise it
    ''' returns Nothing.
    ''' </summary>
    Public Function GetPointAt(parameter As Double, offsetMode As PositionMode) As LineFrame
        ' With a zero-length line every fraction below would divide by zero, so the start bend's
        ' frame is returned directly.
        If ParentLine.GraphicalLength = 0 Then
            Return New LineFrame(StartBend.Position, VectorDirection, VectorPerpendicular)
        End If
        Dim startFraction As Double = StartBend.PositionAlongLine / ParentLine.GraphicalLength
        Dim endFraction As Double = EndBend.PositionAlongLine / ParentLine.GraphicalLength
        If (startFraction <= parameter And endFraction >= parameter) Then
            Dim fraction As Double = (parameter - startFraction) / (endFraction - startFraction)
            Return New LineFrame((EndBend.Position - StartBend.Position) * fraction + StartBend.Position, VectorDirection, VectorPerpendicular)
        ElseIf (offsetMode = PositionMode.ExtendStart Or offsetMode = PositionMode.ExtendBoth) AndAlso startFraction > parameter Then
            Return New LineFrame(StartBend.Position, VectorDirection, VectorPerpendicular)
        ElseIf (offsetMode = PositionMode.ExtendEnd Or offsetMode = PositionMode.ExtendBoth) AndAlso endFraction < parameter Then
            Return New LineFrame(EndBend.Position, VectorDirection, VectorPerpendicular)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves the frame from GetPointAt sideways by offset along its perpendicular and keeps both
    ''' vectors. GetPointAt must return a frame for this parameter and mode, because its fields are
    ''' read directly.
    ''' </summary>
    Public Function GetOffsetPointAt(parameter As Double, offsetMode As PositionMode, offset As Double) As LineFrame
        Dim frame As LineFrame = GetPointAt(parameter, offsetMode)
        Return New LineFrame(frame.Position + frame.PerpendicularVector * offset, frame.DirectionVector, frame.PerpendicularVector)
    End Function

End Class
End Namespace
