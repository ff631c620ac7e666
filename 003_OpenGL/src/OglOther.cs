using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.InteropServices;

namespace OpenGL
{
    /// <summary>
    /// The window-context calls (GetDC, ReleaseDC, pixel format, SwapBuffers) and the outline-font
    /// builder (wglUseFontOutlines), written over GLX on the X11 window behind a Mono control
    /// handle. A device-context handle stands for a DeviceContext object.
    /// </summary>
    public class OglOther
    {
        internal class DeviceContext
        {
            public IntPtr Display;
            public IntPtr Window;
            public IntPtr VisualInfo;
        }

        /// <summary>
        /// The X display that Mono's System.Windows.Forms driver (XplatUIX11) opened; zero before
        /// any window exists.
        /// </summary>
        internal static IntPtr Display()
        {
            Type driver = typeof(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.XplatUIX11");
            FieldInfo field = driver == null ? null : driver.GetField("DisplayHandle", BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public);
            return field == null ? IntPtr.Zero : (IntPtr)field.GetValue(null);
        }

        internal static DeviceContext FromHandle(IntPtr hdc)
        {
            return hdc == IntPtr.Zero ? null : (DeviceContext)GCHandle.FromIntPtr(hdc).Target;
        }

        /// <summary>
        /// Returns a device context for the control handle's X window, or for the root window
        /// (the screen) when hwnd is zero. Zero means failure.
        /// </summary>
        public static IntPtr getDC(IntPtr hwnd)
        {
            IntPtr display = Display();
            if (display == IntPtr.Zero)
            {
                return IntPtr.Zero;
            }
            IntPtr window;
            if (hwnd == IntPtr.Zero)
            {
                window = NativeMethods.XDefaultRootWindow(display);
            }
            else
            {
                Type hwndType = typeof(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.Hwnd");
                object hwndObject = hwndType.GetMethod("ObjectFromHandle", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic).Invoke(null, new object[] { hwnd });
                if (hwndObject == null)
                {
                    return IntPtr.Zero;
                }
                window = (IntPtr)hwndType.GetProperty("ClientWindow", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).GetValue(hwndObject, null);
            }
            DeviceContext dc = new DeviceContext();
            dc.Display = display;
            dc.Window = window;
            return GCHandle.ToIntPtr(GCHandle.Alloc(dc));
        }

        /// <summary>
        /// Frees a device context from getDC; 0 when hdc is zero.
        /// </summary>
        public static int releaseDC(IntPtr hwnd, IntPtr hdc)
        {
            DeviceContext dc = FromHandle(hdc);
            if (dc == null)
            {
                return 0;
            }
            if (dc.VisualInfo != IntPtr.Zero)
            {
                NativeMethods.XFree(dc.VisualInfo);
            }
            GCHandle.FromIntPtr(hdc).Free();
            return 1;
        }

        /// <summary>
        /// Sets the device context's pixel format. An X window's visual is fixed when the window is
        /// made, so the format is the window's own visual, which must support GL; the bit counts
        /// are what a Windows pixel format would ask for. software asks Mesa for its software
        /// renderer (before the first context). False when no GL format fits.
        /// </summary>
        public static bool initWindow(IntPtr hdc, int colorBits, int accumBits, int depthBits, int stencilBits, bool software)
        {
            DeviceContext dc = FromHandle(hdc);
            if (dc == null)
            {
                return false;
            }
            if (software)
            {
                Environment.SetEnvironmentVariable("LIBGL_ALWAYS_SOFTWARE", "1");
            }
            NativeMethods.XWindowAttributes attributes;
            if (NativeMethods.XGetWindowAttributes(dc.Display, dc.Window, out attributes) == 0)
            {
                return false;
            }
            NativeMethods.XVisualInfo template = new NativeMethods.XVisualInfo();
            template.visualid = NativeMethods.XVisualIDFromVisual(attributes.visual);
            int count;
            // 1 = VisualIDMask
            IntPtr visualInfo = NativeMethods.XGetVisualInfo(dc.Display, (IntPtr)1, ref template, out count);
            if (visualInfo == IntPtr.Zero)
            {
                return false;
            }
            int useGL;
            // 1 = GLX_USE_GL
            if (NativeMethods.glXGetConfig(dc.Display, visualInfo, 1, out useGL) != 0 || useGL == 0)
            {
                NativeMethods.XFree(visualInfo);
                return false;
            }
            if (dc.VisualInfo != IntPtr.Zero)
            {
                NativeMethods.XFree(dc.VisualInfo);
            }
            dc.VisualInfo = visualInfo;
            return true;
        }

        public static void swapBuffers(IntPtr hdc)
        {
            DeviceContext dc = FromHandle(hdc);
            if (dc != null)
            {
                NativeMethods.glXSwapBuffers(dc.Display, dc.Window);
            }
        }

        private unsafe delegate void TessBeginCallback(uint type);
        private unsafe delegate void TessVertexCallback(IntPtr data);
        private unsafe delegate void TessEndCallback();
        private unsafe delegate void TessCombineCallback(double* coords, IntPtr* vertexData, float* weight, IntPtr* outData);

        /// <summary>
        /// Builds count display lists, from glGenLists, for the characters first .. first+count-1
        /// of the font, as wglUseFontOutlines does: each list draws the glyph in em units (the em
        /// square is 1 high, the origin on the baseline) as filled polygons or, with lines true,
        /// as its outline, then moves the origin on by the character's advance. deviation is the
        /// greatest distance, in em units, between the curves and their straight pieces. Returns
        /// the first list with each character's advance and black-box height, or null when no
        /// list could be made (no current context).
        /// </summary>
        public unsafe static OutlineData useFontOutlines(Font font, uint first, int count, float deviation, bool lines)
        {
            uint listBase = NativeMethods.glGenLists(count);
            if (listBase == 0)
            {
                return null;
            }
            List<float> widths = new List<float>();
            List<float> heights = new List<float>();
            float emSize = font.Size;
            FontFamily family = font.FontFamily;
            float ascent = emSize * family.GetCellAscent(font.Style) / family.GetEmHeight(font.Style);
            StringFormat format = (StringFormat)StringFormat.GenericTypographic.Clone();
            format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            List<GCHandle> points = new List<GCHandle>();
            TessBeginCallback begin = delegate (uint type) { NativeMethods.glBegin(type); };
            TessVertexCallback vertex = delegate (IntPtr data)
            {
                TessPoint point = (TessPoint)GCHandle.FromIntPtr(data).Target;
                NativeMethods.glVertex3d(point.x, point.y, point.z);
            };
            TessEndCallback end = delegate () { NativeMethods.glEnd(); };
            TessCombineCallback combine = delegate (double* coords, IntPtr* vertexData, float* weight, IntPtr* outData)
            {
                GCHandle handle = GCHandle.Alloc(new TessPoint(coords[0], coords[1], coords[2]));
                points.Add(handle);
                *outData = GCHandle.ToIntPtr(handle);
            };
            IntPtr tess = NativeMethods.gluNewTess();
            // 100100.. = GLU_TESS_BEGIN, VERTEX, END, COMBINE; 100140 = GLU_TESS_WINDING_RULE,
            // 100131 = GLU_TESS_WINDING_NONZERO.
            NativeMethods.gluTessCallback(tess, 100100, Marshal.GetFunctionPointerForDelegate(begin));
            NativeMethods.gluTessCallback(tess, 100101, Marshal.GetFunctionPointerForDelegate(vertex));
            NativeMethods.gluTessCallback(tess, 100102, Marshal.GetFunctionPointerForDelegate(end));
            NativeMethods.gluTessCallback(tess, 100105, Marshal.GetFunctionPointerForDelegate(combine));
            NativeMethods.gluTessProperty(tess, 100140, 100131);
            NativeMethods.gluTessNormal(tess, 0, 0, 1);
            using (Font pixelFont = new Font(family, emSize, font.Style, GraphicsUnit.Pixel))
            using (Bitmap bitmap = new Bitmap(1, 1))
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                for (int i = 0; i < count; i++)
                {
                    string character = ((char)(first + i)).ToString();
                    float advance = graphics.MeasureString(character, pixelFont, 100000, format).Width / emSize;
                    float height = 0;
                    NativeMethods.glNewList(listBase + (uint)i, (uint)GL.gl_COMPILE);
                    NativeMethods.glNormal3f(0, 0, 1);
                    using (GraphicsPath path = new GraphicsPath())
                    {
                        path.AddString(character, family, (int)font.Style, emSize, new PointF(0, 0), format);
                        if (path.PointCount > 0)
                        {
                            path.Flatten(new Matrix(), Math.Max(deviation, 0.001f) * emSize);
                            height = path.GetBounds().Height / emSize;
                            PointF[] pathPoints = path.PathPoints;
                            byte[] types = path.PathTypes;
                            // The figures of the path are the glyph's contours; a type of 0 starts one.
                            double[] coords = new double[pathPoints.Length * 3];
                            for (int j = 0; j < pathPoints.Length; j++)
                            {
                                coords[j * 3] = pathPoints[j].X / emSize;
                                coords[j * 3 + 1] = (ascent - pathPoints[j].Y) / emSize;
                            }
                            fixed (double* location = coords)
                            {
                                if (!lines)
                                {
                                    NativeMethods.gluTessBeginPolygon(tess, IntPtr.Zero);
                                }
                                for (int j = 0; j < pathPoints.Length; j++)
                                {
                                    if (((PathPointType)types[j] & PathPointType.PathTypeMask) == PathPointType.Start)
                                    {
                                        if (j > 0)
                                        {
                                            if (lines) { NativeMethods.glEnd(); } else { NativeMethods.gluTessEndContour(tess); }
                                        }
                                        if (lines) { NativeMethods.glBegin((uint)GL.gl_LINE_LOOP); } else { NativeMethods.gluTessBeginContour(tess); }
                                    }
                                    if (lines)
                                    {
                                        NativeMethods.glVertex3d(coords[j * 3], coords[j * 3 + 1], 0);
                                    }
                                    else
                                    {
                                        GCHandle handle = GCHandle.Alloc(new TessPoint(coords[j * 3], coords[j * 3 + 1], 0));
                                        points.Add(handle);
                                        NativeMethods.gluTessVertex(tess, location + j * 3, GCHandle.ToIntPtr(handle));
                                    }
                                }
                                if (lines)
                                {
                                    NativeMethods.glEnd();
                                }
                                else
                                {
                                    NativeMethods.gluTessEndContour(tess);
                                    NativeMethods.gluTessEndPolygon(tess);
                                }
                            }
                            foreach (GCHandle handle in points)
                            {
                                handle.Free();
                            }
                            points.Clear();
                        }
                    }
                    NativeMethods.glTranslatef(advance, 0, 0);
                    NativeMethods.glEndList();
                    widths.Add(advance);
                    heights.Add(height);
                }
            }
            NativeMethods.gluDeleteTess(tess);
            GC.KeepAlive(begin);
            GC.KeepAlive(vertex);
            GC.KeepAlive(end);
            GC.KeepAlive(combine);
            return new OutlineData(listBase, widths, heights);
        }
    }
}
