/*
 * Wraps GLU helpers for perspective setup, camera placement, mipmap building and coordinate
 * projection. Each one forwards to OpenGL.NativeMethods. The projection methods pin their array
 * arguments only for the call and return results through single-element output arrays.
 */
using System;

namespace OpenGL
{
    public class GLU
    {
        public static void GLUPerspective(double fovy, double aspect, double zNear, double zFar)
        {
            OpenGL.NativeMethods.gluPerspective(fovy, aspect, zNear, zFar);
        }

        public static void GLULookAt(double eye_x, double eye_y, double eye_z, double center_x, double center_y, double center_z, double up_x, double up_y, double up_z)
        {
            OpenGL.NativeMethods.gluLookAt(eye_x, eye_y, eye_z, center_x, center_y, center_z, up_x, up_y, up_z);
        }
        public unsafe static void GLUBuild2DMipmaps(int target, int components, int width, int height, int format, int type, IntPtr pixels)
        {
            // Like GLTexImage2D, the pixel memory must stay valid and unmoved while this runs.
            OpenGL.NativeMethods.gluBuild2DMipmaps((uint)target, components, width, height, (uint)format, (uint)type, pixels.ToPointer());
        }

        public unsafe static void GLUProject(double objX, double objY, double objZ, double[] model, double[] proj, int[] view, double[] winX, double[] winY, double[] winZ)
        {
            // model and proj need 16 elements and view needs 4, as filled by GL.GLGetDoublev and
            // GL.GLGetIntegerv. Results land in winX[0], winY[0] and winZ[0].
            fixed (double* m = model, p = proj, x = winX, y = winY, z = winZ)
            fixed (int* v = view)
            {
                OpenGL.NativeMethods.gluProject(objX, objY, objZ, m, p, v, x, y, z);
            }
        }

        public unsafe static void GLUUnProject(double winX, double winY, double winZ, double[] model, double[] proj, int[] view, double[] objX, double[] objY, double[] objZ)
        {
            // This is the inverse of GLUProject: window coordinates go in, and the object-space
            // point comes back through objX[0], objY[0] and objZ[0].
            fixed (double* m = model, p = proj, x = objX, y = objY, z = objZ)
            fixed (int* v = view)
            {
                OpenGL.NativeMethods.gluUnProject(winX, winY, winZ, m, p, v, x, y, z);
            }
        }
    }
}
