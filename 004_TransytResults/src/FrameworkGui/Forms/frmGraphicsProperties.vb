Imports InteractionEvents
Imports App.Textures
Imports OpenGL

Namespace FrameworkGui.Forms
Friend Class frmGraphicsProperties

    Dim tmrLevel As Timer

    Dim t As IImageItem
    Dim t2 As IImageItem

    Dim info As New Dictionary(Of String, String)

    Dim tickCount As Integer = 0

    Public Sub New()

        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, components)

    End Sub

    Private Sub frmGraphicsProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Unhooking stops the timer's Refresh calls and the GL callbacks once the form starts
        ' closing.
        RemoveHandler tmrLevel.Tick, AddressOf timer_Tick
        tmrLevel.Stop()
        tmrLevel.Dispose()

        RemoveHandler oglLogo.GLInitialiseEvent, AddressOf SetupGlState
        RemoveHandler oglLogo.GLResizeEvent, AddressOf oglLogo_GLResize
        RemoveHandler oglLogo.GLRenderSceneEvent, AddressOf oglLogo_GLRenderScene

    End Sub

    Private Sub frmGraphicsProperties_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        tmrLevel = New Timer()

        AddHandler tmrLevel.Tick, AddressOf timer_Tick

        AddHandler oglLogo.GLInitialiseEvent, AddressOf SetupGlState
        AddHandler oglLogo.GLResizeEvent, AddressOf oglLogo_GLResize
        AddHandler oglLogo.GLRenderSceneEvent, AddressOf oglLogo_GLRenderScene

        tmrLevel.Interval = 10
        tmrLevel.Start()

        ' The designer leaves this False. The handlers are attached above first, so any initialise
        ' or render event raised from here on reaches this form.
        oglLogo.AllowContextCreation = True
        oglLogo.ResetPerspective()

        t = oglLogo.TextureManager.LoadTexture("elvitro", FrameworkGui.Resources.elvitro_rgb)
        t2 = oglLogo.TextureManager.LoadTexture("elvitro", FrameworkGui.Resources.elvitro_rgb)

        ' This runs after context creation is allowed, because GetDiagnostics reads glGetString,
        ' which answers from the current OpenGL context.
        info = GetDiagnostics()

        lstOGLInfo.Clear()
        lstOGLInfo.Columns.Clear()

        lstOGLInfo.Columns.Add(Localisation.Translator.Translate("Name"), 150)
        lstOGLInfo.Columns.Add(Localisation.Translator.Translate("Value"), 300)

        For Each s In info.Keys

            Dim itm As New ListViewItem(s)
            Dim subitem As New ListViewItem.ListViewSubItem(itm, info.Item(s))
            itm.SubItems.Add(subitem)
            lstOGLInfo.Items.Add(itm)

        Next s

    End Sub
    Private Function GetDiagnostics() As Dictionary(Of String, String)

        Dim dictionary As New Dictionary(Of String, String)
        Dim srchComp As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
        Dim srchOs As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")

        Dim osResults As System.Management.ManagementObjectCollection = srchOs.Get
        For Each os As System.Management.ManagementObject In osResults

            ' The WMI Name property joins caption, Windows folder and boot partition with "|".
            ' Only the first part, the caption, is kept.
            Dim caption() As String = Split(os("name").ToString, "|")

            ' These keys are fixed, so a second object returned by the query would throw on Add.
            dictionary.Add(Localisation.Translator.Translate("Operating System:"), caption(0))

            dictionary.Add(Localisation.Translator.Translate("Operating System Version:"), os("version").ToString)

        Next os
        osResults.Dispose()
        srchOs.Dispose()

        dictionary.Add(Localisation.Translator.Translate("Operating System Service Pack:"), Environment.OSVersion.ServicePack.ToString)
        ' Spacer rows need distinct keys because Dictionary.Add throws on a repeated key. That is
        ' why this row uses two spaces and the later one uses one.
        dictionary.Add("  ", "")

        Dim compResults As System.Management.ManagementObjectCollection = srchComp.Get
        For Each comp As System.Management.ManagementObject In compResults

            dictionary.Add(Localisation.Translator.Translate("Computer Manufacturer:"), comp("manufacturer").ToString)
            dictionary.Add(Localisation.Translator.Translate("Computer Model:"), comp("model").ToString)
            dictionary.Add(Localisation.Translator.Translate("System Type:"), comp("systemtype").ToString)

            'Converted to Mb - Gb
            Dim totalMb As Double = CInt(CDbl(comp("totalphysicalmemory").ToString) / 1024)
            ' Bytes / 1024 gives KB, then / 1000 gives roughly Mb, each step rounded by CInt. For
            ' example, 8,589,934,592 bytes → 8,388,608 → 8,389, which is shown as 8.389 Gb.
            totalMb = CInt(totalMb / 1000)
            Dim totalMbTxt = String.Format(Localisation.Translator.Translate("{0} Mb"), totalMb)
            ' Values of 100 or less stay in Mb. Anything larger is shown in Gb by dividing by
            ' 1000.
            If totalMb > 100 Then
                totalMbTxt = String.Format(Localisation.Translator.Translate("{0} Gb"), totalMb / 1000)
            End If

            dictionary.Add(Localisation.Translator.Translate("Total Physical Memory:"), totalMbTxt)

        Next comp
        compResults.Dispose()
        srchComp.Dispose()

        ' Second spacer row. Its key is a single space so it does not collide with the earlier
        ' one.
        dictionary.Add(" ", "")
        dictionary.Add(Localisation.Translator.Translate("Graphics Card Manufacturer:"), GL.glGetString(GL.GL_VENDOR))
        dictionary.Add(Localisation.Translator.Translate("Graphics Card Renderer:"), GL.glGetString(GL.GL_RENDERER))
        dictionary.Add(Localisation.Translator.Translate("OpenGL Version:"), GL.glGetString(GL.GL_VERSION))
        dictionary.Add(Localisation.Translator.Translate("OpenGL Color Depth:"), CStr(oglLogo.DepthBits))

        Return dictionary

    End Function

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs)

        oglLogo.Refresh()
        tickCount += 1
        ' The counter wraps at 10000 ticks, which is 50 radians for the fade. The fade then
        ' restarts from sin(0) = 0, where the logo is invisible.
        If tickCount > 9999 Then
            tickCount = 0
        End If

    End Sub

    Private Sub oglLogo_GLRenderScene()

        ' The white clear set here each frame replaces the black one from SetupGlState.
        GL.glClearColor(1, 1, 1, 1)

        GL.glClear(GL.GL_COLOR_BUFFER_BIT Or GL.GL_DEPTH_BUFFER_BIT)

        GL.glLoadIdentity()

        GL.glEnable(GL.GL_BLEND)
        ' The blend factors are inverted: the source is weighted by 1 - alpha and the buffer by
        ' alpha. With alpha = 1 - |pct|, the logo shows at full strength when |pct| = 1 and
        ' vanishes into the white clear colour when pct = 0.
        GL.glBlendFunc(GL.GL_ONE_MINUS_SRC_ALPHA, GL.GL_SRC_ALPHA)

        ' pct runs from -1 to 1 with a period of 2π × 200 ≈ 1257 ticks. At the nominal 10 ms
        ' interval that is about 12.6 s per cycle.
        Dim pct = Math.Sin(tickCount / 200)

        GL.glEnable(GL.GL_TEXTURE_2D)

        ' Each half of the sine wave binds its own texture handle. The alpha is set from the
        ' magnitude of pct, so both halves fade the same way.
        If pct > 0 Then
            GL.glColor4d(1, 1, 1, 1 - pct)
            GL.glBindTexture(GL.GL_TEXTURE_2D, t.Id)
        Else
            GL.glColor4d(1, 1, 1, 1 + pct)
            GL.glBindTexture(GL.GL_TEXTURE_2D, t2.Id)
        End If
        ' The quad is moved three units into the screen and stretched to 2.6 by 0.6 units,
        ' matching the wide logo strip.
        GL.glTranslated(0, 0, -3)
        GL.glScaled(1.3, 0.3, 1)
        GL.glBegin(GL.GL_QUADS)
        '// Front Face
        GL.glTexCoord2d(0.0, 0.0) : GL.glVertex3f(-1.0, -1.0, 1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glTexCoord2d(0.0, 1.0) : GL.glVertex3f(-1.0, 1.0, 1.0)
        '// Top Left Of The Texture and Quad
        GL.glTexCoord2d(1.0, 1.0) : GL.glVertex3f(1.0, 1.0, 1.0)
        '// Top Right Of The Texture and Quad
        GL.glTexCoord2d(1.0, 0.0) : GL.glVertex3f(1.0, -1.0, 1.0)
        '// Bottom Right Of The Texture and Quad

        GL.glEnd()

        GL.glDisable(GL.GL_TEXTURE_2D)

    End Sub

    Private Sub oglLogo_GLRenderCube()

        GL.glClear(GL.GL_COLOR_BUFFER_BIT Or GL.GL_DEPTH_BUFFER_BIT)
        GL.glLoadIdentity()

        '---------------------------------------------------------------------- Top cube
        GL.glColor3f(0.5, 0.5, 1.0)
        GL.glEnable(GL.GL_TEXTURE_2D)

        '// Move Into The Screen 5 Units
        GL.glTranslated(0.0, 0.0, -5.0)
        GL.glScaled(1, 0.8, 1)
        '// Rotate The Cube On its Y Axis
        GL.glRotated(tickCount, 0.0, 1.0, 0.0)
        '// Front Face
        GL.glBegin(GL.GL_QUADS)
        GL.glTexCoord2d(0.0, 0.0) : GL.glVertex3f(-1.0, -1.0, 1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glTexCoord2d(0.0, 1.0) : GL.glVertex3f(-1.0, 1.0, 1.0)
        '// Top Left Of The Texture and Quad
        GL.glTexCoord2d(1.0, 1.0) : GL.glVertex3f(1.0, 1.0, 1.0)
        '// Top Right Of The Texture and Quad
        GL.glTexCoord2d(1.0, 0.0) : GL.glVertex3f(1.0, -1.0, 1.0)
        '// Bottom Right Of The Texture and Quad
        '// Back Face
        GL.glTexCoord2d(1.0, 0.0) : GL.glVertex3f(-1.0, -1.0, -1.0)
        '// Bottom Right Of The Texture and Quad
        GL.glTexCoord2d(1.0, 1.0) : GL.glVertex3f(-1.0, 1.0, -1.0)
        '// Top Right Of The Texture and Quad
        GL.glTexCoord2d(0.0, 1.0) : GL.glVertex3f(1.0, 1.0, -1.0)
        '// Top Left Of The Texture and Quad
        GL.glTexCoord2d(0.0, 0.0) : GL.glVertex3f(1.0, -1.0, -1.0)
        '// Bottom Left Of The Texture and Quad
        '// Top Face
        GL.glVertex3f(-1.0, 1.0, -1.0)
        '// Top Left Of The Texture and Quad
        GL.glVertex3f(-1.0, 1.0, 1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glVertex3f(1.0, 1.0, 1.0)
        '// Bottom Right Of The Texture and Quad
        GL.glVertex3f(1.0, 1.0, -1.0)
        '// Top Right Of The Texture and Quad
        '// Bottom Face
        GL.glVertex3f(-1.0, -1.0, -1.0)
        '// Top Right Of The Texture and Quad
        GL.glVertex3f(-1.0, -1.0, 1.0)
        '// Top Left Of The Texture and Quad
        GL.glVertex3f(1.0, -1.0, 1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glVertex3f(1.0, -1.0, -1.0)
        '// Bottom Right Of The Texture and Quad
        '// Right face
        GL.glTexCoord2d(0.0, 0.0) : GL.glVertex3f(-1.0, -1.0, -1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glTexCoord2d(1.0, 0.0) : GL.glVertex3f(-1.0, -1.0, 1.0)
        '// Bottom Right Of The Texture and Quad
        GL.glTexCoord2d(1.0, 1.0) : GL.glVertex3f(-1.0, 1.0, 1.0)
        '// Top Right Of The Texture and Quad
        GL.glTexCoord2d(0.0, 1.0) : GL.glVertex3f(-1.0, 1.0, -1.0)
        '// Top Left Of The Texture and Quad
        '// Left Face
        GL.glTexCoord2d(1.0, 0.0) : GL.glVertex3f(1.0, -1.0, -1.0)
        '// Bottom Right Of The Texture and Quad
        GL.glTexCoord2d(0.0, 0.0) : GL.glVertex3f(1.0, -1.0, 1.0)
        '// Bottom Left Of The Texture and Quad
        GL.glTexCoord2d(0.0, 1.0) : GL.glVertex3f(1.0, 1.0, 1.0)
        '// Top Left Of The Texture and Quad
        GL.glTexCoord2d(1.0, 1.0) : GL.glVertex3f(1.0, 1.0, -1.0)
        '// Top Right Of The Texture and Quad

        GL.glEnd()

        GL.glDisable(GL.GL_TEXTURE_2D)

    End Sub

    Private Sub oglLogo_GLResize(ByVal width As Integer, ByVal height As Integer)

    End Sub

    Public Sub SetupGlState()

        GL.glShadeModel(GL.GL_SMOOTH)                   '// Enable Smooth Shading
        GL.glClearColor(0.0, 0.0, 0.0, 0.5)            '// Black Background

        GL.glClearDepth(100.0)                          '// Depth Buffer Setup
        GL.glEnable(GL.GL_DEPTH_TEST)                   '// Enables Depth Testing
        GL.glDepthFunc(GL.GL_LEQUAL)                    '// The Type Of Depth Testing To Do
        GL.glHint(GL.GL_PERSPECTIVE_CORRECTION_HINT, GL.GL_NICEST) '// Realy Nice perspective calculations

    End Sub

    Private Sub cmdGraphicsProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click

        Dim text As String = Localisation.Translator.Translate("Diagnostic Information") & vbNewLine

        text &= vbNewLine
        text &= String.Format(Localisation.Translator.Translate("Date: {0}"), DateTime.Now.ToString) & vbNewLine
        text &= vbNewLine

        ' The copy text lists the same pairs as the list view, in the same order, separated by a
        ' tab.
        For Each s In info.Keys

            text &= s & vbTab & info.Item(s) & vbNewLine

        Next s

        ' The text always contains at least the heading and date, so SetText never receives an
        ' empty string.
        Clipboard.Clear()
        Clipboard.SetText(text)

    End Sub

End Class
End Namespace
