/*
 * Checks that a GL context made on a Windows Forms panel through OglOther and Wgl can draw and can
 * run in feedback mode. WithContext builds the form, creates and binds the context, and sets a
 * projection in which one unit is one panel pixel. It then runs the test body and always unbinds,
 * deletes and releases in that order, even when an assertion throws. Pixel reads single pixels
 * back for the drawing test, while the feedback test walks the returned float buffer token by
 * token.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using OpenGL;
using OpenGLFont;
using Xunit;

namespace OpenGL.Tests
{
    /// <summary>
    /// Under Xvfb: a GL context on a form's panel made the way OpenGLControl makes it (OglOther and
    /// Wgl), drawing to the window and in feedback mode.
    /// </summary>
    public class GLContextTests
    {
        private const int Size = 200;

        private static void WithContext(Action<IntPtr> draw)
        {
            using (Form form = new Form())
            {
                Panel panel = new Panel();
                panel.Dock = DockStyle.Fill;
                form.ClientSize = new Size(Size, Size);
                form.Controls.Add(panel);
                // Showing the form and pumping events gives the panel its X window before getDC
                // looks up the client window behind panel.Handle.
                form.Show();
                Application.DoEvents();

                // OpenGLControl.CreateRenderingContext first clears the (still zero) handles.
                Wgl.WGLDeleteContext(IntPtr.Zero);
                // With a zero hdc, releaseDC finds no device context and returns 0 without freeing
                // anything.
                OglOther.releaseDC(IntPtr.Zero, IntPtr.Zero);
                Assert.True(Wgl.WGLMakeCurrent(IntPtr.Zero, IntPtr.Zero));

                IntPtr hdc = OglOther.getDC(panel.Handle);
                Assert.NotEqual(IntPtr.Zero, hdc);
                // The call succeeds only when the panel window's own visual supports GL.
                Assert.True(OglOther.initWindow(hdc, 32, 0, 16, 0, false));
                IntPtr hglrc = Wgl.WGLCreateContext(hdc);
                Assert.NotEqual(IntPtr.Zero, hglrc);
                Assert.True(Wgl.WGLMakeCurrent(hdc, hglrc));
                try
                {
                    GL.GLViewport(0, 0, panel.Width, panel.Height);
                    GL.GLMatrixMode(GL.gl_PROJECTION);
                    GL.GLLoadIdentity();
                    // With the origin at the bottom left and one unit per pixel, vertex
                    // coordinates match the window coordinates that GLReadPixels takes in Pixel.
                    GL.GLOrtho(0, panel.Width, 0, panel.Height, -10, 10);
                    GL.GLMatrixMode(GL.gl_MODELVIEW);
                    GL.GLLoadIdentity();
                    draw(hdc);
                }
                finally
                {
                    // The context is unbound before it is deleted, and the device context, which
                    // owns the XVisualInfo, is released last.
                    Wgl.WGLMakeCurrent(IntPtr.Zero, IntPtr.Zero);
                    Wgl.WGLDeleteContext(hglrc);
                    OglOther.releaseDC(panel.Handle, hdc);
                }
            }
        }

        private static byte[] Pixel(int x, int y)
        {
            byte[] pixel = new byte[4];
            unsafe
            {
                // The array is pinned only for the read, which writes one RGBA pixel of four bytes
                // into it.
                fixed (byte* p = pixel)
                {
                    GL.GLReadPixels(x, y, 1, 1, GL.gl_RGBA, GL.gl_UNSIGNED_BYTE, (IntPtr)p);
                }
            }
            return pixel;
        }

        [Fact]
        public void ContextOnPanelWindowDrawsPrimitivesAndText()
        {
            WithContext(hdc =>
            {
                FontManager fonts = new FontManager();
                FontGeneric font = fonts.NewFont(new Font("DejaVu Sans", 240f));
                fonts.RegenerateFonts(hdc);
                // The outline lists are built in em units, so a "W" measured by ExtentX is
                // expected to be about one unit wide.
                Assert.True(font.ExtentX("W") > 0.5 && font.ExtentX("W") < 1.5);

                GL.GLClearColor(1, 0, 0, 1);
                GL.GLClear(GL.gl_COLOR_BUFFER_BIT);
                GL.GLColor3d(1, 1, 1);
                GL.GLBegin(GL.gl_QUADS);
                GL.GLVertex2d(10, 10);
                GL.GLVertex2d(60, 10);
                GL.GLVertex2d(60, 60);
                GL.GLVertex2d(10, 60);
                GL.GLEnd();
                // A black "I", 100 high, left-aligned at (120, 50): its stem covers x 120..140.
                GL.GLColor3d(0, 0, 0);
                GL.GLPushMatrix();
                GL.GLTranslated(120, 50, 0);
                GL.GLScaled(100, 100, 100);
                font.Print("I", -1, -1);
                GL.GLPopMatrix();
                GL.GLFinish();

                // (30, 30) lies inside the white quad spanning 10..60, while (100, 150) is outside
                // every shape and keeps the red clear colour.
                Assert.Equal(new byte[] { 255, 255, 255, 255 }, Pixel(30, 30));
                Assert.Equal(new byte[] { 255, 0, 0, 255 }, Pixel(100, 150));
                // Row 80 is 30 pixels above the anchor, which is inside the stem, so scanning x
                // 115..149 should find between 5 and 25 pixels with low red.
                int dark = 0;
                for (int x = 115; x < 150; x++)
                {
                    if (Pixel(x, 80)[0] < 128) dark++;
                }
                Assert.InRange(dark, 5, 25);
                Assert.Equal(GL.gl_NO_ERROR, GL.GLGetError());
                OglOther.swapBuffers(hdc);
            });
        }

        [Fact]
        public void FeedbackBufferHoldsTokensAndTextRecord()
        {
            WithContext(hdc =>
            {
                FontManager fonts = new FontManager();
                fonts.NewFont(new Font("DejaVu Sans", 240f));
                FontGeneric font = fonts.NewFont(new Font("Arial", 240f, FontStyle.Bold));
                fonts.RegenerateFonts(hdc);

                // Small enough to live in the moving part of the heap: it must stay pinned.
                float[] buffer = new float[1000];
                GL.GLFeedbackBuffer(buffer.Length, GL.gl_3D_COLOR_TEXTURE, buffer);
                GL.GLRenderMode(GL.gl_FEEDBACK);
                // A forced collection here would move an unpinned buffer before GL writes the
                // feedback into it.
                GC.Collect();
                GC.WaitForPendingFinalizers();

                GL.GLColor4d(0, 0, 1, 1);
                GL.GLBegin(GL.gl_TRIANGLES);
                GL.GLVertex2d(10, 10);
                GL.GLVertex2d(50, 10);
                GL.GLVertex2d(30, 40);
                GL.GLEnd();
                GL.GLBegin(GL.gl_LINES);
                GL.GLVertex2d(10, 100);
                GL.GLVertex2d(100, 100);
                GL.GLEnd();
                GL.GLPushMatrix();
                GL.GLTranslated(100, 50, 0);
                GL.GLScaled(20, 20, 20);
                // The alignment value 1 passed here shows up again in the recorded text, at
                // position + 2.
                font.Print("Hi", 1, -1);
                GL.GLPopMatrix();
                GL.GLFinish();
                // Switching back to render mode returns the number of floats written to the
                // buffer.
                int count = GL.GLRenderMode(GL.gl_RENDER);

                // Read as FeedbackExporter.ReadToken and TextFeedbackItem.Read do: each vertex is
                // 3 coordinates, 4 colours and 4 texture values.
                int polygons = 0, lines = 0, texts = 0;
                int position = 0;
                while (position < count)
                {
                    float token = buffer[position++];
                    if (token == GL.gl_POLYGON_TOKEN)
                    {
                        polygons++;
                        Assert.Equal(3, buffer[position]);
                        Assert.Equal(1f, buffer[position + 1 + 6]); // blue of the first vertex
                        // A polygon record is a vertex count of 3 followed by three 11-float
                        // vertices, so it spans 1 + 33 floats.
                        position += 1 + 3 * 11;
                    }
                    else if (token == GL.gl_LINE_TOKEN || token == GL.gl_LINE_RESET_TOKEN)
                    {
                        lines++;
                        // A line token has no count, just two vertices of 11 floats each.
                        position += 2 * 11;
                    }
                    else
                    {
                        // A text record is a run of pass-through pairs (count, alignment, font
                        // index, string index), then a line token whose two vertices start at +8
                        // and +19, then the string index again at +30..+31. That totals 32 floats
                        // after the leading token.
                        Assert.Equal(GL.gl_PASS_THROUGH_TOKEN, token);
                        Assert.Equal(2, buffer[position]);
                        texts++;
                        Assert.Equal(GL.gl_PASS_THROUGH_TOKEN, buffer[position + 1]);
                        Assert.Equal(1, buffer[position + 2]); // alignment
                        Assert.Equal(GL.gl_PASS_THROUGH_TOKEN, buffer[position + 3]);
                        FontGeneric recorded = fonts.getFont((int)buffer[position + 4]);
                        Assert.Same(font, recorded);
                        Assert.Equal(GL.gl_PASS_THROUGH_TOKEN, buffer[position + 5]);
                        int stringIndex = (int)buffer[position + 6];
                        Assert.Equal("Hi", recorded.getString(stringIndex));
                        float lineToken = buffer[position + 7];
                        Assert.True(lineToken == GL.gl_LINE_TOKEN || lineToken == GL.gl_LINE_RESET_TOKEN);
                        // The line runs from the bottom of the text line at the anchor up by one
                        // line height (20 em here).
                        Assert.Equal(100, buffer[position + 8], 2);
                        Assert.InRange(buffer[position + 9], 40, 50);
                        Assert.Equal(100, buffer[position + 19], 2);
                        Assert.InRange(buffer[position + 20] - buffer[position + 9], 20, 26);
                        Assert.Equal(GL.gl_PASS_THROUGH_TOKEN, buffer[position + 30]);
                        Assert.Equal(stringIndex, buffer[position + 31]);
                        position += 32;
                    }
                }
                Assert.Equal(1, polygons);
                Assert.Equal(1, lines);
                Assert.Equal(1, texts);
                // Ending exactly on count shows that every record was consumed whole, with no
                // partial or unknown tokens left over.
                Assert.Equal(count, position);
            });
        }
    }
}
