/*
 * Declares the Java host contract. It joins reflection, reference and exception handling, and
 * value conversion, and adds loading a JAR's class descriptions or its classes by file name.
 */
#pragma warning disable 1591
using System;
using System.Collections.Generic;

namespace BranoMex.Hydra.Host.Java
{
    public interface IJavaBridge : IJavaReflection, IJavaFrameManager, IJavaValueConverters
    {
        IList<IJarClassDescriptor> LoadJarDescription(String filename);
        void LoadJarClasses(String filename);
    }

    /// <summary>
    /// Read-only data for one class entry; LoadJarDescription returns a list of these.
    /// </summary>
    public interface IJarClassDescriptor
    {
        String Name { get; }
        String Description { get; }
        String UserData { get; }
        Int32 MajorVersion { get; }
        Int32 MinorVersion { get; }
        String ClassName { get; }
    }
}
#pragma warning restore 1591
