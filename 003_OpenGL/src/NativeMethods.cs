/*
 * Declares the native entry points into Mesa GL, GLU and Xlib, and builds three wgl calls on top
 * of GLX so that the GL and Wgl wrappers can keep Windows-style context handling. The HDC__ and
 * HGLRC__ pointers are handles, not memory. An HDC is looked up through OglOther.FromHandle to a
 * device context that holds the X display, window and visual info. An HGLRC pointer carries the
 * GLX context value itself. Creating a context needs the visual info, making one current needs the
 * display and window, and deleting one needs only the display that OglOther.Display returns.
 */
using System;
using System.Runtime.InteropServices;

namespace OpenGL
{
    /// <summary>
    /// Opaque device-context and rendering-context handle types (the Windows HDC and HGLRC).
    /// </summary>
    internal struct HDC__
    {
        /// <summary>
        /// The single int only gives the struct a size; the code here only casts these pointers to
        /// and from IntPtr and never reads through them.
        /// </summary>
        public int unused;
    }

    internal struct HGLRC__
    {
        public int unused;
    }

    /// <summary>
    /// Native declarations behind GL, GLU, Wgl and OglOther: the gl and glu functions go to Mesa
    /// (libGL.so.1, libGLU.so.1); the wgl functions are written over GLX on the X11 window behind
    /// a device context made by OglOther.getDC.
    /// </summary>
    internal static unsafe class NativeMethods
    {
        /// <summary>
        /// Each library name goes to the platform loader on the first call to a function declared
        /// with it; if the library can't be loaded, that call throws DllNotFoundException.
        /// </summary>
        private const string LibGL = "libGL.so.1";
        private const string LibGLU = "libGLU.so.1";
        private const string LibX11 = "libX11.so.6";

        // gl
        [DllImport(LibGL)] public static extern void glTranslated(double x, double y, double z);
        [DllImport(LibGL)] public static extern void glTranslatef(float x, float y, float z);
        [DllImport(LibGL)] public static extern void glPushAttrib(uint mask);
        [DllImport(LibGL)] public static extern void glPopAttrib();
        [DllImport(LibGL)] public static extern void glPushMatrix();
        [DllImport(LibGL)] public static extern void glPopMatrix();
        [DllImport(LibGL)] public static extern void glBegin(uint mode);
        [DllImport(LibGL)] public static extern void glEnd();
        [DllImport(LibGL)] public static extern void glColor4d(double r, double g, double b, double a);
        [DllImport(LibGL)] public static extern void glColor4f(float r, float g, float b, float a);
        [DllImport(LibGL)] public static extern void glColor3d(double r, double g, double b);
        [DllImport(LibGL)] public static extern void glColor3f(float r, float g, float b);
        [DllImport(LibGL)] public static extern void glNormal3d(double x, double y, double z);
        [DllImport(LibGL)] public static extern void glNormal3f(float x, float y, float z);
        [DllImport(LibGL)] public static extern void glScaled(double x, double y, double z);
        [DllImport(LibGL)] public static extern void glScalef(float x, float y, float z);
        [DllImport(LibGL)] public static extern void glVertex3d(double x, double y, double z);
        [DllImport(LibGL)] public static extern void glVertex3f(float x, float y, float z);
        [DllImport(LibGL)] public static extern void glVertex2d(double x, double y);
        [DllImport(LibGL)] public static extern void glVertex2f(float x, float y);
        [DllImport(LibGL)] public static extern void glRotated(double angle, double x, double y, double z);
        [DllImport(LibGL)] public static extern void glRotatef(float angle, float x, float y, float z);
        [DllImport(LibGL)] public static extern void glBlendFunc(uint sfactor, uint dfactor);
        [DllImport(LibGL)] public static extern void glBindTexture(uint target, uint texture);
        [DllImport(LibGL)] public static extern void glPolygonMode(uint face, uint mode);
        [DllImport(LibGL)] public static extern void glEnable(uint cap);
        [DllImport(LibGL)] public static extern void glDisable(uint cap);
        [DllImport(LibGL)] public static extern void glTexCoord2d(double s, double t);
        [DllImport(LibGL)] public static extern void glTexCoord2f(float s, float t);
        [DllImport(LibGL)] public static extern void glClear(uint mask);
        [DllImport(LibGL)] public static extern void glClearColor(float r, float g, float b, float a);
        [DllImport(LibGL)] public static extern void glClearDepth(double depth);
        [DllImport(LibGL)] public static extern void glDepthFunc(uint func);
        [DllImport(LibGL)] public static extern void glHint(uint target, uint mode);
        [DllImport(LibGL)] public static extern void glLineWidth(float width);
        [DllImport(LibGL)] public static extern void glLoadIdentity();
        [DllImport(LibGL)] public static extern void glMatrixMode(uint mode);
        [DllImport(LibGL)] public static extern void glShadeModel(uint mode);
        [DllImport(LibGL)] public static extern void glViewport(int x, int y, int width, int height);
        [DllImport(LibGL)] public static extern void glLightf(uint light, uint pname, float param);
        /// <summary>
        /// param must hold as many floats as pname takes, for example 4 for gl_POSITION or
        /// gl_DIFFUSE.
        /// </summary>
        [DllImport(LibGL)] public static extern void glLightfv(uint light, uint pname, float* param);
        [DllImport(LibGL)] public static extern uint glGenLists(int range);
        [DllImport(LibGL)] public static extern void glNewList(uint list, uint mode);
        [DllImport(LibGL)] public static extern void glEndList();
        [DllImport(LibGL)] public static extern void glCallList(uint list);
        [DllImport(LibGL)] public static extern void glDeleteLists(uint list, int range);
        [DllImport(LibGL)] public static extern void glListBase(uint _base);
        [DllImport(LibGL)] public static extern void glGenTextures(int n, uint* textures);
        [DllImport(LibGL)] public static extern void glDeleteTextures(int n, uint* textures);
        [DllImport(LibGL)] public static extern void glTexImage2D(uint target, int level, int internalformat, int width, int height, int border, uint format, uint type, void* pixels);
        [DllImport(LibGL)] public static extern void glTexParameteri(uint target, uint pname, int param);
        [DllImport(LibGL)] public static extern void glReadPixels(int x, int y, int width, int height, uint format, uint type, void* pixels);
        /// <summary>
        /// GLboolean is an unsigned byte in the C API, hence byte rather than bool.
        /// </summary>
        [DllImport(LibGL)] public static extern void glDepthMask(byte flag);
        [DllImport(LibGL)] public static extern void glPassThrough(float token);
        /// <summary>
        /// size counts floats, not bytes. GL keeps this pointer after the call and writes through
        /// it while in feedback mode.
        /// </summary>
        [DllImport(LibGL)] public static extern void glFeedbackBuffer(int size, uint type, float* buffer);
        [DllImport(LibGL)] public static extern void glFinish();
        [DllImport(LibGL)] public static extern uint glGetError();
        [DllImport(LibGL)] public static extern void glGetIntegerv(uint pname, int* data);
        [DllImport(LibGL)] public static extern void glGetDoublev(uint pname, double* data);
        [DllImport(LibGL)] public static extern void glOrtho(double left, double right, double bottom, double top, double zNear, double zFar);
        /// <summary>
        /// Signed, because leaving feedback mode reports an overflowed buffer as a negative count.
        /// </summary>
        [DllImport(LibGL)] public static extern int glRenderMode(uint mode);
        [DllImport(LibGL)] public static extern void glFrontFace(uint mode);
        /// <summary>
        /// The returned string belongs to GL and must not be freed; it is null when there is no
        /// current context.
        /// </summary>
        [DllImport(LibGL)] public static extern byte* glGetString(uint name);

        // glu
        [DllImport(LibGLU)] public static extern void gluPerspective(double fovy, double aspect, double zNear, double zFar);
        [DllImport(LibGLU)] public static extern void gluLookAt(double eye_x, double eye_y, double eye_z, double center_x, double center_y, double center_z, double up_x, double up_y, double up_z);
        /// <summary>
        /// Returns 0 on success and a GLU error code otherwise.
        /// </summary>
        [DllImport(LibGLU)] public static extern int gluBuild2DMipmaps(uint target, int components, int width, int height, uint format, uint type, void* data);
        /// <summary>
        /// model and proj point to 16 doubles each and view to 4 ints, in the layout that
        /// glGetDoublev and glGetIntegerv return; the result is nonzero on success.
        /// </summary>
        [DllImport(LibGLU)] public static extern int gluProject(double objX, double objY, double objZ, double* model, double* proj, int* view, double* winX, double* winY, double* winZ);
        [DllImport(LibGLU)] public static extern int gluUnProject(double winX, double winY, double winZ, double* model, double* proj, int* view, double* objX, double* objY, double* objZ);
        /// <summary>
        /// Returns zero if no tessellator could be made; each one made here needs a matching
        /// gluDeleteTess.
        /// </summary>
        [DllImport(LibGLU)] public static extern IntPtr gluNewTess();
        [DllImport(LibGLU)] public static extern void gluDeleteTess(IntPtr tess);
        [DllImport(LibGLU)] public static extern void gluTessNormal(IntPtr tess, double x, double y, double z);
        [DllImport(LibGLU)] public static extern void gluTessProperty(IntPtr tess, uint which, double data);
        /// <summary>
        /// callback is a raw function pointer, so a delegate turned into it must stay referenced
        /// for as long as the tessellator can call it, or the pointer is left dangling.
        /// </summary>
        [DllImport(LibGLU)] public static extern void gluTessCallback(IntPtr tess, uint which, IntPtr callback);
        [DllImport(LibGLU)] public static extern void gluTessBeginPolygon(IntPtr tess, IntPtr data);
        [DllImport(LibGLU)] public static extern void gluTessBeginContour(IntPtr tess);
        /// <summary>
        /// data is not read by GLU; it is handed back unchanged to the vertex and combine
        /// callbacks.
        /// </summary>
        [DllImport(LibGLU)] public static extern void gluTessVertex(IntPtr tess, double* location, IntPtr data);
        [DllImport(LibGLU)] public static extern void gluTessEndContour(IntPtr tess);
        [DllImport(LibGLU)] public static extern void gluTessEndPolygon(IntPtr tess);

        // GLX and Xlib
        [DllImport(LibGL)] public static extern IntPtr glXCreateContext(IntPtr display, IntPtr visualInfo, IntPtr shareList, int direct);
        [DllImport(LibGL)] public static extern void glXDestroyContext(IntPtr display, IntPtr context);
        /// <summary>
        /// Returns an X Bool, nonzero on success, which wglMakeCurrent passes back unchanged as its
        /// own result.
        /// </summary>
        [DllImport(LibGL)] public static extern int glXMakeCurrent(IntPtr display, IntPtr drawable, IntPtr context);
        [DllImport(LibGL)] public static extern void glXSwapBuffers(IntPtr display, IntPtr drawable);
        [DllImport(LibGL)] public static extern int glXGetConfig(IntPtr display, IntPtr visualInfo, int attribute, out int value);
        /// <summary>
        /// Looks at the calling thread only and returns zero when that thread has no current
        /// context.
        /// </summary>
        [DllImport(LibGL)] public static extern IntPtr glXGetCurrentContext();
        [DllImport(LibX11)] public static extern int XGetWindowAttributes(IntPtr display, IntPtr window, out XWindowAttributes attributes);
        [DllImport(LibX11)] public static extern IntPtr XVisualIDFromVisual(IntPtr visual);
        /// <summary>
        /// mask is a C long, hence IntPtr. The result is an array of count entries that must be
        /// released with XFree.
        /// </summary>
        [DllImport(LibX11)] public static extern IntPtr XGetVisualInfo(IntPtr display, IntPtr mask, ref XVisualInfo template, out int count);
        [DllImport(LibX11)] public static extern IntPtr XDefaultRootWindow(IntPtr display);
        [DllImport(LibX11)] public static extern int XFree(IntPtr data);

        /// <summary>
        /// Sequential layout must match Xlib's C struct field for field: C longs, XIDs and pointers
        /// are IntPtr, and int and Bool are int, so reordering or retyping a field moves every
        /// field after it.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct XWindowAttributes
        {
            public int x, y, width, height, border_width, depth;
            public IntPtr visual, root;
            public int c_class, bit_gravity, win_gravity, backing_store;
            public IntPtr backing_planes, backing_pixel;
            public int save_under;
            public IntPtr colormap;
            public int map_installed, map_state;
            public IntPtr all_event_masks, your_event_mask, do_not_propagate_mask;
            public int override_redirect;
            public IntPtr screen;
        }

        /// <summary>
        /// visualid and the three masks are C unsigned longs, so they are IntPtr here to keep the
        /// 64-bit layout.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct XVisualInfo
        {
            public IntPtr visual, visualid;
            public int screen, depth, c_class;
            public IntPtr red_mask, green_mask, blue_mask;
            public int colormap_size, bits_per_rgb;
        }

        // wgl, over GLX
        public static HGLRC__* wglCreateContext(HDC__* hdc)
        {
            // Fails (null) without a pixel format, i.e. before OglOther.initWindow.
            OglOther.DeviceContext dc = OglOther.FromHandle((IntPtr)hdc);
            // FromHandle also yields null for a handle it does not know, and that gives the same
            // null result.
            if (dc == null || dc.VisualInfo == IntPtr.Zero)
            {
                return null;
            }
            // A zero share list means display lists and textures are not shared with any other
            // context, so they exist only in the context made here. direct = 1 asks for direct
            // rendering. A failed create returns zero, which comes back as a null HGLRC.
            return (HGLRC__*)glXCreateContext(dc.Display, dc.VisualInfo, IntPtr.Zero, 1);
        }

        public static int wglMakeCurrent(HDC__* hdc, HGLRC__* hglrc)
        {
            if (hglrc == null)
            {
                // Releases the thread's current context, if any.
                IntPtr display = OglOther.Display();
                if (display == IntPtr.Zero || glXGetCurrentContext() == IntPtr.Zero)
                {
                    // With no display or no current context there is nothing to release, and this
                    // counts as success, so releasing twice is harmless.
                    return 1;
                }
                // Passing zero for both drawable and context detaches the thread from its context.
                return glXMakeCurrent(display, IntPtr.Zero, IntPtr.Zero);
            }
            OglOther.DeviceContext dc = OglOther.FromHandle((IntPtr)hdc);
            if (dc == null)
            {
                // 0 is the failure value; an HDC unknown to OglOther cannot supply a display or
                // window.
                return 0;
            }
            // The device context's own display is used here, whereas release and delete use
            // OglOther.Display().
            return glXMakeCurrent(dc.Display, dc.Window, (IntPtr)hglrc);
        }

        public static int wglDeleteContext(HGLRC__* hglrc)
        {
            IntPtr display = OglOther.Display();
            if (hglrc == null || display == IntPtr.Zero)
            {
                // 0 for a null context or when OglOther has no open display, so nothing is
                // destroyed.
                return 0;
            }
            // If the context is still current on some thread, GLX puts off destroying it until it
            // is released there.
            glXDestroyContext(display, (IntPtr)hglrc);
            // glXDestroyContext returns nothing, so any call that reaches it reports success.
            return 1;
        }
    }
}
