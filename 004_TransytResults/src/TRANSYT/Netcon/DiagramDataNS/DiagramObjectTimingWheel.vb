' Builds the diagram node for a signal controller's timing wheel. The wheel is a circle on which
' each resultant stage's start and end times are drawn as dial lines. It also owns an offset bend,
' a resize bend and a reference dial used for animation. The constructor places the wheel and
' creates every child from the controller's resultant stages. OnRecalculated asks each child to
' rebuild, and OnDisposing disposes them. The time and angle helpers map one cycle onto a full
' turn, starting at +y and moving toward +x, so child positions and picked points agree.
Imports Core
Imports DiagramNodes
Imports Positioning
Imports TransytDiagram
Imports TransytResults
Imports TransytSignals.Model

Namespace TRANSYT.Netcon.DiagramDataNS
Public Class DiagramObjectTimingWheel
    Inherits DiagramNode

    Private m_diagramData As TransytDiagramData
    Private m_controllerStream As SignalControllerNode
    Private m_timingWheelData As TimingWheelData
    Private m_position As PositionVector
    Public Overrides ReadOnly Property DiagramData As DiagramContext
        Get
            Return Me.m_diagramData
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As DiagramNode
        Get
            Return Me.m_controllerStream
        End Get
    End Property

    Public ReadOnly Property ControllerStream As SignalControllerNode
        Get
            Return Me.m_controllerStream
        End Get
    End Property

    Public ReadOnly Property position As PositionVector
        Get
            Return Me.m_position
        End Get
    End Property

    Public Overrides ReadOnly Property XDataNodeItem As IModelObject
        Get
            Return Me.m_timingWheelData
        End Get
    End Property

    ''' <summary>
    ''' Model controller stream that owns the timing wheel data; its CycleTime drives every
    ''' time/angle conversion below.
    ''' </summary>
    Public ReadOnly Property xControllerstream As TRANSYTDataModel.TRANSYTData.ControllerStream
        Get
            Return Me.m_timingWheelData.Parent
        End Get
    End Property

    Public ReadOnly Property xTimingwheel As TimingWheelData
        Get
            Return Me.m_timingWheelData
        End Get
    End Property

    Private m_endStageLines As List(Of TimingWheelStageLine) = New List(Of TimingWheelStageLine)()
    Public ReadOnly Property TimingWheelEndStageLines As List(Of TimingWheelStageLine)
        Get
            Return Me.m_endStageLines
        End Get
    End Property

    Private m_startStageLines As List(Of TimingWheelStageLine) = New List(Of TimingWheelStageLine)()
    Public ReadOnly Property TimingWheelStartStageLines As List(Of TimingWheelStageLine)
        Get
            Return Me.m_startStageLines
        End Get
    End Property

    Private m_resizeBend As TimingWheelBend
    Private m_animationDial As TimingWheelStageLine
    Private m_offsetBend As TimingWheelBend
    Private m_radius As Double

    Public ReadOnly Property TimingWheelOffsetBend As TimingWheelBend
        Get
            Return Me.m_offsetBend
        End Get
    End Property

    Public ReadOnly Property TimingWheelResizeBend As TimingWheelBend
        Get
            Return Me.m_resizeBend
        End Get
    End Property

    Public ReadOnly Property TimingWheelAnimationDial As TimingWheelStageLine
        Get
            Return Me.m_animationDial
        End Get
    End Property

    Public Sub New(diagramDataIn As TransytDiagramData, parentIn As SignalControllerNode, xtimingWheelIn As TimingWheelData)
        Me.m_diagramData = diagramDataIn
        Me.m_controllerStream = parentIn
        Me.m_timingWheelData = xtimingWheelIn
        ' A zero vector is treated as "not yet placed". The wheel is then written back into the
        ' model 30 units along y from the controller's own position.
        If xtimingWheelIn.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D() Then
            xtimingWheelIn.Netcon.Position.Value = parentIn.XDataNodeItemControllerStream.Netcon.Position.Value + New Framework.GenericClasses.Geometry.Vector3D(0.0, 30.0, 0.0)
        End If

        ' Wraps the model's position together with the parent world's grid, so the node's position
        ' and the stored model position share one source.
        Me.m_position = New PositionVector(xtimingWheelIn.Netcon.Position, parentIn.ParentWorld.Grid)
        ' This radius is fixed.
        Me.m_radius = 10.0
        ' Adds one end line and one start line per resultant stage in the same loop, so both lists
        ' have equal length and the same index refers to the same stage.
        For Each item In Me.ControllerStream.SignalData.ResultantStages
            Me.m_endStageLines.Add(New TimingWheelStageLine(diagramDataIn, Me, item.LibraryStageID, item.EndTime, DialType.StageEnd, item.Index, item.IsBaseStage))
            Me.m_startStageLines.Add(New TimingWheelStageLine(diagramDataIn, Me, item.LibraryStageID, item.StartTime, DialType.StageStart, item.Index, item.IsBaseStage))
        Next

        ' The offset bend is tied to the stage whose Index is 1. If no such stage exists,
        ' m_offsetBend stays Nothing, which is why OnRecalculated and OnDisposing test it.
        Dim indexOneStage As TransytSignals.Model.GuiResultantStage = Me.ControllerStream.SignalData.ResultantStages.Where(Function(stage) stage.Index = 1).FirstOrDefault()
        If indexOneStage IsNot Nothing Then
            Me.m_offsetBend = New TimingWheelBend(diagramDataIn, Me, indexOneStage.Index, indexOneStage.StartTime)
        End If

        ' The resize bend has stage index -1 and time -1, so it is not tied to any stage.
        Me.m_resizeBend = New TimingWheelBend(diagramDataIn, Me, -1, -1)
        ' The reference dial has no stage ID, time 0, index -1 and is never a base stage.
        Me.m_animationDial = New TimingWheelStageLine(diagramDataIn, Me, Nothing, 0, DialType.Reference, -1, False)
    End Sub

    Protected Overrides Sub OnRebuilt()
    End Sub

    ''' <summary>
    ''' Rebuild order is end lines, start lines, offset bend (if present), resize bend, then the
    ''' animation dial.
    ''' </summary>
    Protected Overrides Sub OnRecalculated()
        For Each endLine In Me.TimingWheelEndStageLines
            endLine.RaiseRebuildEvent()
        Next

        For Each startLine In Me.TimingWheelStartStageLines
            startLine.RaiseRebuildEvent()
        Next

        If Me.m_offsetBend IsNot Nothing Then
            Me.m_offsetBend.RaiseRebuildEvent()
        End If

        Me.m_resizeBend.RaiseRebuildEvent()
        Me.m_animationDial.RaiseRebuildEvent()
    End Sub

    Protected Overrides Sub OnPreRaise()
    End Sub

    ''' <summary>
    ''' Releases references and disposes every child node that was created in the constructor.
    ''' </summary>
    Protected Overrides Sub OnDisposing()
        Me.m_diagramData = Nothing
        Me.m_controllerStream = Nothing
        Me.m_timingWheelData = Nothing
        Me.m_position = Nothing
        If Me.m_endStageLines IsNot Nothing Then
            For Each endLine In Me.m_endStageLines
                endLine.Dispose()
            Next
        End If

        Me.m_endStageLines = Nothing
        If Me.m_startStageLines IsNot Nothing Then
            For Each startLine In Me.m_startStageLines
                startLine.Dispose()
            Next
        End If

        Me.m_startStageLines = Nothing
        If Me.m_offsetBend IsNot Nothing Then
            Me.m_offsetBend.Dispose()
        End If

        Me.m_offsetBend = Nothing
        If Me.m_resizeBend IsNot Nothing Then
            Me.m_resizeBend.Dispose()
        End If

        Me.m_resizeBend = Nothing
        Me.m_animationDial.Dispose()
        Me.m_animationDial = Nothing
    End Sub

    ''' <summary>
    ''' The angle is measured from +y toward +x, as in GetPointOnCircle, so the distance of the
    ''' point from the centre does not matter.
    ''' </summary>
    Public Function ComputeTimeFromAngle(centre As Framework.GenericClasses.Geometry.Vector3D, point As Framework.GenericClasses.Geometry.Vector3D) As Double
        ' Atan2(dx, dy) measures clockwise from +y, in (-π, π]. Negative angles are shifted into
        ' [0, 2π). With a 90 s cycle, a point due +x gives π/2, which is 22.5 s; a point due -x
        ' gives -π/2, which becomes 3π/2, which is 67.5 s.
        Dim angle As Double = Math.Atan2(point.x - centre.x, point.y - centre.y)
        If angle < 0.0 Then
            angle += 6.283185307179586
        End If
        Return angle * (Me.xControllerstream.CycleTime.Value / 6.283185307179586)
    End Function

    ''' <summary>
    ''' The sine goes into x and the cosine into y, so time 0 lies at +y and time grows toward +x.
    ''' With a 60 s cycle and time 15, the angle is π/2 and the point is (cx + r, cy).
    ''' </summary>
    Public Function GetPointOnCircle(centre As Framework.GenericClasses.Geometry.Vector3D, time As Double, radius As Double) As Framework.GenericClasses.Geometry.Vector3D
        Dim pointX As Double, pointY As Double
        Dim angle As Double = Me.GetAngleForTime(time)
        pointX = centre.x + Me.GetYOffset(radius, angle)
        pointY = centre.y + Me.GetXOffset(radius, angle)
        Return New Framework.GenericClasses.Geometry.Vector3D(pointX, pointY, 0.0)
    End Function

    ''' <summary>
    ''' Linear map from time to radians: time 0 gives 0, and a full cycle gives 2π.
    ''' </summary>
    Public Function GetAngleForTime(time As Double) As Double
        Return time * (6.283185307179586 / Me.xControllerstream.CycleTime.Value)
    End Function

    Public Function GetXOffset(radius As Double, angle As Double) As Double
        Return radius * Math.Cos(angle)
    End Function

    Public Function GetYOffset(radius As Double, angle As Double) As Double
        Return radius * Math.Sin(angle)
    End Function

    ''' <summary>
    ''' CInt rounds the quotient to nearest, ties to even. For value 17 and multiple 5, 3.4 rounds
    ''' to 3, giving 2. Value 18 gives 3.6, which rounds to 4, also giving 2. Value 25 and multiple
    ''' 10 give 2.5, which rounds to 2, giving 5. A zero multiple makes the quotient infinite or
    ''' NaN, and CInt then throws OverflowException.
    ''' </summary>
    Public Function GetDistanceToNearestMultiple(value As Integer, multiple As Integer) As Integer
        Return Math.Abs(value - multiple * CInt(CDbl(value) / CDbl(multiple)))
    End Function

End Class
End Namespace
