' Draws a disc handle on the compass top node and lets the user drag that node on its own, apart
' from the compass centre. The owning NorthIndicator creates and renders it, and takes its north
' tip from this node. ComputeLayout sizes the disc from the node's distance to the compass centre.
' UpdateCollisionBounds places a hit circle sized by the graphics options and turns picking off
' with the compass setting. GetDragItems emits one move for the top node.
Imports App.Utilities
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports DiagramNodes
Imports ArrowStyling
Imports Flythrough
Imports App.Interaction
Imports AuditTrail

Namespace DiagramRendering
Public Class CompassControlPoint
    Inherits DiagramElement

    Private _parentCompass As NorthIndicator
    Private _netconData As NetconDataBase
    ''' <summary>
    ''' Drawn radius, reset by ComputeLayout from the top node's distance to the compass centre.
    ''' </summary>
    Private _radius As Double = 0.1
    Private _hitCircle As New BoundingCircle


    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentCompass
        End Get
    End Property

    Public ReadOnly Property Parentcompass As NorthIndicator
        Get
            Return _parentCompass
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Public ReadOnly Property DoCompassNode As CompassTopNode
        Get
            Return _diagramObject
        End Get
    End Property

    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As NorthIndicator, ByVal compassNodeIn As CompassTopNode)
        MyBase.New(netconDataIn, compassNodeIn)

        _parentCompass = parentIn
        _netconData = netconDataIn


        CollisionObject.AddShape(_hitCircle)

    End Sub

    Protected Overrides Sub ClearReferences()

        _parentCompass = Nothing
        _netconData = Nothing

    End Sub

    Public Overrides Sub LogMove(ByVal pickInput As PickInput)

        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - Compass Control Point Move"), "", EnumEventType.None)

    End Sub

    Public Overrides Function GetDragItems(ByVal forceMove As Boolean, ByVal startInput As PickInput, ByVal endInput As PickInput) As List(Of MoveRequest)
        Dim moves As New List(Of MoveRequest)

        If HitSelected Or forceMove Then

            Dim offset As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
            moves.Add(New MoveRequest(DoCompassNode.Position, Me, offset, Grade.Medium))

        End If

        Return moves
    End Function


    Protected Overrides Sub UpdateCollisionBounds()

        _hitCircle.sphereCenter = DoCompassNode.Position.Value
        ' The hit radius follows the shared ControlPointRadius option, not the drawn _radius, so
        ' the picking tolerance does not change with the compass size.
        _hitCircle.Radius = NetconData.GraphicsOptions.ControlPointRadius
        CollisionObject.RecalculateBounds()

        ' With the compass hidden, the handle is both disabled and inactive, so it cannot be
        ' picked or dragged.
        CollisionObject.IsDisabled = Not NetconData.GraphicsOptions.CompassSetting.Value
        CollisionObject.IsActive = Not CollisionObject.IsDisabled

    End Sub

    Protected Overrides Sub ComputeLayout()
        ' A top node 40 units from the centre gives a radius of 2; there is no lower clamp, so a
        ' node sitting on the centre gives 0.
        _radius = (DoCompassNode.Position.Value - DoCompassNode.ParentCompass.Position.Value).Length() / 20
    End Sub

    Protected Overrides Sub Draw()

        If NetconData.GraphicsOptions.CompassSetting.Value = True Then
            NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value.ApplyGlColorWithAlpha(1)

            ' Red overrides the foreground colour when HasState(0, Nothing) is true.
            If HasState(0, Nothing) = True Then
                OpenGL.GL.GLColor3d(1, 0, 0)
            End If
            BendArrowRenderer.DrawDiscWithOutline(DoCompassNode.Position.Value, _radius, 10)
        End If

    End Sub

    Protected Overrides Sub Update()
    End Sub

End Class
End Namespace
