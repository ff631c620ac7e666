#Region " Bring in Namespaces "

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports OpenGL
Imports OpenGLFont
Imports Framework.GenericClasses.Geometry
Imports App.Common
Imports App.Geometry
Imports App.Managers
Imports App.Textures
Imports App.DisplayLists
Imports ArrowStyling

#End Region

Namespace InteractionEvents
''' <summary>
''' A base class that displays an OpenGL scene onto a Window form
''' </summary>
Partial Public Class OpenGLControl

#Region " Construction "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Public Overloads Sub Dispose()
        'Make sure we clean up the display lists
        _displayListManager.DisposeAll()

        'Release the OpenGL context
        ReleaseContext()
    End Sub

#End Region

#Region " Class Fields "

    Private _deviceContext As IntPtr = IntPtr.Zero
    Private _renderingContext As IntPtr = IntPtr.Zero
    Private _windowHandle As System.IntPtr = IntPtr.Zero
    Private _accumBits As Byte = 0 'Accumulation bits
    Private _colorBits As Byte = 32 'Color bits
    Private _depthBits As Byte = 16 'Depth bits
    Private _stencilBits As Byte = 0 'Stencil bits
    Private _feedbackMode As Boolean = False
    Private _useSoftwareMode As Boolean

#End Region

#Region " Class Events "

    Public Event GLInitialiseEvent As InitialiseHandler
    Public Event GLRenderSceneEvent As RenderHandler
    Public Event GLResizeEvent As ResizeHandler

#End Region

#Region " Class Properties "

    ''' <summary>
    ''' Gets or sets whether the pixel format uses software rendering
    ''' </summary>
    Public Property UseSoftwareMode() As Boolean
        Get
            Return _useSoftwareMode
        End Get
        Set(ByVal value As Boolean)
            _useSoftwareMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the accumulation buffer depth bits value
    ''' </summary>
    <Description("Accumulation buffer depth in bits.")> _
    <Category("OpenGL Properties")> _
    Public Property AccumBits() As Byte
        Get
            Return _accumBits
        End Get
        Set(ByVal value As Byte)
            _accumBits = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the color buffer depth bits value
    ''' </summary>
    <Description("Color buffer depth in bits.")> _
    <Category("OpenGL Properties")> _
    Public Property ColorBits() As Byte
        Get
            Return _colorBits
        End Get
        Set(ByVal value As Byte)
            _colorBits = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the depth buffer (z-buffer) depth bits value
    ''' </summary>
    <Category("OpenGL Properties")> _
    <Description("Depth buffer (Z-buffer) depth in bits.")> _
    Public Property DepthBits() As Byte
        Get
            Return _depthBits
        End Get
        Set(ByVal value As Byte)
            _depthBits = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the stencil buffer depth bits value
    ''' </summary>
    <Category("OpenGL Properties")> _
    <Description("Stencil buffer depth in bits.")> _
    Public Property StencilBits() As Byte
        Get
            Return _stencilBits
        End Get
        Set(ByVal value As Byte)
            _stencilBits = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether OpenGL should be in feedback mode
    ''' </summary>
    <Browsable(False)> _
    Public Property FeedbackMode() As Boolean
        Get
            Return _feedbackMode
        End Get
        Set(ByVal value As Boolean)
            _feedbackMode = value
        End Set
    End Property
    Private _feedbackStore As FeedbackStore

    ''' <summary>
    ''' Gets the buffers feedback object.
    ''' </summary>
    Public ReadOnly Property FeedbackBuffer() As IAudioBuffer
        Get
            Return _feedbackStore
        End Get
    End Property

    ''' <summary>
    ''' the TextureManager gives you easy access to OpenGL textures.
    ''' </summary>
    Private _textureManager As New TextureCache
    Public ReadOnly Property TextureManager() As TextureCache
        Get
            Return _textureManager
        End Get
    End Property

    ''' <summary>
    ''' The DisplayListManager allows you to easily manage and use OpenGL Display Lists.
    ''' </summary>
    Private _displayListManager As New App.DisplayLists.DisplayListManager
    Public ReadOnly Property DisplayListManager() As App.DisplayLists.DisplayListManager
        Get
            Return _displayListManager
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether an OpenGL Context can be created.
    ''' Some interfaces may not want this set to True.
    ''' </summary>
    Private _allowContextCreation As Boolean = False
    Public Property AllowContextCreation() As Boolean
        Get
            Return _allowContextCreation
        End Get
        Set(ByVal value As Boolean)
            ' The setter acts only on a change, and both True and False rebuild the context.
            ' Setting False deletes the existing context and leaves none. Failures are logged, not
            ' thrown.
            If _allowContextCreation = value Then
                Exit Property
                ' Nothing to do....
            Else
                _allowContextCreation = value
            End If

            Try
                CreateRenderingContext()
            Catch myException As Exception
                AppHost.ElvitroApplication.Log.LogException(myException, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether OpenGL is in print mode
    ''' </summary>
    Private _printMode As Boolean = False
    Public Property PrintMode() As Boolean
        Get
            Return _printMode
        End Get
        Set(ByVal value As Boolean)
            _printMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the FontManager object
    ''' </summary>
    Private _fontManager As OpenGLFont.FontManager = AppState.FontManager
    Public ReadOnly Property FontManager() As OpenGLFont.FontManager
        Get
            Return AppState.FontManager
        End Get
    End Property

#End Region

#Region " ScrollBars "

    Public Property ScrollBars() As ScrollBars
        Get
            Dim _outScrollbar As ScrollBars

            If (scrollHorizontal.Visible And scrollVertical.Visible) Then
                _outScrollbar = ScrollBars.Both

            ElseIf (scrollHorizontal.Visible) Then
                _outScrollbar = ScrollBars.Horizontal
            ElseIf (scrollVertical.Visible) Then
                _outScrollbar = ScrollBars.Vertical
            Else
                _outScrollbar = ScrollBars.None
            End If

            Return _outScrollbar
        End Get
        Set(ByVal value As ScrollBars)
            ' Only the four defined ScrollBars values change visibility; any other value leaves
            ' both bars as they are.
            If (value = ScrollBars.Both) Then
                scrollHorizontal.Visible = True
                scrollVertical.Visible = True
            End If

            If (value = ScrollBars.Horizontal) Then
                scrollHorizontal.Visible = True
                scrollVertical.Visible = False
            End If

            If (value = ScrollBars.Vertical) Then
                scrollHorizontal.Visible = False
                scrollVertical.Visible = True
            End If

            If (value = ScrollBars.None) Then
                scrollHorizontal.Visible = False
                scrollVertical.Visible = False
            End If
        End Set
    End Property

#End Region

#Region " Properties "

    Public ReadOnly Property GLHeight() As Integer
        Get
            Return _renderPanel.Height
        End Get
    End Property

    Public ReadOnly Property GLWidth() As Integer
        Get
            Return _renderPanel.Width
        End Get
    End Property

    ''' <summary>
    ''' Sets the bounds of the OpenGL panel.
    ''' </summary>
    ''' <remarks>
    ''' This can be helpful when printing.
    ''' </remarks>
    Public WriteOnly Property GLBounds() As System.Drawing.Rectangle
        Set(ByVal value As System.Drawing.Rectangle)
            ' The panel keeps the same inset from the control. For example, a control 165 wide
            ' with a 147 wide panel becomes 418 wide for a requested width of 400.
            Me.Width = value.Width + (Me.Width - _renderPanel.Width)
            Me.Height = value.Height + (Me.Height - _renderPanel.Height)
        End Set
    End Property

#End Region

#Region " Windows Details "

    ''' <summary>
    ''' Sets the window class styles needed for an OpenGL device context.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' These class styles apply to this control's own window. The GL device context is
            ' taken from the render panel's handle.
            Dim cp As CreateParams = MyBase.CreateParams
            'CS_VREDRAW, CS_HREDRAW and CS_OWNDC
            cp.ClassStyle = cp.ClassStyle Or &H1 Or &H2 Or &H20

            Return cp
        End Get
    End Property

#End Region

#Region " Functions "

    Public Sub ReleaseContext()
        ' Textures are deleted first, while the rendering context still exists.
        If Me._textureManager IsNot Nothing Then
            Me._textureManager.DeleteAllTextures()
        End If

        If Me._renderingContext <> IntPtr.Zero Then
            ' The context is made non-current on this thread before it is deleted.
            Wgl.WGLMakeCurrent(IntPtr.Zero, IntPtr.Zero)
            Wgl.WGLDeleteContext(Me._renderingContext)

            Me._renderingContext = IntPtr.Zero
        End If

        If Me._deviceContext <> IntPtr.Zero Then
            If Me._windowHandle <> IntPtr.Zero Then
                ' A device context can only be released against the window it came from, so it is
                ' skipped when no handle was stored. The field is cleared either way.
                OglOther.releaseDC(Me._windowHandle, Me._deviceContext)
            End If

            Me._deviceContext = IntPtr.Zero
        End If
    End Sub

    Public Sub ShowContextInfo()
        MsgBox(String.Format("Window Handle: {0}", _windowHandle.ToString()))
        MsgBox(String.Format("Rendering Context: {0}", _renderingContext.ToString()))
        MsgBox(String.Format("Device Context: {0}", _deviceContext.ToString()))
        MsgBox(String.Format("Feedback Mode: {0}", _feedbackMode.ToString()))
        MsgBox(String.Format("Allow Context: {0}", _allowContextCreation.ToString()))
        MsgBox(String.Format("Print Mode: {0}", _printMode))
    End Sub

    ''' <summary>
    ''' Regenerate the Rendering Content
    ''' </summary>
    Public Sub CreateRenderingContext()
        'Delete any existing rendering context.
        Wgl.WGLDeleteContext(Me._renderingContext)
        OglOther.releaseDC(Me._windowHandle, Me._deviceContext)
        Me._renderingContext = IntPtr.Zero
        Me._deviceContext = IntPtr.Zero

        ' When creation is not allowed, the method stops here with both handles zero.
        ' MakeContextCurrent then returns False and painting shows the no-context message.
        If AllowContextCreation Then
            'Get the window handle...
            Me._windowHandle = Me._renderPanel.Handle
            ' Reading Handle creates the panel's window if it does not exist yet.
            If Me._windowHandle = IntPtr.Zero Then
                Throw New Exception("Window creation error.  No window handle.")
            End If

            'Get the device context...
            Me._deviceContext = OglOther.getDC(Me._windowHandle)

            If Me._deviceContext = IntPtr.Zero Then
                Throw New Exception("Can not create a GL device context.")
            End If

            'Specify the pixel format for the device...
            OglOther.initWindow(Me._deviceContext, ColorBits, AccumBits, DepthBits, StencilBits, UseSoftwareMode)

            'Get the rendering context.
            Me._renderingContext = Wgl.WGLCreateContext(Me._deviceContext)

            ' WGLCreateContext only works on a device context whose pixel format is already set,
            ' so initWindow must run first. The bit-depth and software-mode properties therefore
            ' take effect only here, on the next context creation.
            If Me._renderingContext = IntPtr.Zero Then
                Throw New Exception("Can not create a GL rendering context.")
            End If

            'Make it current in this thread.
            MakeContextCurrent()

            'Generate all the OpenGL Context specific resources.
            Me._textureManager.RebuildTextures()
            ' Textures, display lists and fonts are GL objects tied to a context, so each is
            ' rebuilt or invalidated after a new context is made current. The initialise event is
            ' raised last so handlers find them ready.
            Me._displayListManager.InvalidateAll()
            ' This uses the font manager captured when the control was constructed, whereas the
            ' FontManager property reads AppState on every call.
            Me._fontManager.RegenerateFonts(Me._deviceContext)

            'Allow clients to initialise the GL Control within the user code
            RaiseEvent GLInitialiseEvent()
        End If
    End Sub

    ''' <summary>
    ''' Sets this OpenGL Windows as the current OpenGL context. 
    ''' You can use this to run the common case code such as texture generation, etc.
    ''' </summary>
    ''' <returns>True if successful, false otherwise.</returns>
    Public Function MakeContextCurrent() As Boolean
        'Have we got a device and rendering context?
        If Me._renderingContext <> IntPtr.Zero And Me._deviceContext <> IntPtr.Zero Then
            'Make the rendering context current.
            If Wgl.WGLMakeCurrent(Me._deviceContext, Me._renderingContext) Then
                'Success.
                Return True
            End If
        End If

        'We can't make the Render Context Current, first try to re-generate it.
        Try
            ' Regeneration exceptions are logged and reported as False. A second attempt to make
            ' the context current follows only if regeneration did not throw.
            CreateRenderingContext()
        Catch myException As Exception
            AppHost.ElvitroApplication.Log.LogException(myException, False)
            Return False
        End Try

        'Try once more to make the render context current.
        If Me._renderingContext <> IntPtr.Zero And Me._deviceContext <> IntPtr.Zero Then
            'Make the rendering context current.
            If Wgl.WGLMakeCurrent(Me._deviceContext, Me._renderingContext) Then
                'Success.
                Return True
            End If
        End If

        'Failure... we cannot make the render context current.
        Return False
    End Function

#End Region

#Region " Swapping Buffers "

    ''' <summary>
    ''' Swaps the OpenGL buffers.
    ''' </summary>
    Private Sub SwapOpenGLBuffers()
        OglOther.swapBuffers(Me._deviceContext)
    End Sub

#End Region

#Region " Rendering "

    ''' <summary>
    ''' Draws a message string centred within the given area.
    ''' </summary>
    ''' <param name="g">Graphics to draw on</param>
    ''' <param name="text">Message to draw</param>
    ''' <param name="area">Width and height of the drawing area</param>
    Private Sub RenderContent(ByVal g As Graphics, ByVal text As String, ByVal area As Vector3D)
        Dim myFont As New Font("Arial", 12, FontStyle.Bold)
        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        format.FormatFlags = StringFormatFlags.NoClip

        'Define the drawing area
        Dim drawRectangle As Rectangle = New Rectangle(0, 0, CInt(area.x), CInt(area.y))

        'Draw the text.
        g.DrawString(text, myFont, Brushes.Red, drawRectangle, format)
    End Sub

    ''' <summary>
    ''' handles the paint feedback function - we handle this so that we do not post a windows
    ''' message and therefore create a message flood. Instead we render immediately and quickly.
    ''' </summary>
    ''' <param name="e">Event Arguments</param>
    Protected Sub OnRenderPanelPaint(ByVal e As PaintEventArgs) Handles _renderPanel.GL_Paint
        'Depending on the mode....
        If DesignMode Then
            'Draw an information string to the user.
            e.Graphics.FillRectangle(Brushes.White, e.ClipRectangle)
            ' In the designer no GL context exists, so a placeholder message is drawn with GDI.
            RenderContent(e.Graphics, ".! OpenGL will be shown in here !.", New Vector3D(Width, Height, 0))
        ElseIf Me._deviceContext = IntPtr.Zero Or Me._renderingContext = IntPtr.Zero Then
            'Draw an information string to the user.
            e.Graphics.FillRectangle(Brushes.White, e.ClipRectangle)
            RenderContent(e.Graphics, "There is no device or rendering context avaliable.", New Vector3D(Width, Height, 0))
        Else 'Actually do the rendering content.
            Render()
        End If
    End Sub

    ''' <summary>
    ''' Render the OpenGL scene.
    ''' </summary>
    ''' <returns>True if successful, False otherwise.</returns>
    Public Function Render() As Boolean
        Return RenderFrame(True)
    End Function

    ''' <summary>
    ''' Rendering Code
    ''' </summary>
    ''' <param name="swapBuffers">Whether buffers should be swapped</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Public Function RenderFrame(ByVal swapBuffers As Boolean) As Boolean
        'Set the models rendering context.
        If Not MakeContextCurrent() Then
            Return False
        End If

        'Set up feedback buffer if necessary
        If FeedbackMode Then
            ' A new store is allocated on every feedback frame. ReDim uses an upper bound of
            ' 6000000, giving 6,000,001 singles, about 24 MB.
            _feedbackStore = New FeedbackStore()
            ' The feedback buffer must be registered before GL switches into feedback mode. GL
            ' fills the array while the scene renders, so the store is held in _feedbackStore
            ' until render mode returns to RENDER.
            GL.GLFeedbackBuffer(_feedbackStore.BufferSize, GL.gl_3D_COLOR_TEXTURE, _feedbackStore.Buffer)
            GL.GLRenderMode(GL.gl_FEEDBACK)
        Else
            ' Outside feedback mode FeedbackBuffer returns Nothing.
            _feedbackStore = Nothing
        End If

        'If we have a GLRender method, call it!
        RaiseEvent GLRenderSceneEvent()

        ' Make sure we've actually finished drawing before we swap buffers.
        If FeedbackMode Then
            ' Only feedback frames call GLFinish; normal frames go straight on to the error check
            ' and the swap.
            GL.GLFinish()
        End If

        '  Check for an error
        Dim myGLError As Integer = GL.GLGetError
        ' GLGetError returns and clears one error flag per call, so only one error is reported per
        ' frame. Others remain for later calls. The frame still returns True after a GL error;
        ' False only means no context could be made current.
        If myGLError <> GL.gl_NO_ERROR Then

            Dim myErrorMessage As String = "?"

            Select Case myGLError
                Case GL.gl_INVALID_ENUM
                    myErrorMessage = "GL_INVALID_ENUM - An unacceptable value has been specified for an enumerated argument.  The offending function has been ignored."
                Case GL.gl_INVALID_VALUE
                    myErrorMessage = "GL_INVALID_VALUE - A numeric argument is out of range.  The offending function has been ignored."
                Case GL.gl_INVALID_OPERATION
                    myErrorMessage = "GL_INVALID_OPERATION - The specified operation is not allowed in the current state.  The offending function has been ignored."
                Case GL.gl_STACK_OVERFLOW
                    myErrorMessage = "GL_STACK_OVERFLOW - This function would cause a stack overflow.  The offending function has been ignored."
                Case GL.gl_STACK_UNDERFLOW
                    myErrorMessage = "GL_STACK_UNDERFLOW - This function would cause a stack underflow.  The offending function has been ignored."
                Case GL.gl_OUT_OF_MEMORY
                    myErrorMessage = "GL_OUT_OF_MEMORY - There is not enough memory left to execute the function.  The state of OpenGL has been left undefined."
                Case Else
                    myErrorMessage = "Unknown GL error.  This should never happen."
            End Select

            AppHost.ElvitroApplication.Log.WriteEntry(myErrorMessage, False)
            If AppState.DebugMode Or System.Diagnostics.Debugger.IsAttached Then
                MessageBox.Show(myErrorMessage, "OpenGL Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        'Swap the OpenGL buffers if we need to.
        If swapBuffers Then
            ' The swap happens before feedback mode is left, so the count is read after the swap.
            SwapOpenGLBuffers()
        End If

        'Process feedback
        If FeedbackMode Then
            ' Leaving feedback mode returns the number of values written, which is negative if the
            ' buffer overflowed. Until this runs, BufferCount stays at -1.
            _feedbackStore.BufferCount = GL.GLRenderMode(GL.gl_RENDER)
        End If

        'We succeeded!
        Return True
    End Function

#End Region

#Region " Resizing "

    ''' <summary>
    ''' Handles the resize event of the control and resets the OpenGL perspective.
    ''' </summary>
    Private Sub OpenGLControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResetPerspective()
    End Sub

    ''' <summary>
    ''' Handles the resizing of the OpenGL Control.
    ''' </summary>
    ''' <returns>Returns false if the operation failed</returns>
    Public Function ResetPerspective() As Boolean
        'Set the models rendering context.
        If Not MakeContextCurrent() Then
            Return False
        End If

        'Get the width and height.
        Dim myWidth As Integer = Math.Max(GLWidth, 1)
        Dim myHeight As Integer = Math.Max(GLHeight, 1)

        GL.GLViewport(0, 0, myWidth, myHeight)
        GL.GLMatrixMode(GL.gl_PROJECTION)
        GL.GLLoadIdentity()
        ' For example, an 800 by 600 panel gives an aspect of 1.333 with a 45 degree vertical
        ' field of view.
        GLU.GLUPerspective(45.0, CType(myWidth, Double) / CType(myHeight, Double), 1, 10000000)
        GL.GLMatrixMode(GL.gl_MODELVIEW)
        GL.GLLoadIdentity()

        'Call out to client resize code
        RaiseEvent GLResizeEvent(myWidth, myHeight)

        Return True
    End Function

#End Region

#Region " Ortho "

    ''' <summary>
    ''' Set up an ortho view.
    ''' </summary>
    Public Sub BeginOrtho2D()
        'Push the matrices
        GL.GLPushMatrix()

        ' The push above acts on whatever matrix mode is current, expected to be modelview, so
        ' that EndOrtho2D's final pop balances it. Every BeginOrtho2D needs a matching EndOrtho2D.
        GL.GLMatrixMode(GL.gl_PROJECTION)
        GL.GLPushMatrix()
        ' The ortho projection gives one unit per panel pixel, with the origin at bottom-left, y
        ' pointing up and depth from -10 to 10.
        GL.GLLoadIdentity()

        'Set the orthographic view.
        GL.GLOrtho(0, GLWidth, 0, GLHeight, -10, 10)

        GL.GLMatrixMode(GL.gl_MODELVIEW)
        GL.GLLoadIdentity()
    End Sub

    ''' <summary>
    ''' Exit ortho view.
    ''' </summary>
    Public Sub EndOrtho2D()
        ' The pops run in reverse order of the pushes and leave the matrix mode as modelview.
        GL.GLMatrixMode(GL.gl_PROJECTION)
        GL.GLPopMatrix()
        GL.GLMatrixMode(GL.gl_MODELVIEW)
        GL.GLPopMatrix()
    End Sub

#End Region

#Region " Windows Events "

    Public Event GLMouseMove As EventHandler(Of MouseMoveEventArgs)
    Public Event GLMouseUp As EventHandler(Of MouseMoveEventArgs)
    Public Event GLMouseDown As EventHandler(Of MouseMoveEventArgs)
    Public Event GLMouseClick As EventHandler(Of MouseMoveEventArgs)
    Public Event GLMouseDoubleClick As EventHandler(Of MouseMoveEventArgs)

    Public Event GLMouseWheel As EventHandler(Of MouseMoveEventArgs)

    Private _lastInput As New PickInput()

    Private Sub _renderPanel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseMove
        If MakeContextCurrent() = False Then Exit Sub
        ' No move events are forwarded while the docking panel is being dragged.
        If (AppManagers.MainForm.DockingPanel.Dragging) Then Exit Sub

        ' A Static local keeps its value between calls. Identical consecutive positions are
        ' dropped, and because it starts at (0,0) a first move exactly at (0,0) is dropped too.
        Static oldPoint As Point = New Point
        If oldPoint = e.Location Then Exit Sub

        oldPoint = e.Location

        ' The previous input's world position is recomputed before being paired with the new
        ' input. _lastInput is replaced only after the event, so handlers see both positions.
        _lastInput.UpdateWorldPosition(_renderPanel.Height)
        Dim currentInput As New PickInput(e, _renderPanel.Height)
        RaiseEvent GLMouseMove(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub

    Private Sub _renderPanel_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseUp
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(_renderPanel.Height)
        Dim currentInput As New PickInput(e, _renderPanel.Height)
        RaiseEvent GLMouseUp(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub
    Private Sub _renderPanel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseDown
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        Dim currentInput As New PickInput(e, GLHeight)
        RaiseEvent GLMouseDown(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub
    Private Sub _renderPanel_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseClick
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        Dim currentInput As New PickInput(e, GLHeight)
        RaiseEvent GLMouseClick(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub
    Private Sub _renderPanel_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseDoubleClick
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        Dim currentInput As New PickInput(e, GLHeight)
        RaiseEvent GLMouseDoubleClick(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub

    Private Sub OpenGLControl_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _renderPanel.MouseWheel, Me.MouseWheel
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        Dim currentInput As New PickInput(e, GLHeight)
        RaiseEvent GLMouseWheel(Me, New MouseMoveEventArgs(_lastInput, currentInput))
        _lastInput = currentInput
    End Sub

    Public Event GLDragDrop As EventHandler(Of MouseDragEventArgs)
    Public Event GLDragEnter As EventHandler(Of MouseDragEventArgs)

    Private Sub _renderPanel_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _renderPanel.DragDrop
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        ' Drag coordinates arrive in screen space. They are converted against this control's
        ' client area, which shares its origin with the panel because the panel is docked Fill at
        ' (0,0).
        Dim MeP As Point = PointToClient(New Point(e.X, e.Y))
        Dim currentInput As New PickInput(MeP, GLHeight)
        RaiseEvent GLDragDrop(Me, New MouseDragEventArgs(e, _lastInput, currentInput))
        _lastInput = currentInput
    End Sub
    Private Sub _renderPanel_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _renderPanel.DragEnter
        If MakeContextCurrent() = False Then Exit Sub

        _lastInput.UpdateWorldPosition(GLHeight)
        Dim MeP As Point = PointToClient(New Point(e.X, e.Y))
        Dim currentInput As New PickInput(MeP, GLHeight)
        RaiseEvent GLDragEnter(Me, New MouseDragEventArgs(e, _lastInput, currentInput))
        _lastInput = currentInput
    End Sub

    Public Function ToGlCoordinates(ByVal screenPT As Vector3D) As Vector3D
        Dim pt As Vector3D = ClientToOpenGL(screenPT)
        Return IntersectionTests.ProjectToZPlane(IntersectionTests.GetPickRay(pt))
    End Function
    Private Function ClientToOpenGL(ByVal screenPT As Vector3D) As Vector3D
        ' The y flip uses the render panel's height, which excludes the horizontal scroll bar when
        ' shown. For example, a panel height of 161 and y 10 give 151.
        Return New Vector3D(screenPT.x, _renderPanel.Height - screenPT.y, screenPT.z)
    End Function

#End Region

#Region " Scroll Bars "

    Public Event ScrollBarChange As ScrollBarHandler

    ''' <summary>
    ''' Focus is handed back to the panel so keyboard events keep reaching the GL surface.
    ''' </summary>
    Private Sub scrollHorizontal_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrollHorizontal.GotFocus
        Me._renderPanel.Focus()
    End Sub
    Private Sub scrollVertical_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrollVertical.GotFocus
        Me._renderPanel.Focus()
    End Sub

    Private Sub scrollHorizontal_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrollHorizontal.Scroll
        ' The horizontal delta keeps its sign, so moving right by 5 reports deltaX of 5.
        RaiseEvent ScrollBarChange(e.NewValue - e.OldValue, 0)
    End Sub

    Private Sub scrollVertical_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrollVertical.Scroll
        ' The vertical delta is negated, so moving the bar down by 5 reports deltaY of -5.
        RaiseEvent ScrollBarChange(0, -(e.NewValue - e.OldValue))
    End Sub

    ''' <summary>
    ''' Sets the scroll bar ranges and values without raising a ScrollBarChange event.
    ''' </summary>
    ''' <param name="minRange">Minimum Corner of rectangle which defines the scroll bar ranges</param>
    ''' <param name="maxRange">Maximum Corner of rectangle which defines the scroll bar ranges</param>
    ''' <param name="minScreen">Current Corner of rectangle which defines the current screen extent</param>
    Public Sub SetScrollRange(ByVal minRange As Vector3D, ByVal maxRange As Vector3D, ByVal minScreen As Vector3D)
        ' Each axis is set in its own Try, so a failure on one (for example CInt overflow on a
        ' huge coordinate) leaves the other axis updated. Errors are swallowed.
        Try
            Dim minTemp As Integer = CInt(minRange.x)
            Dim maxTemp As Integer = CInt(maxRange.x)
            Dim currTemp As Integer = CInt(minScreen.x)

            ' This keeps the range at least one unit wide when both corners round to the same
            ' integer.
            If maxTemp = minTemp Then
                maxTemp += 1
            End If

            ' The value is clamped into the range because ScrollBar.Value throws when it lies
            ' outside Minimum to Maximum.
            currTemp = Math.Max(minTemp, Math.Min(maxTemp, currTemp))

            Me.scrollHorizontal.Minimum = minTemp
            Me.scrollHorizontal.Maximum = maxTemp
            Me.scrollHorizontal.Value = currTemp
        Catch eh As System.Exception

        End Try

        Try
            Dim minTemp As Integer = CInt(minRange.y)
            Dim maxTemp As Integer = CInt(maxRange.y)
            ' The vertical position is inverted around the range centre. For example, a range of 0
            ' to 100 with minScreen.y 30 gives 50 - 30 + 0 = 20. CInt rounds halves to even.
            Dim currTemp As Integer = CInt((maxRange.y - minRange.y) / 2 - minScreen.y + minRange.y)

            If maxTemp = minTemp Then
                maxTemp += 1
            End If

            currTemp = Math.Max(minTemp, Math.Min(maxTemp, currTemp))

            Me.scrollVertical.Minimum = minTemp
            Me.scrollVertical.Maximum = maxTemp
            Me.scrollVertical.Value = currTemp
        Catch eh As System.Exception

        End Try

    End Sub

#End Region

#Region " Key Events "

    Public Event GLKeyDown As EventHandler(Of PreviewKeyDownEventArgs)
    Public Event GLKeyUp As EventHandler(Of KeyEventArgs)
    Public Event GLKeyPress As EventHandler(Of KeyPressEventArgs)

    ''' <summary>
    ''' Key down is forwarded from PreviewKeyDown instead, so GLKeyDown carries
    ''' PreviewKeyDownEventArgs.
    ''' </summary>
    Private Sub OpenGLControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _renderPanel.KeyDown, Me.KeyDown

    End Sub
    Private Sub OpenGLControl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _renderPanel.KeyUp, Me.KeyUp
        RaiseEvent GLKeyUp(Me, e)
    End Sub
    Private Sub OpenGLControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _renderPanel.KeyPress, Me.KeyPress
        RaiseEvent GLKeyPress(Me, e)
    End Sub
    Private Sub OpenGLControl_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _renderPanel.PreviewKeyDown, Me.PreviewKeyDown
        RaiseEvent GLKeyDown(Me, e)
    End Sub

#End Region

#Region " Class Render Panel "

    Private Class GLPanel
        Inherits Panel

        Public Delegate Sub PaintHandler(ByVal e As PaintEventArgs)

        Public Event GL_Paint As PaintHandler

        Public Sub New()
            ' GL draws the whole panel itself, so WinForms double buffering is off, the control is
            ' opaque, and the panel repaints on resize.
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, False)
            SetStyle(ControlStyles.Opaque, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)

        End Sub

        ''' <summary>
        ''' Sets the window class styles needed for an OpenGL device context on the panel.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                'CS_VREDRAW, CS_HREDRAW and CS_OWNDC
                cp.ClassStyle = cp.ClassStyle Or &H1 Or &H2 Or &H20

                Return cp
            End Get
        End Property

        ''' <summary>
        ''' Background erasing is suppressed so GDI does not paint over the GL frame.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            RaiseEvent GL_Paint(e)
        End Sub

        Private Sub Panel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
            ' A click gives the panel focus so it receives key events.
            Me.Focus()
        End Sub
    End Class

#End Region

#Region " Class FeedBackClass "

    Private Class FeedbackStore
        Implements IAudioBuffer

        Public Sub New()
            ReDim _BufferData(m_BufferSize)
            ' -1 marks a store whose feedback pass has not completed.
            _BufferCount = -1
            _BufferPosition = 0
        End Sub

        ''' <summary>
        ''' BufferSize is the count passed to GLFeedbackBuffer; the array itself has one more
        ''' element because ReDim takes an upper bound.
        ''' </summary>
        Private Const m_BufferSize As Integer = 6000000 '// specify a great size, you'll be Lucky if you ever get close to filling this lot.
        Private _BufferData() As Single '// data storage
        Private _BufferCount As Integer '// Useful for indicating an erroneus Sub
        Private _BufferPosition As Integer

        ''' <summary>
        ''' The maximum size of the buffer
        ''' </summary>
        Public ReadOnly Property BufferSize() As Integer
            Get
                Return m_BufferSize
            End Get
        End Property

        Private ReadOnly Property IAudioBuffer_BufferCount As Integer Implements IAudioBuffer.BufferCount
            Get
                Return Me._BufferCount
            End Get
        End Property

        ''' <summary>
        ''' The number of items in the buffer
        ''' </summary>
        Public Property BufferCount() As Integer
            Get
                Return _BufferCount
            End Get
            Set(ByVal value As Integer)
                _BufferCount = value
            End Set
        End Property

        ''' <summary>
        ''' The allocated buffer array
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Buffer() As Single() Implements IAudioBuffer.Buffer
            Get
                Return _BufferData
            End Get
        End Property

        ''' <summary>
        ''' The current position to be at within the buffer
        ''' </summary>
        Public Property BufferPosition() As Integer Implements IAudioBuffer.BufferPosition
            Get
                Return _BufferPosition
            End Get
            Set(ByVal value As Integer)
                _BufferPosition = value
            End Set
        End Property

    End Class

#End Region

#Region " Delegates "

    Public Delegate Sub InitialiseHandler()
    Public Delegate Sub RenderHandler()
    Public Delegate Sub ResizeHandler(ByVal width As Integer, ByVal height As Integer)
    Public Delegate Sub ScrollBarHandler(ByVal deltaX As Integer, ByVal deltaY As Integer)

#End Region

End Class
End Namespace
