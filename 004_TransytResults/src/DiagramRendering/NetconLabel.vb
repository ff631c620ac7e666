' Draws an editable text label that is stretched and rotated to sit between two control points.
' ComputeLayout reads the description and both corner positions, then caches the scale, centre,
' angle and outline box. UpdateCollisionBounds and DrawOverlay use those cached values, so they
' reflect the last layout pass. The label creates and disposes its two ControlPointNode children
' and drags both together to translate itself. A right-click opens the owner form's label menu,
' and a double-click edits the text.
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports OpenGL
Imports App.Utilities

Namespace DiagramRendering
Public Class NetconLabel
    Inherits ViewObjectBase

#Region "Member Variables"
    Private classWorld As WorldOverlay
    Private classNetconData As NetconDataBase = Nothing

    ''' <summary>
    ''' Child handles for the two label ends, created in the constructor and disposed in
    ''' ClearReferences.
    ''' </summary>
    Private classNodeA As ControlPointNode
    Private classNodeB As ControlPointNode

    'Label Centre
    Private vectorLabelCentre As New Vector3D

    'Drawing Box Outline
    Private vectorLabelBL As New Vector3D
    Private vectorLabelBR As New Vector3D
    Private vectorLabelTR As New Vector3D
    Private vectorLabelTL As New Vector3D

    'Link Points
    Private vectorLinkB As New Vector3D
    Private vectorLinkA As New Vector3D

    'Selection Box
    Private vectorLabelBLCreation As New Vector3D
    Private vectorLabelBRCreation As New Vector3D
    Private vectorLabelTRCreation As New Vector3D
    Private vectorLabelTLCreation As New Vector3D

    'Text
    Private vectorLabelNodes As New Vector3D
    Private vectorNormal As New Vector3D
    Private vectorLabelNodeA As New Vector3D
    Private vectorLabelNodeB As New Vector3D

    ''' <summary>
    ''' Holds the text angle in radians, from SignedAngleX plus an optional Math.PI; DrawOverlay
    ''' converts it to degrees.
    ''' </summary>
    Private doubleAngleDeg As Double
    Private doubleScale As Double = 1
    ''' <summary>
    ''' Set during each DrawOverlay call, so AlternativeSelected reports the selection seen by the
    ''' last draw.
    ''' </summary>
    Private boolAlternativeSelected As Boolean = False

    Private strText As String = ""

    ''' <summary>
    ''' Hit-test quad whose corners are copied from the four creation vectors.
    ''' </summary>
    Private classSelectionItem As New ArrowStyling.BoundingQuad
#End Region 'Member Variables

#Region "Setup Code"

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return classWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld() As WorldOverlay
        Get
            Return classWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return classNetconData
        End Get
    End Property

    Public ReadOnly Property Label As DiagramNodes.LabelNode
        Get
            Return _diagramObject
        End Get
    End Property

    Public ReadOnly Property NodeA() As ControlPointNode
        Get
            Return classNodeA
        End Get
    End Property

    Public ReadOnly Property NodeB() As ControlPointNode
        Get
            Return classNodeB
        End Get
    End Property

    Public ReadOnly Property AlternativeSelected As Boolean
        Get
            Return boolAlternativeSelected
        End Get
    End Property

    Public Sub New(netconDataIn As NetconDataBase, parentIn As WorldOverlay, labelIn As DiagramNodes.LabelNode)
        MyBase.New(netconDataIn, labelIn)

        classWorld = parentIn
        classNetconData = netconDataIn

        classNodeA = New ControlPointNode(netconDataIn, Me, labelIn.NodeA)
        classNodeB = New ControlPointNode(netconDataIn, Me, labelIn.NodeB)

        CollisionObject.AddShape(classSelectionItem)
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()

        classWorld = Nothing
        classNetconData = Nothing

        ' Each child is disposed before its reference is dropped. Because the references are then
        ' set to Nothing, a repeated call skips the disposal.
        If classNodeA IsNot Nothing Then
            classNodeA.Dispose()
        End If
        classNodeA = Nothing

        If classNodeB IsNot Nothing Then
            classNodeB.Dispose()
        End If
        classNodeB = Nothing

    End Sub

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

#End Region

#Region "Mouse Handlers"

    Public Overrides Sub LogMove(e As ArrowStyling.PickInput)
        Call AuditTrail.EventLogHelper.LogEvent(NetconData.DataFile, _
                                                Localisation.Translator.Translate("Netcon - Label Move"), _
                                                "", _
                                                Framework.DataFileNS.EventLogging.EnumEventType.None)

    End Sub

    Public Overrides Sub OnMouseUp(e As ArrowStyling.PickInput, ea As ArrowStyling.PickInput)

        ' Only the right button opens the menu, and the button is read from the second pick input.
        If ea.Button = Windows.Forms.MouseButtons.Right Then
            Call MenuShow(ea)
        End If

    End Sub

    Private Sub MenuShow(e As ArrowStyling.PickInput)
        NetconData.OwnerForm.ShowLabelContextMenu(Me)
    End Sub

#End Region 'Mouse Handlers

#Region "Update Base Calculations"

    Protected Overrides Sub UpdateCollisionBounds()

        classSelectionItem.Vertex0 = vectorLabelBLCreation
        classSelectionItem.Vertex1 = vectorLabelBRCreation
        classSelectionItem.Vertex2 = vectorLabelTRCreation
        classSelectionItem.Vertex3 = vectorLabelTLCreation

        CollisionObject.RecalculateBounds()
    End Sub

#End Region

    Public Overloads Overrides Function GetDragItems(SelectAll As Boolean, ByVal mousePressed As ArrowStyling.PickInput, ByVal mouseMove As ArrowStyling.PickInput) As List(Of App.Interaction.MoveRequest)
        Dim SnapList As New List(Of App.Interaction.MoveRequest)

        ' Both nodes receive the same offset, so the label moves without changing its length or
        ' angle.
        If HitSelected = True Or SelectAll = True Then

            Dim vectorMove As Vector3D = mouseMove.IntersectPoint - mousePressed.IntersectPoint

            'Node A Drag
            Dim snap1 As New App.Interaction.MoveRequest(Label.NodeA.Position, NodeA, vectorMove, App.Interaction.Grade.Medium)
            SnapList.Add(snap1)

            'Node B Drag
            Dim snap2 As New App.Interaction.MoveRequest(Label.NodeB.Position, NodeB, vectorMove, App.Interaction.Grade.Medium)
            SnapList.Add(snap2)

        End If

        Return SnapList
    End Function



#Region "Calculate Elements"

    Protected Overrides Sub ComputeLayout()

        strText = Label.XDataNodeItemLabel.Description.Value
        ' An empty description is replaced by a placeholder so there is still text to measure and
        ' draw.
        If strText = "" Then strText = "<<Empty>>"


        Dim doubleLength As Double = NetconData.OpenGLView.FontNormal.ExtentX(strText)
        Dim doubleHeight As Double = NetconData.OpenGLView.FontNormal.ExtentY(strText)

        vectorLabelNodeA = Label.NodeA.Position.Value
        vectorLabelNodeB = Label.NodeB.Position.Value
        ' The text is scaled to fill the gap between the nodes less 10 units. Nodes 110 apart with
        ' text 50 wide give (110-10)/50 = 2, leaving 5 units at each end. Nodes 10 or fewer units
        ' apart give a scale of zero or less.
        doubleScale = ((vectorLabelNodeB - vectorLabelNodeA).Length() - 10) / doubleLength

        doubleLength = doubleLength * doubleScale
        doubleHeight = doubleHeight * doubleScale

        vectorLabelNodes = vectorLabelNodeB - vectorLabelNodeA
        ' Crossing the node direction with the Z axis gives the in-plane perpendicular, which sets
        ' the box height direction: for example, (1,0,0) × (0,0,1) = (0,-1,0).
        vectorNormal = vectorLabelNodes.Cross(New Vector3D(0, 0, 1))

        ' The centre is taken before normalising, because it needs the full node-to-node vector.
        vectorLabelCentre = vectorLabelNodes / 2 + vectorLabelNodeA

        vectorLabelNodes = vectorLabelNodes.Normalized()
        vectorNormal = vectorNormal.Normalized()


        ' Each corner steps half the scaled length along the node direction and half the scaled
        ' height along the perpendicular, starting from the centre.
        vectorLabelBL = vectorLabelCentre - vectorLabelNodes * (doubleLength / 2) - vectorNormal * (doubleHeight / 2)
        vectorLabelBR = vectorLabelCentre + vectorLabelNodes * (doubleLength / 2) - vectorNormal * (doubleHeight / 2)
        vectorLabelTR = vectorLabelCentre + vectorLabelNodes * (doubleLength / 2) + vectorNormal * (doubleHeight / 2)
        vectorLabelTL = vectorLabelCentre - vectorLabelNodes * (doubleLength / 2) + vectorNormal * (doubleHeight / 2)


        ' The link points are the midpoints of the two short sides, where the lines drawn from
        ' each node meet the box.
        vectorLinkB = (vectorLabelTR - vectorLabelBR) / 2 + vectorLabelBR
        vectorLinkA = (vectorLabelTL - vectorLabelBL) / 2 + vectorLabelBL

        ' The outline corners are copied into the creation corners, which UpdateCollisionBounds
        ' hands to the hit-test quad.
        vectorLabelBLCreation = vectorLabelBL
        vectorLabelBRCreation = vectorLabelBR
        vectorLabelTRCreation = vectorLabelTR
        vectorLabelTLCreation = vectorLabelTL

        doubleAngleDeg = vectorLabelNodes.SignedAngleX(New Vector3D(0, 1, 0))

        If NetconData.Camera.IsFacing(vectorLabelNodes) Then
            ' When IsFacing returns true for this direction, the text turns half a turn.
            doubleAngleDeg += Math.PI
        End If
    End Sub

#End Region 'Calculate Elements

#Region "Draw Call Lists"

    Protected Overrides Sub DrawOverlay()

        Dim colourFore As Colour = NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value

        Dim boolHighlight As Boolean = HasState(0, Nothing)

        If boolHighlight = True Then
            GL.GLColor3f(1, 0, 0)
        Else
            colourFore.ApplyGlColorWithAlpha(1)
        End If

        GL.GLPushMatrix()
        GL.GLTranslated(vectorLabelCentre.x, vectorLabelCentre.y, vectorLabelCentre.z)

        ' Converts the radian angle to degrees and offsets it by 90 before rotating about Z around
        ' the label centre.
        GL.GLRotated(doubleAngleDeg * 180 / Math.PI - 90, 0, 0, 1)

        ' Only X and Y are scaled, so the printed text matches the scaled length and height used
        ' for the outline box.
        GL.GLScaled(doubleScale, doubleScale, 1)
        NetconData.OpenGLView.FontNormal.Print(strText, 0, 0)
        GL.GLPopMatrix()


        ' When the label or either control point is selected, the link lines, outline and handles
        ' are shown.
        boolAlternativeSelected = HitSelected Or NodeA.HitSelected Or NodeB.HitSelected

        If boolAlternativeSelected = True Then

            'Link Lines
            GL.GLBegin(OpenGL.GL.gl_LINES)
            GL.GLVertex3d(vectorLabelNodeA.x, vectorLabelNodeA.y, vectorLabelNodeA.z)
            GL.GLVertex3d(vectorLinkA.x, vectorLinkA.y, vectorLinkA.z)

            GL.GLVertex3d(vectorLabelNodeB.x, vectorLabelNodeB.y, vectorLabelNodeB.z)
            GL.GLVertex3d(vectorLinkB.x, vectorLinkB.y, vectorLinkB.z)
            GL.GLEnd()

            'Outline
            GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            GL.GLVertex3d(vectorLabelBL.x, vectorLabelBL.y, vectorLabelBL.z)
            GL.GLVertex3d(vectorLabelBR.x, vectorLabelBR.y, vectorLabelBR.z)
            GL.GLVertex3d(vectorLabelTR.x, vectorLabelTR.y, vectorLabelTR.z)
            GL.GLVertex3d(vectorLabelTL.x, vectorLabelTL.y, vectorLabelTL.z)
            GL.GLEnd()

            ' The child handles are drawn only here, so they stay hidden until the label or one of
            ' them is selected.
            classNodeA.Render()
            classNodeB.Render()
        End If


    End Sub

    Protected Overrides Sub DrawDisplayList2D()
    End Sub

    Protected Overrides Sub DrawOverlay3D()
    End Sub

    Protected Overrides Sub DrawDisplayList3D()
    End Sub

#End Region 'Draw Call Lists

#Region "Edit Text"

    Public Overloads Overrides Sub OnDoubleClick(ea As ArrowStyling.PickInput, e As ArrowStyling.PickInput)
        Call EditText()
    End Sub

    Public Sub EditText()
        ' InputBox returns an empty string when cancelled or left blank, so in either case the
        ' description stays unchanged.
        Dim newText As String = InputBox(Localisation.Translator.Translate("Enter new text."), Localisation.Translator.Translate("Label"), Label.XDataNodeItemLabel.Description.Value)

        If newText.Length > 0 Then
            Label.XDataNodeItemLabel.Description.Value = newText
            Call NetconData.DataFile.RaiseRefresh(False, Me)
        End If
    End Sub

#End Region 'Edit Text

End Class
End Namespace
