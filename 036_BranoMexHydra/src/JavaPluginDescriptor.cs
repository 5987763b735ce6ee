/*
 * Describes one plugin class found in a Java jar. It stores the name, description, user data,
 * version numbers and Java class name supplied by LoadedJavaModule and returns them through the
 * PluginDescriptor properties. The interface, attribute and type checks all return false, so a
 * filter based on them never matches a Java plugin.
 */
using System;
using BranoMex.Hydra.Host.Java;

namespace BranoMex.Hydra
{
    internal sealed class JavaPluginDescriptor : PluginDescriptor
    {
        private readonly string fName;
        private readonly string fUserData;
        private readonly int fMajorVersion;
        private readonly int fMinorVersion;
        private readonly string fDescription;
        /// <summary>
        /// Java class name as read from the jar description; LoadedJavaModule.CreateInstance passes
        /// it to the bridge's GetClassId and to its wrapper-type lookup.
        /// </summary>
        private readonly string fPluginClass;

        public JavaPluginDescriptor(string name, string description, string userData,
                                    int majorVersion, int minorVersion, string pluginClass,
                                    LoadedModule module)
            : base(module)
        {
            fName = name;
            fUserData = userData;
            fMajorVersion = majorVersion;
            fMinorVersion = minorVersion;
            fDescription = description;
            fPluginClass = pluginClass;
        }

        public override bool CheckPluginInterface(Type @interface)
        {
            return false;
        }

        public override bool CheckPluginAttribute(Type attribute, bool inherited)
        {
            return false;
        }

        public override bool CheckPluginType(string type)
        {
            return false;
        }

        public override string Name
        {
            get { return fName; }
        }

        public override string UserData
        {
            get { return fUserData; }
        }

        public override int MajorVersion
        {
            get { return fMajorVersion; }
        }

        public override int MinorVersion
        {
            get { return fMinorVersion; }
        }

        public override string Description
        {
            get { return fDescription; }
        }

        public string PluginClass
        {
            get { return fPluginClass; }
        }
    }
}
