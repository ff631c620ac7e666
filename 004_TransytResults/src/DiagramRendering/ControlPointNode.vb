' Shows one end point of a text label as a small disc that can be dragged in the diagram. Each
' instance wraps a label corner node and reads its Position for hit testing and for drawing. It is
' created and owned by a NetconLabel, which it reports as its parent. Dragging it produces a move
' request for that corner alone.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports OpenGL

Namespace DiagramRendering
Public Class ControlPointNode
    Inherits DiagramElement

#Region "Member Variables"

    Private classLabel As NetconLabel
    Private classNetconData As NetconDataBase = Nothing

    ''' <summary>
    ''' Circle used for hit testing; UpdateCollisionBounds refreshes its centre and radius.
    ''' </summary>
    Private classSelectionItem As New ArrowStyling.BoundingCircle

#End Region 'Member Variables

#Region "Setup Code"

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return classLabel
        End Get
    End Property

    Public ReadOnly Property Parentlabel As NetconLabel
        Get
            Return classLabel
        End Get
    End Property


    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return classNetconData
        End Get
    End Property

    Public ReadOnly Property LabelNode As DiagramNodes.LabelCornerNode
        Get
            Return _diagramObject
        End Get
    End Property

    Public Sub New(netconDataIn As NetconDataBase, parentIn As NetconLabel, labelNodeIn As DiagramNodes.LabelCornerNode)
        MyBase.New(netconDataIn, labelNodeIn)

        classLabel = parentIn
        classNetconData = netconDataIn

        ' The circle is registered once here, and later updates change only its centre and radius.
        CollisionObject.AddShape(classSelectionItem)

    End Sub

    Protected Overrides Sub ClearReferences()

        classLabel = Nothing
        classNetconData = Nothing
    End Sub

#End Region

#Region "Mouse Handlers"

    Public Overrides Sub LogMove(e As ArrowStyling.PickInput)

        Call AuditTrail.EventLogHelper.LogEvent(NetconData.DataFile, _
                                                Localisation.Translator.Translate("Netcon - Label Control Point Move"), _
                                                "", _
                                                Framework.DataFileNS.EventLogging.EnumEventType.None)

    End Sub

#End Region 'Mouse Handlers

#Region "Update Base Calculations"

    Protected Overrides Sub UpdateCollisionBounds()

        classSelectionItem.sphereCenter = LabelNode.Position.Value
        ' The radius of 3 matches the disc drawn in Draw, so the clickable area equals the visible
        ' one.
        classSelectionItem.Radius = 3

        CollisionObject.RecalculateBounds()

    End Sub

#End Region

#Region "Calculate Elements"

    Public Overloads Overrides Function GetDragItems(SelectAll As Boolean, ByVal mousePressed As ArrowStyling.PickInput, ByVal mouseMove As ArrowStyling.PickInput) As List(Of App.Interaction.MoveRequest)
        Dim SnapList As New List(Of App.Interaction.MoveRequest)

        ' A request is produced when this point was hit or when the whole selection is dragged;
        ' otherwise the list is returned empty.
        If HitSelected = True Or SelectAll = True Then

            'Label Node Drag
            Dim vectorSnap As Vector3D = mouseMove.IntersectPoint - mousePressed.IntersectPoint
            ' The offset is the mouse travel between press and current position: pressed at
            ' (10,0,0) and now at (14,3,0) gives (4,3,0). Only this corner moves, so the label's
            ' length and angle change.
            Dim snap1 As New App.Interaction.MoveRequest(LabelNode.Position, Parent, vectorSnap, App.Interaction.Grade.Medium)
            SnapList.Add(snap1)

        End If

        Return SnapList
    End Function

    Protected Overrides Sub ComputeLayout()
    End Sub

#End Region 'Calculate Elements

#Region "Draw Call Lists"

    Protected Overrides Sub Draw()

        ' Red marks the state checked by HasState(0, Nothing), and every other case draws black.
        If HasState(0, Nothing) = True Then
            GL.GLColor3f(1, 0, 0)
        Else
            GL.GLColor3f(0, 0, 0)
        End If

        BendArrowRenderer.DrawDiscWithOutline(LabelNode.Position.Value, 3, 10)

    End Sub

    Protected Overrides Sub Update()
    End Sub

#End Region 'Draw Call Lists

End Class
End Namespace
