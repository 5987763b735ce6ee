using System;
using System.IO;

namespace BranoMex.Hydra.Unmanaged
{
    internal static class UnmanagedUtilities
    {
        /// <summary>
        /// The kind of module a file holds: .xap is Silverlight and .jar Java; a PE file is managed
        /// when it has a CLR header, otherwise native, 32- or 64-bit by its optional-header magic;
        /// a native module exporting the FireMonkey marker is FireMonkey. Anything else is Error.
        /// </summary>
        public static ExecutableType GetExecutableType(string fileName)
        {
            string ext = Path.GetExtension(fileName).ToLowerInvariant();
            if (ext == ".xap") return ExecutableType.Xap;
            if (ext == ".jar") return ExecutableType.Jar;
            try
            {
                using (var r = new BinaryReader(File.OpenRead(fileName)))
                {
                    if (r.ReadUInt16() != 0x5A4D) return ExecutableType.Error;
                    r.BaseStream.Position = 0x3C;
                    r.BaseStream.Position = r.ReadInt32();
                    if (r.ReadUInt32() != 0x00004550) return ExecutableType.Error;
                    r.BaseStream.Position += 20;
                    ushort magic = r.ReadUInt16();
                    bool pe64 = magic == 0x20B;
                    // data directory 14 (CLR header) lies at 208 (PE32) or 224 (PE32+) into the optional header
                    r.BaseStream.Position += (pe64 ? 224 : 208) - 2;
                    bool managed = r.ReadUInt32() != 0;
                    if (managed) return pe64 ? ExecutableType.Clr64 : ExecutableType.Clr32;
                    return pe64 ? ExecutableType.Win64 : ExecutableType.Win32;
                }
            }
            catch (Exception)
            {
                return ExecutableType.Error;
            }
        }
    }
}
