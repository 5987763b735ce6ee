/*
 * Defines structs that mirror JNI native layouts: the VM start-up arguments with their unmanaged
 * option array, and the JValue union used for method arguments.
 */
#pragma warning disable 1591
using System;
using System.Runtime.InteropServices;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra.Host.Java
{
    [StructLayout(LayoutKind.Sequential)]
    internal struct JavaVMInitArgs
    {
        public Int32 Version;
        /// <summary>
        /// Under the JNI layout, this holds the number of JavaVMOption elements that Options points
        /// to.
        /// </summary>
        public Int32 NOptions;

        public unsafe JavaVMOption* Options;
        public Boolean IgnoreUnrecognized;
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct JavaVMOption
    {
        public IntPtr OptionString;
        public IntPtr ExtraInfo;
    }

    /// <summary>
    /// Every field sits at offset 0, so writing one overwrites the others. The reader must use the
    /// member that matches the Java type of the slot, for example i for an int and l for a
    /// reference.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    public struct JValue
    {
        [FieldOffset(0)]
        public Boolean z;

        [FieldOffset(0)]
        public Byte b;

        [FieldOffset(0)]
        public UInt16 c;

        [FieldOffset(0)]
        public Int16 s;

        [FieldOffset(0)]
        public Int32 i;

        [FieldOffset(0)]
        public Int64 j;

        [FieldOffset(0)]
        public Single f;

        [FieldOffset(0)]
        public Double d;

        [FieldOffset(0)]
        public IntPtr l;
    }
}
#pragma warning restore 1591
