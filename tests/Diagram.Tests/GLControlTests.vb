' Tests that an OpenGL control hosted on a shown form raises its render event, draws, and in
' feedback mode returns a buffer of feedback tokens and vertex values. FeedbackOf wraps the
' drawing setup for reuse: it builds a 200 by 200 form, runs the given drawing between
' BeginOrtho2D and EndOrtho2D inside the render event, renders one feedback frame and returns the
' buffer. Each test enables context creation only after the form is shown and events are pumped,
' and switches feedback mode on just around the frame it reads.
Imports System.Windows.Forms
Imports InteractionEvents
Imports OpenGL

''' <summary>
''' Under Xvfb the diagram's OpenGL control on a form makes its context, draws the scene its
''' owner renders, swaps, and in feedback mode hands back the buffer the exporters read.
''' </summary>
Public Class GLControlTests

    <Fact>
    Public Sub ControlOnFormDrawsSwapsAndReturnsFeedback()
        Using form As New Form()
            Dim control As New OpenGLControl()
            control.Dock = DockStyle.Fill
            form.ClientSize = New Drawing.Size(200, 200)
            form.Controls.Add(control)
            form.Show()
            Application.DoEvents()
            Dim frames As Integer = 0
            ' The handler counts how often the event fires and draws one line from (10, 20) to
            ' (110, 20).
            AddHandler control.GLRenderSceneEvent,
                Sub()
                    frames += 1
                    control.BeginOrtho2D()
                    GL.GLBegin(GL.gl_LINES)
                    GL.GLVertex2d(10, 20)
                    GL.GLVertex2d(110, 20)
                    GL.GLEnd()
                    control.EndOrtho2D()
                End Sub

            control.AllowContextCreation = True
            ' One ordinary render, then one feedback render, should each raise the event once,
            ' giving the two frames checked below.
            Assert.True(control.Render())
            control.FeedbackMode = True
            Assert.True(control.RenderFrame(True))
            control.FeedbackMode = False

            Assert.Equal(2, frames)
            Dim feedback As IAudioBuffer = control.FeedbackBuffer
            ' One line token plus two vertices of 11 values each gives 23 entries: the first
            ' vertex's x and y sit at 1 and 2, and the second vertex's x sits at 1 + 11 = 12.
            Assert.Equal(1 + 2 * 11, feedback.BufferCount)
            Assert.True(feedback.Buffer(0) = GL.gl_LINE_TOKEN OrElse feedback.Buffer(0) = GL.gl_LINE_RESET_TOKEN)
            Assert.Equal(10, feedback.Buffer(1), 3)
            Assert.Equal(20, feedback.Buffer(2), 3)
            Assert.Equal(110, feedback.Buffer(12), 3)
            control.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub PolylineIsDrawnAsWideAsAsked()
        Dim camera As New Global.Flythrough.PerspectiveCamera(Nothing)
        camera.Position = New Framework.GenericClasses.Geometry.Vector3D(0, 0, 1000)
        ' A line at y 50 one wide and a line at y 100 two wide.
        Dim feedback As IAudioBuffer = FeedbackOf(
            Sub()
                ' Each tuple holds the line's y and the width passed to DrawPolyline.
                For Each line In {Tuple.Create(50.0, 1.0), Tuple.Create(100.0, 2.0)}
                    Dim points As New List(Of Framework.GenericClasses.Geometry.Vector3D) From {New Framework.GenericClasses.Geometry.Vector3D(10, line.Item1, 0), New Framework.GenericClasses.Geometry.Vector3D(110, line.Item1, 0)}
                    Global.DiagramRendering.BendArrowRenderer.DrawPolyline(New Global.App.Utilities.Colour(Drawing.Color.Red), points, line.Item2, camera)
                Next
            End Sub)

        ' Polygon tokens, each with its vertex count and 11 values a vertex, the y second.
        Dim ys As New List(Of Double)
        Dim index As Integer = 0
        ' Each entry is a token, a vertex count, then 11 values per vertex, so a count of 4 moves
        ' the index on by 2 + 44 = 46.
        Do While index < feedback.BufferCount
            Dim count As Integer = CInt(feedback.Buffer(index + 1))
            For vertex As Integer = 0 To count - 1
                ys.Add(feedback.Buffer(index + 2 + vertex * 11 + 1))
            Next
            index += 2 + count * 11
        Loop
        ' This takes the farthest drawn y within 20 of a line, which is that line's half-width. If
        ' no vertex lies that close, Max throws and the test fails.
        Dim spread = Function(y As Double) ys.Where(Function(drawn) Math.Abs(drawn - y) < 20).Max(Function(drawn) Math.Abs(drawn - y))
        Assert.True(spread(50) > 0)
        ' The line drawn two wide must spread exactly twice as far, to three decimal places.
        Assert.Equal(2 * spread(50), spread(100), 3)
    End Sub

    ''' <summary>What a drawing gives in GL feedback on a 200 by 200 control, in pixels.</summary>
    Friend Shared Function FeedbackOf(ByVal draw As Action) As IAudioBuffer
        Using form As New Form()
            Dim control As New OpenGLControl()
            control.Dock = DockStyle.Fill
            form.ClientSize = New Drawing.Size(200, 200)
            form.Controls.Add(control)
            form.Show()
            Application.DoEvents()
            AddHandler control.GLRenderSceneEvent,
                Sub()
                    control.BeginOrtho2D()
                    draw()
                    control.EndOrtho2D()
                End Sub
            control.AllowContextCreation = True
            control.FeedbackMode = True
            Assert.True(control.RenderFrame(True))
            control.FeedbackMode = False
            ' The buffer is taken before the control is disposed.
            Dim feedback As IAudioBuffer = control.FeedbackBuffer
            control.Dispose()
            Return feedback
        End Using
    End Function

End Class
