' Records and rebuilds the OpenGL display lists that draw a Transyt network diagram: a cuboid, a
' node disc, arrow heads, a controller symbol, and outline circles for controllers and detectors.
' The constructor creates seven lists against the view's DisplayListManager. Activate re-records
' each list it checks when that list reports it needs calculation, or when the base renderer was
' dirty. Each recording method wraps its drawing in BeginRecording and EndRecording, so sizes,
' colours and segment counts read from the graphics options stay fixed in the list until the next
' rebuild. Dispose releases every list the constructor made.
Imports OpenGL

Namespace App.Views
''' <summary>
''' Extends the bend-arrow renderer, which supplies the arrow body and outline lists and the _dirty
''' flag that Activate reads.
''' </summary>
Public Class NetconDisplayLists
    Inherits DiagramRendering.BendArrowRenderer
    ''' <summary>
    ''' The same object the constructor passes to the base, so inherited code and this class read
    ''' one view.
    ''' </summary>
    Dim m_NetconDataTransyt As TransytNetconView = Nothing
    ''' <summary>
    ''' The signalled, priority and bottleneck lists all receive the same disc recording from
    ''' Subclass3DNodeList.
    ''' </summary>
    Dim m_NodeSignalledDisplayList As App.DisplayLists.DisplayList
    Dim m_NodePriorityDisplayList As App.DisplayLists.DisplayList
    Dim m_NodeBottleneckDisplayList As App.DisplayLists.DisplayList
    Dim m_NodeDetectorDisplayList As App.DisplayLists.DisplayList
    Dim m_LinkEventDisplayList As App.DisplayLists.DisplayList
    Dim m_ControllerStreamDisplayList As App.DisplayLists.DisplayList
    ''' <summary>
    ''' Holds a cuboid spanning -0.5 to 0.5 in x and y and 0 to 1 in z.
    ''' </summary>
    Dim m_CuboidDisplayList As App.DisplayLists.DisplayList

    Public ReadOnly Property CuboidDisplayList As App.DisplayLists.DisplayList
        Get
            Return m_CuboidDisplayList
        End Get
    End Property

    ''' <summary>
    ''' Hands the base renderer the Transyt view, so inherited drawing reads the same data as the
    ''' typed property below.
    ''' </summary>
    Protected Overrides ReadOnly Property NetconData As DiagramRendering.NetconDataBase
        Get
            Return m_NetconDataTransyt
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return m_NetconDataTransyt
        End Get
    End Property


    Public ReadOnly Property NodeSignalledDisplayList As App.DisplayLists.DisplayList
        Get
            Return m_NodeSignalledDisplayList
        End Get
    End Property
    Public ReadOnly Property NodePriorityDisplayList As App.DisplayLists.DisplayList
        Get
            Return m_NodePriorityDisplayList
        End Get
    End Property
    Public ReadOnly Property NodeBottleneckDisplayList As App.DisplayLists.DisplayList
        Get
            Return m_NodeBottleneckDisplayList
        End Get
    End Property
    Public ReadOnly Property ControllerStreamDisplayList As App.DisplayLists.DisplayList
        Get
            Return m_ControllerStreamDisplayList
        End Get
    End Property

#Region "Overridden subs"

    ''' <summary>
    ''' This Shadows rather than overrides, so it runs only when called through a NetconDisplayLists
    ''' reference. A call through the base type runs only the base Dispose and leaves these seven
    ''' lists undisposed.
    ''' </summary>
    Public Shadows Sub Dispose()
        MyBase.Dispose()
        m_NetconDataTransyt = Nothing

        m_NodeSignalledDisplayList.Dispose()
        m_NodeSignalledDisplayList = Nothing
        m_NodePriorityDisplayList.Dispose()
        m_NodePriorityDisplayList = Nothing
        m_NodeBottleneckDisplayList.Dispose()
        m_NodeBottleneckDisplayList = Nothing
        m_NodeDetectorDisplayList.Dispose()
        m_NodeDetectorDisplayList = Nothing
        m_LinkEventDisplayList.Dispose()
        m_LinkEventDisplayList = Nothing
        m_ControllerStreamDisplayList.Dispose()
        m_ControllerStreamDisplayList = Nothing
        m_CuboidDisplayList.Dispose()
        m_CuboidDisplayList = Nothing
    End Sub

    Public Sub New(ByVal netconDataIn As TransytNetconView)
        ' The base receives the view before m_NetconDataTransyt is assigned on the next line.
        MyBase.New(netconDataIn)
        m_NetconDataTransyt = netconDataIn

        ' All seven lists share the surface's DisplayListManager. This constructor records nothing
        ' into them; Activate does that.
        m_NodeSignalledDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        m_NodePriorityDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        m_NodeBottleneckDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        m_NodeDetectorDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        m_LinkEventDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        m_ControllerStreamDisplayList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        ' NetconData returns the field assigned above, so this uses the same manager as the other
        ' lists.
        m_CuboidDisplayList = New App.DisplayLists.DisplayList(NetconData.OpenGLView.OpenGLSurface.DisplayListManager)
    End Sub

    Public Overrides Sub Activate()
        ' Read before the base call, so the rebuild decision uses the dirty state as it stood on
        ' entry, whatever MyBase.Activate does with it.
        Dim bRebuild As Boolean = MyBase._dirty

        MyBase.Activate()

        ' When bRebuild is True, every list checked here is re-recorded, even one that would not
        ' otherwise require calculation.
        If Me.CuboidDisplayList.RequiresCalculation() Or bRebuild = True Then
            calculateCuboidList(Me.CuboidDisplayList)
        End If

        ' These three lists get identical disc content, so a change to the disc affects all three
        ' node kinds.
        If Me.NodeSignalledDisplayList.RequiresCalculation Or bRebuild = True Then
            Subclass3DNodeList(Me.NodeSignalledDisplayList)
        End If

        If Me.NodePriorityDisplayList.RequiresCalculation Or bRebuild = True Then
            Subclass3DNodeList(Me.NodePriorityDisplayList)
        End If

        If Me.NodeBottleneckDisplayList.RequiresCalculation Or bRebuild = True Then
            Subclass3DNodeList(Me.NodeBottleneckDisplayList)
        End If


        ' The arrow lists belong to the base class but are filled by this class's recording
        ' methods.
        If Me.ArrowBodyDisplayList.RequiresCalculation Or bRebuild = True Then
            CalculateArrowBodyList(Me.ArrowBodyDisplayList)
        End If
        If Me.ArrowOutlineDisplayList.RequiresCalculation Or bRebuild = True Then
            CalculateArrowOutlineList(Me.ArrowOutlineDisplayList)
        End If
        If Me.ControllerStreamDisplayList.RequiresCalculation Or bRebuild = True Then
            CalculateControllerTransitionList(Me.ControllerStreamDisplayList)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Draws six lit faces and then a black wire outline. The faces carry no colour of their own,
    ''' so they take whatever colour is current when the list is called.
    ''' </summary>
    Private Sub calculateCuboidList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()

        ' Recorded into the list, this keeps normals unit length if the list is drawn under a
        ' scaled matrix, which lighting relies on.
        GL.GLEnable(GL.GL_NORMALIZE)
        GL.GLPushMatrix()

        GL.GLBegin(GL.GL_QUADS)
        GL.GLNormal3d(0, 0, -1)
        GL.GLVertex3d(-0.5, -0.5, 0)
        GL.GLVertex3d(-0.5, 0.5, 0)
        GL.GLVertex3d(0.5, 0.5, 0)
        GL.GLVertex3d(0.5, -0.5, 0)
        ' Each normal follows the previous face's last vertex, so it applies to the four vertices
        ' after it. Moving one would light the wrong face.
        GL.GLNormal3d(0, 0, 1)

        GL.GLVertex3d(-0.5, -0.5, 1)
        GL.GLVertex3d(0.5, -0.5, 1)
        GL.GLVertex3d(0.5, 0.5, 1)
        GL.GLVertex3d(-0.5, 0.5, 1)
        GL.GLNormal3d(1, 0, 0)

        GL.GLVertex3d(0.5, -0.5, 0)
        GL.GLVertex3d(0.5, 0.5, 0)
        GL.GLVertex3d(0.5, 0.5, 1)
        GL.GLVertex3d(0.5, -0.5, 1)
        GL.GLNormal3d(-1, 0, 0)

        GL.GLVertex3d(-0.5, -0.5, 0)
        GL.GLVertex3d(-0.5, -0.5, 1)
        GL.GLVertex3d(-0.5, 0.5, 1)
        GL.GLVertex3d(-0.5, 0.5, 0)
        GL.GLNormal3d(0, 1, 0)

        GL.GLVertex3d(-0.5, 0.5, 0)
        GL.GLVertex3d(-0.5, 0.5, 1)
        GL.GLVertex3d(0.5, 0.5, 1)
        GL.GLVertex3d(0.5, 0.5, 0)
        GL.GLNormal3d(0, -1, 0)

        GL.GLVertex3d(-0.5, -0.5, 0)
        GL.GLVertex3d(0.5, -0.5, 0)
        GL.GLVertex3d(0.5, -0.5, 1)
        GL.GLVertex3d(-0.5, -0.5, 1)
        GL.GLEnd()

        ' The loop circles the bottom square, climbs the edge at (-0.5, -0.5) to the top square,
        ' and closes back down it. That is why the GL_LINES block below needs only the other three
        ' vertical edges.
        GL.GLBegin(GL.GL_LINE_LOOP)
        ' This colour stays current after the faces, so the outline is always black regardless of
        ' the caller's colour.
        GL.GLColor3d(0.0, 0.0, 0.0)

        GL.GLVertex3d(-0.5, -0.5, 0)
        GL.GLVertex3d(-0.5, 0.5, 0)
        GL.GLVertex3d(0.5, 0.5, 0)
        GL.GLVertex3d(0.5, -0.5, 0)
        GL.GLVertex3d(-0.5, -0.5, 0)

        GL.GLVertex3d(-0.5, -0.5, 1)
        GL.GLVertex3d(-0.5, 0.5, 1)
        GL.GLVertex3d(0.5, 0.5, 1)
        GL.GLVertex3d(0.5, -0.5, 1)
        GL.GLVertex3d(-0.5, -0.5, 1)
        GL.GLEnd()
        GL.GLBegin(GL.GL_LINES)

        GL.GLVertex3d(-0.5, 0.5, 0)
        GL.GLVertex3d(-0.5, 0.5, 1)

        GL.GLVertex3d(0.5, 0.5, 0)
        GL.GLVertex3d(0.5, 0.5, 1)

        GL.GLVertex3d(0.5, -0.5, 0)
        GL.GLVertex3d(0.5, -0.5, 1)
        GL.GLEnd()

        GL.GLPopMatrix()

        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Records one disc for the node lists. It is sized from NodeSize, and its segment count comes
    ''' from LowQuality and ShowHiddenItems.
    ''' </summary>
    Private Sub Subclass3DNodeList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        GL.GLPushMatrix()

        ' The radius is baked into the recorded disc, so a change to NodeSize only shows after
        ' the list is rebuilt.
        Dim dRadius As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value

        ' 30 segments unless drawing at low quality, 15 otherwise. ShowHiddenItems overrides both with 12.
        Dim iEndsCount As Integer
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LowQuality = False Then
            iEndsCount = 30
        Else
            iEndsCount = 15
        End If
        If App.Common.AppState.ShowHiddenItems Then
            iEndsCount = 12
        End If

        ' The disc is centred on the origin, so the caller's matrix places and sizes each node.
        DrawDisc(dRadius, iEndsCount)
        GL.GLPopMatrix()
        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Records a circle outline of radius NodeSize using 30 segments, or 16 at low quality.
    ''' ShowHiddenItems forces 12.
    ''' </summary>
    Private Sub Subclass3DControllerList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        GL.GLPushMatrix()

        Dim dRadius As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value

        Dim iEndsCount As Integer
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LowQuality = False Then
            iEndsCount = 30
        Else
            iEndsCount = 16
        End If
        If App.Common.AppState.ShowHiddenItems Then
            iEndsCount = 12
        End If

        DrawCircleLines(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), dRadius, iEndsCount)
        GL.GLPopMatrix()
        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Records the same kind of outline with 22 segments, or 12 at low quality. Here
    ''' ShowHiddenItems gives the same 12 as low quality.
    ''' </summary>
    Private Sub Subclass3DDetectorList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()

        GL.GLPushMatrix()

        Dim dRadius As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value

        Dim iEndsCount As Integer
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LowQuality = False Then
            iEndsCount = 22
        Else
            iEndsCount = 12
        End If
        If App.Common.AppState.ShowHiddenItems Then
            iEndsCount = 12
        End If

        DrawCircleLines(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 0), dRadius, iEndsCount)

        GL.GLPopMatrix()

        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Fills the arrow body list with the base class's filled arrow head.
    ''' </summary>
    Private Sub CalculateArrowBodyList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        DrawArrowHeadFilled()
        displayList.EndRecording()
    End Sub

    Private Sub CalculateArrowOutlineList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        DrawArrowHeadOutline()
        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Records a flat 2D symbol: a rectangle with a slanted top face and a right face, drawn as
    ''' three line loops in the foreground colour.
    ''' </summary>
    Private Sub CalculateControllerTransitionList(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        GL.GLPushMatrix()

        ' The colour is captured at recording time, so a later ForegroundColour change shows only
        ' after a rebuild.
        Dim pen As App.Utilities.Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value

        Dim dRadius As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value
        Dim dHalfWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value * Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeIdSize.Value / 2

        ' NodeSize scales x and y, and z is left at 1, so the shape grows with the node while
        ' staying flat at z = 0.
        Dim scalingFactor As New Framework.GenericClasses.Geometry.Vector3D(dRadius, dRadius, 1)

        ' Each point is given in sevenths of the radius. With NodeSize 14, (-6, -7) becomes (-12,
        ' -14), so the box spans plus and minus the radius vertically.
        Dim boxBottomLeft As New Framework.GenericClasses.Geometry.Vector3D(-6, -7, 0)
        boxBottomLeft = boxBottomLeft / 7
        boxBottomLeft = boxBottomLeft * scalingFactor
        Dim boxTopLeft As New Framework.GenericClasses.Geometry.Vector3D(-6, 7, 0)
        boxTopLeft = boxTopLeft / 7
        boxTopLeft = boxTopLeft * scalingFactor
        ' These two points sit above and to the right of the box, making the top face slant up and
        ' right by 4 sevenths in x and 2 in y.
        Dim slantTop As New Framework.GenericClasses.Geometry.Vector3D(-1, 9, 0)
        slantTop = slantTop / 7
        slantTop = slantTop * scalingFactor
        Dim outerTopRight As New Framework.GenericClasses.Geometry.Vector3D(10, 9, 0)
        outerTopRight = outerTopRight / 7
        outerTopRight = outerTopRight * scalingFactor
        Dim outerBottomRight As New Framework.GenericClasses.Geometry.Vector3D(10, -4, 0)
        outerBottomRight = outerBottomRight / 7
        outerBottomRight = outerBottomRight * scalingFactor

        ' These mirror boxBottomLeft and boxTopLeft across the y axis. They bound the right side of the
        ' lower box and are shared by all three outlines.
        Dim boxBottomRight As New Framework.GenericClasses.Geometry.Vector3D(6, -7, 0)
        boxBottomRight = boxBottomRight / 7
        boxBottomRight = boxBottomRight * scalingFactor
        Dim boxTopRight As New Framework.GenericClasses.Geometry.Vector3D(6, 7, 0)
        boxTopRight = boxTopRight / 7
        boxTopRight = boxTopRight * scalingFactor

        ' Alpha 1 makes the symbol opaque whatever alpha the colour holds.
        pen.ApplyGlColorWithAlpha(1)

        ' The front rectangle: x from -6 to 6 sevenths, y from -7 to 7.
        GL.GLBegin(GL.GL_LINE_LOOP)
        GL.GLVertex2d(boxBottomLeft.x, boxBottomLeft.y)
        GL.GLVertex2d(boxTopLeft.x, boxTopLeft.y)
        GL.GLVertex2d(boxTopRight.x, boxTopRight.y)
        GL.GLVertex2d(boxBottomRight.x, boxBottomRight.y)
        GL.GLEnd()

        ' The top face shares its lower edge with the rectangle's top edge.
        GL.GLBegin(GL.GL_LINE_LOOP)
        GL.GLVertex2d(boxTopLeft.x, boxTopLeft.y)
        GL.GLVertex2d(slantTop.x, slantTop.y)
        GL.GLVertex2d(outerTopRight.x, outerTopRight.y)
        GL.GLVertex2d(boxTopRight.x, boxTopRight.y)
        GL.GLEnd()

        ' The right face shares the rectangle's right edge and runs down to (10, -4) sevenths, so
        ' it is shorter at its outer side.
        GL.GLBegin(GL.GL_LINE_LOOP)
        GL.GLVertex2d(outerTopRight.x, outerTopRight.y)
        GL.GLVertex2d(boxTopRight.x, boxTopRight.y)
        GL.GLVertex2d(boxBottomRight.x, boxBottomRight.y)
        GL.GLVertex2d(outerBottomRight.x, outerBottomRight.y)
        GL.GLEnd()

        GL.GLPopMatrix()

        displayList.EndRecording()
    End Sub

End Class
End Namespace
