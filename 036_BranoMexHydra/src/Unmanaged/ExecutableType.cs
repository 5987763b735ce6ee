/*
 * Enumerates the executable kinds the host distinguishes, with HY_-prefixed aliases. It also
 * declares delegate shapes for a window procedure and for an unmanaged entry point that returns a
 * module through an out parameter.
 */
#pragma warning disable 1591
using System;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra.Unmanaged
{
	internal enum ExecutableType
    {
		Error = 0,
		Win32 = 1,
		Win64 = 2,
		Clr32 = 3,
		Clr64 = 4,
		Fmx = 5,
		Xap = 6,
		Jar = 7,
		/// <summary>
		/// Aliases reuse the values above, so HY_EXECUTABLE_TYPE_NATIVE_EXE equals Win64 (2) and
		/// compares equal to it.
		/// </summary>
		HY_EXECUTABLE_TYPE_NATIVE_DLL = Win32, HY_EXECUTABLE_TYPE_NATIVE_EXE = Win64, HY_EXECUTABLE_TYPE_MANAGED_DLL = Clr32, HY_EXECUTABLE_TYPE_MANAGED_EXE = Clr64,
		HY_EXECUTABLE_TYPE_FIREMONKEY = Fmx, HY_EXECUTABLE_TYPE_SILVERLIGHT = Xap, HY_EXECUTABLE_TYPE_JAVA = Jar
    }

	internal delegate int Win32WndProc(IntPtr hWnd, int Msg, int wParam, int lParam);

	internal unsafe delegate void UnmanagedEntryPoint(out IHYCrossPlatformModule x);
}
#pragma warning restore 1591
