' Connects an OpenGLControl to the diagram data: its handlers set up GL state, draw each frame and
' pass mouse, drag and key input on to the interaction objects that _netconData supplies. Each
' frame clears to the background colour and applies the camera. It then runs the world
' interactions' Activate pass, sets up lighting, and runs their Deactivate pass. After that it
' draws 2D overlays: an optional print frame, the key built from KeyItem objects, edition
' watermarks and, outside print mode, the special interactions. The three fonts are stored in
' AppState, so every ViewGL shares them and only the first constructor builds them.
Imports FrameworkNetcon.Netcon.ViewDataNS
Imports Framework.DataModel.Types
Imports System.Linq

Imports App.Common
Imports App.Utilities
Imports App.Modes
Imports DiagramRendering
Imports Flythrough
Imports InteractionEvents

Imports System.Drawing.Drawing2D
Imports OpenGL

Imports System.Windows.Forms
Imports Framework.GenericClasses.Geometry


Namespace FrameworkNetcon.Netcon.ViewDataNS
Public Class ViewGL

    ''' <summary>
    ''' The only RaiseEvent in this class passes hard as False.
    ''' </summary>
    Public Delegate Sub OpenGLInitialisedHandler(ByVal hard As Boolean, ByVal sender As Object)

    Public Event OpenGLInitialised As OpenGLInitialisedHandler


    ''' <summary>
    ''' Reads and writes AppState, so assigning it replaces the font for every view, not only this
    ''' one; the same holds for _fontBold and _fontKey.
    ''' </summary>
    Private Property _fontNormal() As OpenGLFont.FontGeneric
        Get
            Return AppState.FontNormal
        End Get
        Set(value As OpenGLFont.FontGeneric)
            AppState.FontNormal = value
        End Set
    End Property

    Private Property _fontBold() As OpenGLFont.FontGeneric
        Get
            Return AppState.FontBold
        End Get
        Set(value As OpenGLFont.FontGeneric)
            AppState.FontBold = value
        End Set
    End Property

    Private Property _fontKey() As OpenGLFont.FontGeneric
        Get
            Return AppState.FontKey
        End Get
        Set(value As OpenGLFont.FontGeneric)
            AppState.FontKey = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the camera, options, render lists and key items; every handler dereferences it, so
    ''' it must stay set until Dispose.
    ''' </summary>
    Private _netconData As NetconDataBase = Nothing
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whatever control this holds; assigning
    ''' Nothing, as Dispose does, unhooks all of them.
    ''' </summary>
    Private WithEvents _openGLSurface As OpenGLControl = Nothing

    Public ReadOnly Property OpenGLSurface As OpenGLControl
        Get
            Return _openGLSurface
        End Get
    End Property

    Public ReadOnly Property FontNormal As OpenGLFont.FontGeneric
        Get
            Return _fontNormal
        End Get
    End Property

    Public ReadOnly Property FontBold As OpenGLFont.FontGeneric
        Get
            Return _fontBold
        End Get
    End Property

    Public ReadOnly Property FontKey As OpenGLFont.FontGeneric
        Get
            Return _fontKey
        End Get
    End Property


    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal oglSurfaceIn As OpenGLControl)
        _netconData = netconDataIn
        _openGLSurface = oglSurfaceIn

        ' Enable drag drop
        _openGLSurface.AllowDrop = True


        Dim stp As New Stopwatch
        stp.Start()

        ' Font for normal purposes
        If _fontNormal Is Nothing Then
            ' The glyph source is 240-point Arial (12 × 20). ReBuildFont runs only when the shared
            ' font is first created; later views reuse it as is.
            _fontNormal = AppState.FontManager.NewFont(New Font("Arial", 12 * 20.0F, FontStyle.Regular))
            _fontNormal.ReBuildFont()
        End If

        ' Font for normal purposes
        If _fontBold Is Nothing Then
            _fontBold = AppState.FontManager.NewFont(New Font("Arial", 12 * 20.0F, FontStyle.Bold))
            _fontBold.ReBuildFont()
        End If

        ' Built with the same settings as the normal font but as a separate object, so the
        ' mouse-down quality drop, which touches only normal and bold, leaves the key text
        ' unchanged.
        If _fontKey Is Nothing Then
            _fontKey = AppState.FontManager.NewFont(New Font("Arial", 12 * 20.0F, FontStyle.Regular))
            _fontKey.ReBuildFont()
        End If
        stp.Stop()

    End Sub

    ''' <summary>
    ''' Only clears references; the handlers unhook with _openGLSurface, but RefreshSurface and the
    ''' drawing methods would then dereference Nothing, so nothing else should be called afterwards.
    ''' </summary>
    Public Sub Dispose()
        _openGLSurface = Nothing
        _netconData = Nothing
    End Sub

    ''' <summary>
    ''' The default True goes through the control's Refresh; False calls its Render instead.
    ''' </summary>
    Public Sub RefreshSurface(Optional ByVal noCache As Boolean = True)
        If noCache Then
            OpenGLSurface.Refresh()
        Else
            OpenGLSurface.Render()
        End If
    End Sub

    ''' <summary>
    ''' Sets up the viewport and projection and draws one frame, so every item is laid out and its
    ''' pick shapes are in the octree (fitting the camera reads them). swapBuffers False leaves the
    ''' frame off screen.
    ''' </summary>
    Public Sub InitializeView(ByVal swapBuffers As Boolean)
        OpenGLSurface.ResetPerspective()
        OpenGLSurface.RenderFrame(swapBuffers)
    End Sub

    ''' <summary>
    ''' False drops the OpenGL context, so nothing is drawn; True creates it again.
    ''' </summary>
    Public Sub SetRenderingEnabled(ByVal enabled As Boolean)
        OpenGLSurface.AllowContextCreation = enabled
    End Sub


    ''' <summary>
    ''' Tiles the view with a fixed label and renderText, both drawn with the key font at scale 15.
    ''' For a 450 × 250 control, columns start at 0, 200 and 400 and rows at 0, 100 and 200. Each
    ''' cell prints the fixed label at (i, j) and renderText at (i + 100, j + 50), so the two texts
    ''' alternate diagonally.
    ''' </summary>
    Private Sub DrawErrorText(ByVal renderText As String, ByVal renderColour As Colour)

        Dim openGLControlWidth As Integer = OpenGLSurface.Width
        Dim openGLControlHeight As Integer = OpenGLSurface.Height

        OpenGLSurface.BeginOrtho2D()

        Dim fontType As OpenGLFont.FontGeneric = FontKey

        Dim fontSize As Double = 15

        renderColour.ApplyGlColor()

        Dim blockWidth As Integer = 200
        Dim blockHeight As Integer = 100
        GL.GLPushMatrix()

        ' The column step is the literal 200, equal to blockWidth, which keeps the half-block
        ' offset below centred in each cell.
        For i As Integer = 0 To openGLControlWidth Step 200
            For j As Integer = 0 To openGLControlHeight Step blockHeight
                GL.GLPushMatrix()
                GL.GLTranslated(i * 1.0R, j * 1.0R, 0)
                GL.GLScaled(fontSize, fontSize, fontSize)
                fontType.Print("Fabrikam", 0, 0, True)
                GL.GLPopMatrix()
            Next

            For j As Integer = 0 To openGLControlHeight Step blockHeight
                GL.GLPushMatrix()
                GL.GLTranslated(i + blockWidth / 2 * 1.0R, j + blockHeight / 2 * 1.0R, 0)
                GL.GLScaled(fontSize, fontSize, fontSize)
                fontType.Print(renderText, 0, 0, True)
                GL.GLPopMatrix()
            Next
        Next

        GL.GLPopMatrix()
        OpenGLSurface.EndOrtho2D()

    End Sub

    ''' <summary>
    ''' Shades everything outside a page rectangle scaled to the view. Example: an 800 × 600 control
    ''' with a 210 × 297 portrait size gives a ratio of 600 / 297 ≈ 2.02. The scaled page is then
    ''' 424.2 × 600 and the margin is 202, so decalLeft ≈ 187.9 and decalTop = 0. The inner
    ''' rectangle is then 222.2 × 398, starting at (288.9, 101).
    ''' </summary>
    Private Sub DrawPrint()
        Dim a4size = AppState.PrintSize
        Dim decalLeft As Double

        Dim openGLControlWidth As Integer = OpenGLSurface.Width
        Dim openGLControlHeight As Integer = OpenGLSurface.Height


        Dim windowWidth As Double = openGLControlWidth
        Dim windowHeight As Double = openGLControlHeight

        Dim pageWidth As Double = a4size.Width
        Dim pageHeight As Double = a4size.Height

        If AppState.PrintLandscape Then
            pageWidth = a4size.Height
            pageHeight = a4size.Width
        End If

        Dim windowPageRatio As Double
        ' The page is fitted by height only, so the scaled page always spans the full control
        ' height and its width follows from the page's aspect.
        windowPageRatio = windowHeight / pageHeight

        Dim decalMM As Double = 100


        pageWidth = pageWidth * windowPageRatio
        pageHeight = pageHeight * windowPageRatio
        decalMM = decalMM * windowPageRatio

        decalLeft = (windowWidth - pageWidth) / 2

        Dim decalTop As Double = (windowHeight - pageHeight) / 2

        ' From here pageWidth and pageHeight describe the inner rectangle, inset by decalMM / 2 on
        ' each side; the outer outline below adds decalMM back to trace the full scaled page.
        pageWidth -= decalMM
        pageHeight -= decalMM

        OpenGLSurface.BeginOrtho2D()


        GL.GLColor4d(0.8, 0.8, 0.8, 0.6)

        ' Four quads each join one inner edge (grey, alpha 0.6) to the matching control edge
        ' (white, alpha 0.9), so smooth shading fades the frame outward.
        GL.GLBegin(GL.gl_QUADS)

        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2)
        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2 + pageHeight)

        GL.GLColor4d(1.0, 1.0, 1.0, 0.9)

        GL.GLVertex2d(0, openGLControlHeight)
        GL.GLVertex2d(0, 0)

        GL.GLColor4d(0.8, 0.8, 0.8, 0.6)

        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2 + pageHeight)
        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2 + pageHeight)

        GL.GLColor4d(1.0, 1.0, 1.0, 0.9)

        GL.GLVertex2d(openGLControlWidth, openGLControlHeight)
        GL.GLVertex2d(0, openGLControlHeight)

        GL.GLColor4d(0.8, 0.8, 0.8, 0.6)

        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2 + pageHeight)
        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2)

        GL.GLColor4d(1.0, 1.0, 1.0, 0.9)

        GL.GLVertex2d(openGLControlWidth, 0)
        GL.GLVertex2d(openGLControlWidth, openGLControlHeight)

        GL.GLColor4d(0.8, 0.8, 0.8, 0.6)


        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2)
        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2)

        GL.GLColor4d(1.0, 1.0, 1.0, 0.9)

        GL.GLVertex2d(0, 0)
        GL.GLVertex2d(openGLControlWidth, 0)

        GL.GLEnd()


        GL.GLColor4d(1.0, 0.0, 0.0, 1.0)
        GL.GLLineWidth(2)

        ' A 2-pixel red outline marks the inner rectangle.
        GL.GLBegin(GL.gl_LINE_LOOP)

        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2)
        GL.GLVertex2d(decalLeft + decalMM / 2, decalTop + decalMM / 2 + pageHeight)

        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2 + pageHeight)

        GL.GLVertex2d(decalLeft + decalMM / 2 + pageWidth, decalTop + decalMM / 2)

        GL.GLEnd()

        GL.GLColor4d(0.0, 0.0, 0.0, 0.5)
        GL.GLLineWidth(1)

        ' A thin, half-transparent black outline marks the full scaled page.
        GL.GLBegin(GL.gl_LINE_LOOP)

        GL.GLVertex2d(decalLeft, decalTop)
        GL.GLVertex2d(decalLeft, decalTop + pageHeight + decalMM)

        GL.GLVertex2d(decalLeft + pageWidth + decalMM, decalTop + pageHeight + decalMM)

        GL.GLVertex2d(decalLeft + pageWidth + decalMM, decalTop)
        GL.GLEnd()

        OpenGLSurface.EndOrtho2D()
    End Sub


    ''' <summary>
    ''' Draws the key in two stacks. Bottom items are stacked upward from 5 pixels, each taking
    ''' FontSize × 1.25. Example: two 13-point items give steps of 16.25 and a yPosition of 37.5.
    ''' The first is drawn at 29.375 and the second at 13.125, ending back at 5. Top items are
    ''' listed downward from the top edge, one FontSize per line.
    ''' </summary>
    Private Sub DrawGLSurface(ByVal myGeometricObject As List(Of KeyItem))

        If myGeometricObject.Count = 0 Then
            Exit Sub
        End If

        Dim yPosition As Double = 5
        Dim xPosition As Double = 5

        Dim fontType As OpenGLFont.FontGeneric = FontKey

        ' Both lists are lazy LINQ queries; listBottomScreen is enumerated twice and filters again
        ' each time.
        Dim listTopOfScreen = myGeometricObject.Where(Function(item) item.TopOfScreen = True)
        Dim listBottomScreen As IEnumerable(Of KeyItem) = myGeometricObject.Where(Function(item) item.TopOfScreen = False)

        For Each item As KeyItem In listBottomScreen
            yPosition += (item.FontSize + item.FontSize / 4)
        Next

        OpenGLSurface.BeginOrtho2D()

        GL.GLPushMatrix()

        Dim textPosition As New Vector3D(0, 0, 0)

        GL.GLTranslated(textPosition.x, textPosition.y + yPosition, 0)

        For Each item As KeyItem In listBottomScreen
            ' Half a step down before drawing and half after centres each line on its slot, which
            ' keeps the ±5 swatch below vertically centred on the text.
            GL.GLTranslated(0, -(item.FontSize + item.FontSize / 4) / 2, 0)

            ' The swatch spans x 5 to 25; the eight leading spaces added by KeyItem's
            ' three-argument constructor push the text past it.
            If item.DrawThematicKeyBox Then
                GL.GLPushMatrix()
                item.BoxColour.ApplyGlColorWithAlpha(0.5)
                GL.GLBegin(GL.gl_QUADS)
                GL.GLVertex3d(5, -5, 0)
                GL.GLVertex3d(25, -5, 0)
                GL.GLVertex3d(25, 5, 0)
                GL.GLVertex3d(5, 5, 0)
                GL.GLEnd()

                GL.GLColor4f(0.0F, 0.0F, 0.0F, 0.5F)
                GL.GLBegin(GL.gl_LINE_LOOP)
                GL.GLVertex3d(5, -5, 0)
                GL.GLVertex3d(5, 5, 0)
                GL.GLVertex3d(25, 5, 0)
                GL.GLVertex3d(25, -5, 0)
                GL.GLEnd()
                GL.GLPopMatrix()
            End If

            GL.GLPushMatrix()
            GL.GLTranslated(xPosition, 0, 0)
            ' Items without their own colour fall back to the viewer foreground colour.
            If item.ForeColour IsNot Nothing Then
                item.ForeColour.ApplyGlColor()
            Else
                _netconData.GraphicsOptions.ViewerSettings.ForegroundColour.Value.ApplyGlColor()
            End If

            GL.GLScaled(item.FontSize, item.FontSize, item.FontSize)
            fontType.Print(item.Text, -1, 0, True)
            GL.GLPopMatrix()
            GL.GLTranslated(0, -(item.FontSize + item.FontSize / 4) / 2, 0)
        Next

        ' After the bottom loop the net offset is 5, so adding viewHeight starts the top list at
        ' viewHeight + 5, and each item first steps down by its FontSize.
        Dim viewHeight = _netconData.OpenGLView.OpenGLSurface.GLHeight
        textPosition = New Vector3D(0, viewHeight, 0)
        GL.GLTranslated(textPosition.x, textPosition.y, 0)

        For Each item As KeyItem In listTopOfScreen
            GL.GLPushMatrix()
            GL.GLTranslated(xPosition, 0, 0)
            GL.GLTranslated(0, -item.FontSize, 0)

            If item.ForeColour IsNot Nothing Then
                item.ForeColour.ApplyGlColor()
            Else
                _netconData.GraphicsOptions.ViewerSettings.ForegroundColour.Value.ApplyGlColor()
            End If

            GL.GLScaled(item.FontSize, item.FontSize, item.FontSize)
            fontType.Print(item.Text, -1, 0, True)
            GL.GLPopMatrix()
            GL.GLTranslated(0, -item.FontSize, 0)
        Next

        GL.GLPopMatrix()

        OpenGLSurface.EndOrtho2D()
    End Sub

    ''' <summary>
    ''' Runs when the control creates its GL context. OpenGLInitialised subscribers run with this
    ''' base state already set but before ResetPerspective.
    ''' </summary>
    Private Sub Glsurface_GLInitialise() Handles _openGLSurface.GLInitialiseEvent
        GL.GLShadeModel(GL.gl_SMOOTH)

        GL.GLClearColor(1, 1, 1, 0.5)


        ' Set Value With Which To Clear Off Buffer
        GL.GLClearDepth(100) ' Quand un objet est à moins de X il est dessiné

        ' Enable Test For Depth (Less or equal)
        GL.GLEnable(GL.gl_DEPTH_TEST)

        ' Set the Type Of Depth Test To Do
        GL.GLDepthFunc(GL.gl_LEQUAL)

        GL.GLHint(GL.gl_PERSPECTIVE_CORRECTION_HINT, GL.gl_NICEST)

        RaiseEvent OpenGLInitialised(False, Me)


        OpenGLSurface.ResetPerspective()
    End Sub

    ''' <summary>
    ''' Order matters: the world is drawn first, and the overlays are drawn afterwards with depth
    ''' testing off, so they always land on top of the diagram.
    ''' </summary>
    Private Sub GLSurface_RenderScene() Handles _openGLSurface.GLRenderSceneEvent
        Dim backColour As Colour = (_netconData.DiagramDataInternal.GraphicsOptionsFile.BackgroundColour.Value)

        GL.GLClearColor(backColour.RedOpenGL, backColour.GreenOpenGL, backColour.BlueOpenGL, 1)
        GL.GLClear(OpenGL.GL.gl_COLOR_BUFFER_BIT Or OpenGL.GL.gl_DEPTH_BUFFER_BIT)

        GL.GLLoadIdentity()

        _netconData.SetCameraView(_netconData.Camera.Is3D)

        _netconData.Camera.ApplyCamera()

        GL.GLEnable(GL.gl_CULL_FACE)
        GL.GLEnable(GL.gl_COLOR_MATERIAL)

        GL.GLDisable(GL.gl_LIGHTING)
        GL.GLDisable(GL.gl_DEPTH_TEST)

        GL.GLEnable(GL.gl_BLEND)
        GL.GLBlendFunc(GL.gl_SRC_ALPHA, GL.gl_ONE_MINUS_SRC_ALPHA)

        GL.GLEnable(GL.gl_LINE_SMOOTH)
        GL.GLLineWidth(_netconData.Camera.NormalLineWidth)

        ' First pass: lighting and depth testing are off and alpha blending is on.
        For Each drawable As InteractionBase In _netconData.GetRenderWorld
            drawable.Activate()
        Next

        GL.GLLineWidth(_netconData.Camera.NormalLineWidth)

        GL.GLEnable(GL.gl_DEPTH_TEST)
        GL.GLEnable(GL.gl_LIGHTING)
        GL.GLEnable(GL.gl_LIGHT0)

        Dim lightAmbient(3) As Single
        Dim lightDiffuse() As Single = {0.7F, 0.7F, 0.7F, 1.0F}
        Dim lightSpecular(3) As Single
        ' w = 0 makes LIGHT0 directional, shining along the negated LookAt vector. The ambient and
        ' specular arrays are zero-filled, so only the 0.7 diffuse term lights surfaces.
        Dim lightPosition() As Single = {-CSng(_netconData.Camera.LookAt.x), -CSng(_netconData.Camera.LookAt.y), -CSng(_netconData.Camera.LookAt.z), 0.0F} ' directional light (0 = w)

        GL.GLLightfv(GL.gl_LIGHT0, GL.gl_AMBIENT, lightAmbient)
        GL.GLLightfv(GL.gl_LIGHT0, GL.gl_DIFFUSE, lightDiffuse)
        GL.GLLightfv(GL.gl_LIGHT0, GL.gl_SPECULAR, lightSpecular)
        GL.GLLightfv(GL.gl_LIGHT0, GL.gl_POSITION, lightPosition)
        GL.GLLightf(GL.gl_LIGHT0, GL.gl_CONSTANT_ATTENUATION, 0.0F)
        GL.GLLightf(GL.gl_LIGHT0, GL.gl_LINEAR_ATTENUATION, 0.0F)
        GL.GLLightf(GL.gl_LIGHT0, GL.gl_QUADRATIC_ATTENUATION, 0.0F)

        ' Second pass, with depth testing and LIGHT0 enabled.
        For Each drawable As InteractionBase In _netconData.GetRenderWorld
            drawable.Deactivate()
        Next

        ' Restores flat, blended 2D state for the overlays that follow.
        GL.GLEnable(GL.gl_BLEND)
        GL.GLDisable(GL.gl_DEPTH_TEST)
        GL.GLDisable(GL.gl_LIGHTING)
        GL.GLDisable(GL.gl_LIGHT0)

        GL.GLEnable(GL.gl_COLOR_MATERIAL)

        ' The page frame appears only on screen with ShowPrintZone set. The edition watermarks
        ' below are drawn in print mode too.
        If Not _openGLSurface.PrintMode Then
            If _netconData.GraphicsOptions.ShowPrintZone Then
                DrawPrint()
            End If
        End If

        ' The key is drawn in print mode as well as on screen.
        DrawGLSurface(_netconData.BuildKeyItems)

        ' Dessine les textes de l'app
        ' non / enterprise / démo
        If AppHost.ElvitroApplication.Demo Then
            DrawErrorText(Localisation.Translator.Translate("EVALUATION VERSION"), New Colour(1, 0, 0, 0.3, Colour.ColourSpace.OpenGl))
        End If
        If AppHost.ElvitroApplication.Student Then
            DrawErrorText(Localisation.Translator.Translate("STUDENT EDITION"), New Colour(1, 0, 0, 0.15, Colour.ColourSpace.OpenGl))
        End If

        ' Interactive overlays are left out of printed output.
        If Not _openGLSurface.PrintMode Then
            For Each drawable As InteractionBase In _netconData.GetRenderSpecial
                drawable.Activate()
            Next
        End If

        ' regeneration du cache des caracteres pour le cadre d inactivite de l app
        _fontNormal.InitRequiredCharacters()
        _fontBold.InitRequiredCharacters()
        _fontKey.InitRequiredCharacters()

    End Sub

    ''' <summary>
    ''' With QualityRequested set, the normal and bold fonts drop to low quality during a drag. The key
    ''' font keeps full quality.
    ''' </summary>
    Private Sub GlsurfaceGLMouseDown(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseDown

        ' Recalculate runs after QualityReduced is set, so the world is rebuilt at reduced quality
        ' before interactions get OnDragStart.
        If _netconData.GraphicsOptions.QualityRequested Then

            _netconData.GraphicsOptions.QualityReduced = True
            FontNormal.LowQuality = True
            FontBold.LowQuality = True
            _netconData.ViewWorld.World.Recalculate()
        End If

        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDragStart(e.OldMouseData, e.MouseData)
        Next
    End Sub

    Private Sub GlsurfaceGLMouseUp(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseUp

        ' This is cleared on every mouse up, even when QualityRequested was off at mouse down.
        _netconData.GraphicsOptions.QualityReduced = False

        ' Here Recalculate runs after QualityReduced is cleared, so the world is rebuilt at full
        ' quality before OnDrop reaches the interactions.
        If _netconData.GraphicsOptions.QualityRequested Then
            _netconData.ViewWorld.World.Recalculate()
            FontNormal.LowQuality = False
            FontBold.LowQuality = False
        End If

        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDrop(e.OldMouseData, e.MouseData)
        Next
    End Sub

    ''' <summary>
    ''' A click is passed on to each special interaction as OnDragLeave.
    ''' </summary>
    Private Sub GlsurfaceGLMouseClick(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseClick
        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDragLeave(e.OldMouseData, e.MouseData)
        Next
    End Sub

    ''' <summary>
    ''' A double click is passed on as OnDragEnd.
    ''' </summary>
    Private Sub GLSurface1GLMouseDoubleClick(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseDoubleClick

        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDragEnd(e.OldMouseData, e.MouseData)
        Next
    End Sub

    ''' <summary>
    ''' The wheel is passed on as OnDragOver.
    ''' </summary>
    Private Sub GlsurfaceGLMouseWheel(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseWheel
        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDragOver(e.OldMouseData, e.MouseData)
        Next
    End Sub

    Private Sub GLsurface_GLMouseMove(ByVal sender As Object, ByVal e As MouseMoveEventArgs) Handles _openGLSurface.GLMouseMove
        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnMove(e.OldMouseData, e.MouseData)
        Next
    End Sub

    ''' <summary>
    ''' Each special interaction receives the dropped data object along with the previous and
    ''' current mouse data.
    ''' </summary>
    Private Sub Glsurface_GLDragDrop(sender As Object, e As MouseDragEventArgs) Handles _openGLSurface.GLDragDrop
        For Each arc As InteractionBase In _netconData.GetRenderSpecial
            arc.OnDataDrop(e.DragArgs.Data, e.OldMouseData, e.MouseData)
        Next
    End Sub

    Private Sub Glsurface_GLDragEnter(sender As Object, e As MouseDragEventArgs) Handles _openGLSurface.GLDragEnter
        ' A drag is accepted only when its data holds a ButtonMode; other payloads leave Effect as
        ' it was.
        Dim test = e.DragArgs.Data.GetDataPresent(GetType(ButtonMode))
        If test Then
            e.DragArgs.Effect = DragDropEffects.All
        End If
    End Sub

    Public Sub OnGLKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _openGLSurface.GLKeyDown

        For Each drawable As InteractionBase In _netconData.GetRenderSpecial
            drawable.OnPreviewKeyDown(e)
        Next
    End Sub

    ''' <summary>
    ''' The key-up event is passed on to OnKeyDown of each special interaction.
    ''' </summary>
    Public Sub OnGLKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _openGLSurface.GLKeyUp
        For Each drawable As InteractionBase In _netconData.GetRenderSpecial
            drawable.OnKeyDown(e)
        Next

    End Sub

    ''' <summary>
    ''' Key presses are not passed on to any interaction.
    ''' </summary>
    Public Sub OnGLKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _openGLSurface.GLKeyPress

    End Sub

    ''' <summary>
    ''' Scrolling pans only non-perspective cameras, adding the scroll amounts to Position; a
    ''' perspective camera ignores the scroll bars.
    ''' </summary>
    Public Sub OnScrollBarChange(ByVal scrollHorizontal As Integer, ByVal scrollVertical As Integer) Handles _openGLSurface.ScrollBarChange
        If Not TypeOf _netconData.Camera Is PerspectiveCamera Then
            _netconData.Camera.Position = _netconData.Camera.Position + New Vector3D(scrollHorizontal * 1.0R, scrollVertical * 1.0R)
        End If
    End Sub

End Class

''' <summary>
''' One line of the key: its text and size, an optional colour swatch, an optional text colour
''' (Nothing means the viewer foreground), and whether it is listed from the top edge (default
''' False, bottom).
''' </summary>
Public Class KeyItem
    Private _text As String
    Private _fontSize As Double
    Private _boxColour As Colour
    Private _drawThematicKeyBox As Boolean

    Private _topOfScreen As Boolean = False
    Private _foreColour As Colour = Nothing

    Public Property TopOfScreen As Boolean
        Get
            Return _topOfScreen
        End Get
        Set(value As Boolean)
            _topOfScreen = value
        End Set
    End Property

    Public Property ForeColour As Colour
        Get
            Return _foreColour
        End Get
        Set(value As Colour)
            _foreColour = value
        End Set
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return (_text)
        End Get
    End Property

    Public ReadOnly Property FontSize() As Double
        Get
            Return (_fontSize)
        End Get
    End Property

    Sub New(ByVal textIn As String)
        _text = textIn
        ' Size in points, passed straight to GLScaled when drawn.
        _fontSize = 13 ' Point
    End Sub

    Sub New(ByVal textIn As String, ByVal fontSizeIn As Double)
        _text = textIn
        _fontSize = fontSizeIn
    End Sub

    Sub New(ByVal textIn As String, ByVal fontSizeIn As Double, ByVal boxColourIn As Colour)
        ' Eight spaces make room for the swatch that DrawGLSurface draws at x 5 to 25.
        Me.New("        " & textIn, fontSizeIn)
        _boxColour = boxColourIn
        _drawThematicKeyBox = True
    End Sub

    Public ReadOnly Property BoxColour() As Colour
        Get
            Return (_boxColour)
        End Get
    End Property

    Public ReadOnly Property DrawThematicKeyBox() As Boolean
        Get
            Return (_drawThematicKeyBox)
        End Get
    End Property

End Class

End Namespace
