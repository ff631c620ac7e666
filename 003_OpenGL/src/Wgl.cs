/*
 * Wraps WGL context creation, activation and deletion, taking and returning handles as IntPtr.
 */
using System;
using System.Runtime.InteropServices;

namespace OpenGL
{
    public class Wgl
	{
		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe static bool WGLMakeCurrent(IntPtr hdc, IntPtr hdrc)
        {
            // The native result is turned into a bool by comparing it with zero, so any non-zero
            // result counts as success.
            return OpenGL.NativeMethods.wglMakeCurrent((HDC__*)hdc.ToPointer(), (HGLRC__*)hdrc.ToPointer()) != 0;
		}
			
		public unsafe static IntPtr WGLCreateContext(IntPtr device_context)
        {
            return (IntPtr)OpenGL.NativeMethods.wglCreateContext((HDC__*)device_context.ToPointer());
        }
			
		public unsafe static void WGLDeleteContext(IntPtr rendering_context)
        {
            OpenGL.NativeMethods.wglDeleteContext((HGLRC__*)rendering_context.ToPointer());
        }
	}
}
