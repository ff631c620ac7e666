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
            Assert.True(control.Render())
            control.FeedbackMode = True
            Assert.True(control.RenderFrame(True))
            control.FeedbackMode = False

            Assert.Equal(2, frames)
            Dim feedback As IAudioBuffer = control.FeedbackBuffer
            Assert.Equal(1 + 2 * 11, feedback.BufferCount)
            Assert.True(feedback.Buffer(0) = GL.gl_LINE_TOKEN OrElse feedback.Buffer(0) = GL.gl_LINE_RESET_TOKEN)
            Assert.Equal(10, feedback.Buffer(1), 3)
            Assert.Equal(20, feedback.Buffer(2), 3)
            Assert.Equal(110, feedback.Buffer(12), 3)
            control.Dispose()
        End Using
    End Sub

End Class
