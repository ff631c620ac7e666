/*
 * Exposes OpenGL constants and fixed-function calls as static C# members that forward to
 * OpenGL.NativeMethods. Enum-like arguments are taken as int and cast to uint just before the
 * native call, so callers can pass the int fields declared at the top. Methods that take arrays
 * pin them with fixed only for the length of one call. The feedback buffer is different: a
 * GCHandle in a static field keeps it pinned from GLFeedbackBuffer until GLRenderMode switches to
 * a mode other than gl_FEEDBACK. Every call needs a rendering context made current first, such as
 * through Wgl.WGLMakeCurrent.
 */
using System;
using System.Runtime.InteropServices;

namespace OpenGL
{
    public class GL
    {
        // Constants
        public static int gl_ONE = 1;
        /// <summary>
        /// These are static int fields, not const, so they are read at run time and can't be switch
        /// case labels. Several share a value because each value only has meaning for the parameter
        /// it is passed to: gl_ONE and gl_LINES are both 1, and gl_COLOR_BUFFER_BIT and gl_LIGHT0
        /// are both 16384.
        /// </summary>
        public static int gl_ZERO = 0;
        public static int gl_LINE_LOOP = 2;
        public static int gl_LINES = 1;
        public static int gl_QUADS = 7;
        public static int gl_POLYGON = 9;
        public static int gl_TRIANGLES = 4;
        public static int gl_TRIANGLE_FAN = 6;
        public static int gl_TRIANGLE_STRIP = 5;
        public static int gl_LINE_STRIP = 3;
        public static int gl_COMPILE = 4864;
        public static int gl_COMPILE_AND_EXECUTE = 4865;
        public static int gl_ONE_MINUS_SRC_ALPHA = 771;
        public static int gl_SRC_ALPHA = 770;
        public static int gl_SRC_COLOR = 768;
        public static int gl_DST_COLOR = 774;
        public static int gl_TEXTURE_2D = 3553;
        public static int gl_TEXTURE_WRAP_S = 10242;
        public static int gl_TEXTURE_WRAP_T = 10243;
        public static int gl_REPEAT = 10497;
        public static int gl_CLAMP = 10496;
        public static int gl_MODELVIEW_MATRIX = 2982;
        public static int gl_PROJECTION_MATRIX = 2983;
        public static int gl_VIEWPORT = 2978;
        public static int gl_BLEND = 3042;
        /// <summary>
        /// gl_COLOR_BUFFER_BIT and gl_DEPTH_BUFFER_BIT are single bits meant to be ORed for
        /// GLClear: 16384 | 256 = 16640 clears both buffers in one call.
        /// </summary>
        public static int gl_COLOR_BUFFER_BIT = 16384;
        public static int gl_COLOR_MATERIAL = 2903;
        public static int gl_DEPTH_BUFFER_BIT = 256;
        public static int gl_DEPTH_TEST = 2929;
        public static int gl_LEQUAL = 515;
        public static int gl_LIGHTING = 2896;
        public static int gl_LINE_SMOOTH = 2848;
        public static int gl_MODELVIEW = 5888;
        public static int gl_NICEST = 4354;
        public static int gl_PERSPECTIVE_CORRECTION_HINT = 3152;
        public static int gl_PROJECTION = 5889;
        public static int gl_SMOOTH = 7425;
        public static int gl_TEXTURE_BASE_LEVEL = 33084;
        public static int gl_TEXTURE_MAX_LEVEL = 33085;
        public static int gl_LINEAR_MIPMAP_NEAREST = 9985;
        public static int gl_NEAREST_MIPMAP_LINEAR = 9986;
        public static int gl_TEXTURE_LOD_BIAS = 34049;
        public static int gl_CULL_FACE = 2884;
        public static int gl_normalize = 2977;
        /// <summary>
        /// gl_LIST_BIT, gl_LINE_BIT and gl_ENABLE_BIT are attribute-group masks for GLPushAttrib
        /// and can be combined. For example, gl_LIST_BIT | gl_ENABLE_BIT = 131072 | 8192 = 139264.
        /// </summary>
        public static int gl_LIST_BIT = 131072;
        public static int gl_LINE_BIT = 4;
        public static int gl_ENABLE_BIT = 8192;
        public static int gl_CW = 2304;
        public static int gl_CCW = 2305;
        public static int gl_FRONT = 1028;
        public static int gl_BACK = 1029;
        public static int gl_FRONT_AND_BACK = 1032;
        public static int gl_POINT = 6912;
        public static int gl_LINE = 6913;
        public static int gl_FILL = 6914;
        public static int gl_RGB = 6407;
        public static int gl_RGBA = 6408;
        public static int gl_BGR_EXT = 32992;
        public static int gl_BGRA_EXT = 32993;
        public static int gl_ALPHA = 6406;
        public static int gl_UNSIGNED_INT = 5125;
        public static int gl_UNSIGNED_BYTE = 5121;
        public static int gl_LINEAR = 9729;
        public static int gl_TEXTURE_MAG_FILTER = 10240;
        public static int gl_TEXTURE_MIN_FILTER = 10241;
        public static int gl_RENDER = 7168;
        public static int gl_3D_COLOR = 1538;
        public static int gl_3D_COLOR_TEXTURE = 1539;
        public static int gl_INVALID_ENUM = 1280;
        public static int gl_INVALID_OPERATION = 1282;
        public static int gl_INVALID_VALUE = 1281;
        public static int gl_OUT_OF_MEMORY = 1285;
        public static int gl_STACK_OVERFLOW = 1283;
        public static int gl_STACK_UNDERFLOW = 1284;
        public static int gl_NO_ERROR = 0;
        public static int gl_FEEDBACK = 7169;
        public static int gl_LINE_RESET_TOKEN = 1799;
        public static int gl_LINE_TOKEN = 1794;
        public static int gl_PASS_THROUGH_TOKEN = 1792;
        public static int gl_POINT_TOKEN = 1793;
        public static int gl_POLYGON_TOKEN = 1795;
        public static int gl_TRUE = 1;
        public static int gl_FALSE = 0;
        public static int gl_LINEAR_MIPMAP_LINEAR = 9987;
        public static int gl_NEAREST_MIPMAP_NEAREST = 9984;
        public static int gl_LUMINANCE_ALPHA = 6410;
        public static int gl_RENDER_MODE = 3136;
        /// <summary>
        /// Light names are consecutive, so gl_LIGHT0 + i selects light i: 16384 + 3 = 16387, which
        /// equals gl_LIGHT3.
        /// </summary>
        public static int gl_LIGHT0 = 16384;
        public static int gl_LIGHT1 = 16385;
        public static int gl_LIGHT2 = 16386;
        public static int gl_LIGHT3 = 16387;
        public static int gl_LIGHT4 = 16388;
        public static int gl_LIGHT5 = 16389;
        public static int gl_LIGHT6 = 16390;
        public static int gl_AMBIENT = 4608;
        public static int gl_DIFFUSE = 4609;
        public static int gl_SPECULAR = 4610;
        public static int gl_POSITION = 4611;
        public static int gl_CONSTANT_ATTENUATION = 4615;
        public static int gl_LINEAR_ATTENUATION = 4616;
        public static int gl_QUADRATIC_ATTENUATION = 4617;
        public static int gl_VERSION = 7938;
        public static int gl_VENDOR = 7936;
        public static int gl_RENDERER = 7937;
        public static int gl_EXTENSIONS = 7939;
        /// <summary>
        /// These are attribute keys and flag bits of the WGL ARB context-creation extension. The
        /// two flag bits can be ORed, so debug plus forward-compatible is 1 | 2 = 3.
        /// </summary>
        public static int WGL_CONTEXT_MAJOR_VERSION_ARB = 8337;
        public static int WGL_CONTEXT_MINOR_VERSION_ARB = 8338;
        public static int WGL_CONTEXT_FLAGS_ARB = 8340;
        public static int WGL_CONTEXT_DEBUG_BIT_ARB = 1;
        public static int WGL_CONTEXT_FORWARD_COMPATIBLE_BIT_ARB = 2;

        // OpenGL functions
        public static void GLTranslated(double x, double y, double z)
        {
            // Each wrapper below is a single forwarding call. Where an int is cast to uint, the
            // cast is unchecked, so a negative argument reaches the native side as a large
            // unsigned value: -1 becomes 4294967295.
            OpenGL.NativeMethods.glTranslated(x, y, z);
        }

        public static void GLTranslatef(float x, float y, float z)
        {
            OpenGL.NativeMethods.glTranslatef(x, y, z);
        }

        public static void GLPushAttrib(int bit)
        {
            // Each push must be matched by a GLPopAttrib on the same context. Pushing past the
            // stack depth leaves gl_STACK_OVERFLOW for GLGetError, and popping an empty stack
            // leaves gl_STACK_UNDERFLOW.
            OpenGL.NativeMethods.glPushAttrib((uint)bit);
        }

        public static void GLPopAttrib()
        {
            OpenGL.NativeMethods.glPopAttrib();
        }

        public static void GLPushMatrix()
        {
            // Pushes and pops act on whichever matrix stack GLMatrixMode last selected, so a pop
            // must happen in the same matrix mode as its push.
            OpenGL.NativeMethods.glPushMatrix();
        }

        public static void GLPopMatrix()
        {
            OpenGL.NativeMethods.glPopMatrix();
        }

        public static void GLBegin(int mode)
        {
            // Only vertex attributes such as GLVertex, GLColor, GLNormal and GLTexCoord belong
            // between GLBegin and GLEnd. Calls like GLEnable inside the pair record
            // gl_INVALID_OPERATION.
            OpenGL.NativeMethods.glBegin((uint)mode);
        }

        public static void GLEnd()
        {
            OpenGL.NativeMethods.glEnd();
        }

        public static void GLColor4d(double r, double g, double b, double a)
        {
            OpenGL.NativeMethods.glColor4d(r, g, b, a);
        }

        public static void GLColor4f(float r, float g, float b, float a)
        {
            OpenGL.NativeMethods.glColor4f(r, g, b, a);
        }

        public static void GLColor3d(double r, double g, double b)
        {
            // The three-component colour forms set alpha to 1.0.
            OpenGL.NativeMethods.glColor3d(r, g, b);
        }

        public static void GLColor3f(float r, float g, float b)
        {
            OpenGL.NativeMethods.glColor3f(r, g, b);
        }

        public static void GLNormal3d(double x, double y, double z)
        {
            OpenGL.NativeMethods.glNormal3d(x, y, z);
        }

        public static void GLNormal3f(float x, float y, float z)
        {
            OpenGL.NativeMethods.glNormal3f(x, y, z);
        }

        public static void GLScaled(double x, double y, double z)
        {
            OpenGL.NativeMethods.glScaled(x, y, z);
        }

        public static void GLScalef(float x, float y, float z)
        {
            OpenGL.NativeMethods.glScalef(x, y, z);
        }

        public static void GLVertex3d(double x, double y, double z)
        {
            OpenGL.NativeMethods.glVertex3d(x, y, z);
        }

        public static void GLVertex3f(float x, float y, float z)
        {
            OpenGL.NativeMethods.glVertex3f(x, y, z);
        }

        public static void GLVertex2d(double x, double y)
        {
            // The two-component vertex forms set z to 0.
            OpenGL.NativeMethods.glVertex2d(x, y);
        }

        public static void GLVertex2f(float x, float y)
        {
            OpenGL.NativeMethods.glVertex2f(x, y);
        }

        public static void GLRotated(double angle, double x, double y, double z)
        {
            OpenGL.NativeMethods.glRotated(angle, x, y, z);
        }

        public static void GLRotatef(float angle, float x, float y, float z)
        {
            OpenGL.NativeMethods.glRotatef(angle, x, y, z);
        }

        public static void GLBlendFunc(int sfactor, int dfactor)
        {
            OpenGL.NativeMethods.glBlendFunc((uint)sfactor, (uint)dfactor);
        }

        public static void GLBindTexture(int target, uint texture)
        {
            // Texture names come from GLGenTextures, and binding 0 restores the default texture
            // for the target.
            OpenGL.NativeMethods.glBindTexture((uint)target, texture);
        }

        public static void GLPolygonMode(int face, int mode)
        {
            OpenGL.NativeMethods.glPolygonMode((uint)face, (uint)mode);
        }

        public static void GLEnable(int mode)
        {
            OpenGL.NativeMethods.glEnable((uint)mode);
        }

        public static void GLDisable(int mode)
        {
            OpenGL.NativeMethods.glDisable((uint)mode);
        }

        public static void GLTexCoord2d(double s, double t)
        {
            OpenGL.NativeMethods.glTexCoord2d(s, t);
        }

        public static void GLTexCoord2f(float s, float t)
        {
            OpenGL.NativeMethods.glTexCoord2f(s, t);
        }

        public static void GLClear(int mask)
        {
            OpenGL.NativeMethods.glClear((uint)mask);
        }

        public static void GLClearColor(float r, float g, float b, float a)
        {
            OpenGL.NativeMethods.glClearColor(r, g, b, a);
        }

        public static void GLClearDepth(double depth)
        {
            OpenGL.NativeMethods.glClearDepth(depth);
        }

        public static void GLDepthFunc(int func)
        {
            OpenGL.NativeMethods.glDepthFunc((uint)func);
        }

        public static void GLHint(int target, int mode)
        {
            OpenGL.NativeMethods.glHint((uint)target, (uint)mode);
        }

        public static void GLLineWidth(float width)
        {
            OpenGL.NativeMethods.glLineWidth(width);
        }

        public static void GLLoadIdentity()
        {
            OpenGL.NativeMethods.glLoadIdentity();
        }

        public static void GLMatrixMode(int mode)
        {
            OpenGL.NativeMethods.glMatrixMode((uint)mode);
        }

        public static void GLShadeModel(int mode)
        {
            OpenGL.NativeMethods.glShadeModel((uint)mode);
        }

        public static void GLViewport(int x, int y, int width, int height)
        {
            OpenGL.NativeMethods.glViewport(x, y, width, height);
        }

        public static void GLLightf(int light, int item, float param)
        {
            OpenGL.NativeMethods.glLightf((uint)light, (uint)item, param);
        }

        public static uint GLGenLists(int range)
        {
            // The returned name is the first of range consecutive list names, and 0 means none
            // could be reserved. For example, a return of 5 with range 3 reserves 5, 6 and 7.
            return OpenGL.NativeMethods.glGenLists(range);
        }

        public static void GLNewList(uint list, int mode)
        {
            // Recording runs until GLEndList, and lists can't be nested. gl_COMPILE only stores
            // the commands, while gl_COMPILE_AND_EXECUTE also runs them as they are recorded.
            OpenGL.NativeMethods.glNewList(list, (uint)mode);
        }

        public static void GLEndList()
        {
            OpenGL.NativeMethods.glEndList();
        }

        public static void GLCallList(uint list)
        {
            OpenGL.NativeMethods.glCallList(list);
        }

        public static void GLDeleteLists(uint list, int range)
        {
            // Deletes range names starting at list, so use the same first name and count that
            // GLGenLists produced.
            OpenGL.NativeMethods.glDeleteLists(list, range);
        }

        public static void GLListBase(uint _base)
        {
            OpenGL.NativeMethods.glListBase(_base);
        }

        public unsafe static void GLTexImage2D(int target, int level, int internalformat, int width, int height, int border, int format, int type, IntPtr pixels)
        {
            // The raw address is handed to GL unmanaged, so the caller must keep the memory valid
            // and unmoved for the duration of the call. It must hold width × height × bytes per
            // pixel: 64 × 64 with gl_RGBA and gl_UNSIGNED_BYTE is 16384 bytes. Passing IntPtr.Zero
            // allocates texture storage without uploading data.
            OpenGL.NativeMethods.glTexImage2D((uint)target, level, internalformat, width, height, border, (uint)format, (uint)type, pixels.ToPointer());
        }

        public static void GLTexParameteri(int target, int pname, int param)
        {
            OpenGL.NativeMethods.glTexParameteri((uint)target, (uint)pname, param);
        }

        public unsafe static void GLReadPixels(int x, int y, int width, int height, int format, int type, IntPtr pixels)
        {
            // The destination must hold width × height × components bytes, with each row padded to
            // GL's pack alignment. For example, 640 × 480 gl_RGB bytes is 921600 bytes, and 640 ×
            // 3 = 1920 needs no row padding at the default alignment of 4.
            OpenGL.NativeMethods.glReadPixels(x, y, width, height, (uint)format, (uint)type, pixels.ToPointer());
        }

        public static void GLDepthMask(int flag)
        {
            // The int is truncated to its low byte, so pass gl_TRUE or gl_FALSE. A value like 256
            // would become 0 and turn depth writes off.
            OpenGL.NativeMethods.glDepthMask((byte)flag);
        }

        public static void GLPassThrough(float token)
        {
            // In feedback mode this writes gl_PASS_THROUGH_TOKEN followed by token into the
            // buffer, which marks positions in the output. It has no effect in other render modes.
            OpenGL.NativeMethods.glPassThrough(token);
        }

        public static void GLFinish()
        {
            OpenGL.NativeMethods.glFinish();
        }

        public static int GLGetError()
        {
            // Each call returns and clears one recorded error flag, so checking for a clean state
            // means calling until it returns gl_NO_ERROR.
            return (int)OpenGL.NativeMethods.glGetError();
        }

        public static void GLOrtho(double left, double right, double bottom, double top, double zNear, double zFar)
        {
            OpenGL.NativeMethods.glOrtho(left, right, bottom, top, zNear, zFar);
        }

        public static int GLRenderMode(int mode)
        {
            // The native switch happens before the buffer is unpinned, so GL has stopped writing
            // into the array before the garbage collector may move it. On leaving gl_FEEDBACK, the
            // result is the number of values written, or negative if the buffer overflowed.
            int result = OpenGL.NativeMethods.glRenderMode((uint)mode);
            // Switching to gl_FEEDBACK again keeps the existing pin, because GL may still write
            // into that buffer.
            if (mode != gl_FEEDBACK && _feedbackBuffer.IsAllocated)
            {
                _feedbackBuffer.Free();
            }
            return result;
        }

        /// <summary>
        /// This field is shared by all feedback calls. A default handle reports IsAllocated false,
        /// so the first GLRenderMode or GLFeedbackBuffer call has nothing to free.
        /// </summary>
        private static GCHandle _feedbackBuffer;

        public unsafe static void GLFeedbackBuffer(int size, int type, float[] buffer)
        {
            // GL writes into the buffer while in feedback mode, so it stays pinned until
            // GLRenderMode leaves gl_FEEDBACK.
            if (_feedbackBuffer.IsAllocated)
            {
                // Releasing the previous pin first stops handles from piling up when the buffer is
                // replaced before leaving feedback mode.
                _feedbackBuffer.Free();
            }
            _feedbackBuffer = GCHandle.Alloc(buffer, GCHandleType.Pinned);
            // size is counted in floats and should not exceed buffer.Length, because GL writes
            // through this raw address with no bounds check of its own.
            OpenGL.NativeMethods.glFeedbackBuffer(size, (uint)type, (float*)_feedbackBuffer.AddrOfPinnedObject());
        }

        public unsafe static void GLGenTextures(int n, uint[] textures)
        {
            // The array is pinned only while the native call runs. It must have at least n
            // elements, and an empty or null array gives a null pointer.
            fixed (uint* p = textures)
            {
                OpenGL.NativeMethods.glGenTextures(n, p);
            }
        }

        public unsafe static void GLDeleteTextures(int n, uint[] textures)
        {
            fixed (uint* p = textures)
            {
                OpenGL.NativeMethods.glDeleteTextures(n, p);
            }
        }

        public unsafe static void GLGetIntegerv(int pname, int[] data)
        {
            fixed (int* p = data)
            {
                // data must be large enough for everything pname returns. For example, gl_VIEWPORT
                // writes 4 ints (x, y, width, height), and with GLGetDoublev gl_MODELVIEW_MATRIX
                // writes 16 doubles.
                OpenGL.NativeMethods.glGetIntegerv((uint)pname, p);
            }
        }

        public unsafe static void GLGetDoublev(int pname, double[] data)
        {
            fixed (double* p = data)
            {
                OpenGL.NativeMethods.glGetDoublev((uint)pname, p);
            }
        }

        public unsafe static void GLLightfv(int light, int pname, float[] param)
        {
            fixed (float* p = param)
            {
                // gl_POSITION and the colour parameters read 4 floats. For a position, a fourth
                // component of 0 makes the light directional.
                OpenGL.NativeMethods.glLightfv((uint)light, (uint)pname, p);
            }
        }

        public static void GLFrontFace(int mode)
        {
            OpenGL.NativeMethods.glFrontFace((uint)mode);
        }

        public unsafe static string GLGetString(int mode)
        {
            // glGetString returns a null-terminated byte string owned by GL. new string copies it
            // into a managed string, so nothing has to be freed afterwards.
            return new string((sbyte*)OpenGL.NativeMethods.glGetString((uint)mode));
        }
    }

    /// <summary>
    /// Holds one point as three public doubles, set once by the constructor and writable
    /// afterwards.
    /// </summary>
    public class TessPoint
    {
        public double x;
        public double y;
        public double z;

        public TessPoint(double xIn, double yIn, double zIn)
        {
            x = xIn;
            y = yIn;
            z = zIn;
        }
    }
}
