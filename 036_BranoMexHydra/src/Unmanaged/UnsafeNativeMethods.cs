/*
 * Loads and frees Win32 modules through kernel32 P/Invoke. It turns an exported function pointer
 * into the UnmanagedEntryPoint delegate, and calling that delegate fills in the module's
 * cross-platform interface.
 */
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra.Unmanaged
{
    internal static class UnsafeNativeMethods
    {
        [DllImport("kernel32", SetLastError = true, CharSet = CharSet.Unicode)]
        public static extern IntPtr LoadLibrary(string fileName);

        [DllImport("kernel32", SetLastError = true)]
        public static extern bool FreeLibrary(IntPtr module);

        /// <summary>
        /// EntryPoint binds this to the GetProcAddress export. CharSet.Ansi matters because that
        /// function only accepts an ANSI name, and the rename lets the wrapper below keep the name
        /// GetProcAddress.
        /// </summary>
        [DllImport("kernel32", EntryPoint = "GetProcAddress", SetLastError = true, CharSet = CharSet.Ansi)]
        public static extern IntPtr GetProcAddressInt(IntPtr module, string procName);

        /// <summary>The module's entry point as a delegate, or null when it does not export it.</summary>
        public static UnmanagedEntryPoint GetProcAddress(IntPtr module, string procName)
        {
            IntPtr p = GetProcAddressInt(module, procName);
            return p == IntPtr.Zero ? null : (UnmanagedEntryPoint)Marshal.GetDelegateForFunctionPointer(p, typeof(UnmanagedEntryPoint));
        }

        public static IHYCrossPlatformModule CallUnmanagedEntryPoint(IntPtr entryPoint)
        {
            IHYCrossPlatformModule module;
            ((UnmanagedEntryPoint)Marshal.GetDelegateForFunctionPointer(entryPoint, typeof(UnmanagedEntryPoint)))(out module);
            return module;
        }
    }
}
