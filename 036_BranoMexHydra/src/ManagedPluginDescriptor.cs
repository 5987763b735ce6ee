/*
 * Describes a plugin written as a .NET type, reading its metadata through reflection. The
 * constructor runs LoadPluginInfo once. It uses the first PluginAttribute on the type with any
 * text set, and falls back to the type's full name and empty strings. Versions come from the
 * assembly unless the attribute supplies its own. The check methods then inspect the stored Type
 * directly: its interfaces, its attributes, and attributes derived from PluginTypeAttribute,
 * matched by class name.
 */
using System;
using System.Reflection;

namespace BranoMex.Hydra
{
    public class ManagedPluginDescriptor : PluginDescriptor
    {
        #region Implementation

        private string fName;
        private string fUserData;
        private string fDescription;
        private int fMajorVersion;
        private int fMinorVersion;
        private string fRequiredPrivilege;
        private Type fType;

        private void LoadPluginInfo(Type pluginType)
        {
            PluginAttribute info = null;

            // Get plugin information
            object[] infoAttributes = pluginType.GetCustomAttributes(typeof(PluginAttribute), false);
            // Only attributes declared on the type itself are read, since inherit is false. The
            // first one with a Name, Description or UserData wins, and later ones are ignored.
            if (infoAttributes != null)
            {
                for (int i = 0; i < infoAttributes.Length; i++)
                {
                    PluginAttribute attribute = (PluginAttribute)infoAttributes[i];

                    // Ignore (continue to next attribute)
                    // if the Name, Description and UserData are all null/empty...
                    if (!(String.IsNullOrEmpty(attribute.Name) &&
                          String.IsNullOrEmpty(attribute.Description) &&
                          String.IsNullOrEmpty(attribute.UserData)))
                    {
                        // Found the attribute!
                        info = attribute;
                        break;
                    }
                }
            }

            // Fill in properties
            this.fType = pluginType;
            this.fMajorVersion = pluginType.Assembly.GetName().Version.Major;
            this.fMinorVersion = pluginType.Assembly.GetName().Version.Minor;
            if (info != null)
            {
                // An attribute that sets only Description still yields the type's full name as
                // Name.
                this.fName = !string.IsNullOrEmpty(info.Name) ? info.Name : pluginType.FullName;
                this.fUserData = info.UserData ?? "";
                this.fDescription = info.Description ?? "";
                this.fRequiredPrivilege = info.RequiredPrivilege ?? "";

                // Override version information if present
                if (info.MajorVersion > 0 || info.MinorVersion > 0)
                {
                    // A nonzero value in either field replaces both fields. For example,
                    // MajorVersion 3 with MinorVersion 0 gives 3.0 whatever the assembly version,
                    // while 0 and 0 keep the assembly version.
                    this.fMajorVersion = info.MajorVersion;
                    this.fMinorVersion = info.MinorVersion;
                }
            }
            else
            {
                this.fName = pluginType.FullName;
                this.fUserData = "";
                this.fDescription = "";
                this.fRequiredPrivilege = "";
            }
        }
        #endregion

        #region Construction
        internal ManagedPluginDescriptor(
            LoadedModule loadedModule,
            Type pluginType)
            :
            base(loadedModule)
        {
            LoadPluginInfo(pluginType);
        }
        #endregion

        #region Public

        #region PluginDescriptor Members

        public override bool CheckPluginInterface(Type _interface)
        {
            // GetInterfaces also lists interfaces inherited from base types and other interfaces;
            // a match needs exact Type equality.
            Type[] interfaces = this.Type.GetInterfaces();
            if (interfaces != null)
            {
                for (int i = 0; i < interfaces.Length; i++)
                {
                    Type i1 = interfaces[i];
                    if (i1 == _interface)
                        return true;
                }
            }

            return false;
        }

        public override bool CheckPluginAttribute(Type attribute, bool inherited)
        {
            // The inherited flag is passed straight to reflection, and one matching instance is
            // enough.
            object[] attributes = this.Type.GetCustomAttributes(attribute, inherited);
            return (attributes != null && attributes.Length > 0);
        }

        public override bool CheckPluginType(string type)
        {
            // The comparison ignores case; a null type throws NullReferenceException here.
            type = type.ToLowerInvariant();

            // Loop through all plugin type attributes and look for a match
            object[] pluginTypes = this.Type.GetCustomAttributes(typeof(PluginTypeAttribute), false);
            if (pluginTypes != null)
            {
                for (int i = 0; i < pluginTypes.Length; i++)
                {
                    Attribute attr = (Attribute)pluginTypes[i];
                    string tmp = attr.GetType().Name.ToLowerInvariant();
                    if (tmp.EndsWith("attribute")) {
                        // Strips the 9-character "attribute" suffix, so a class named XyzAttribute
                        // matches "xyz" or "XYZ".
                        tmp = tmp.Substring(0, tmp.Length - 9);
                    }
                    if (tmp == type)
                        return true;
                }
            }
            return false;
        }
        #endregion

        #region PluginDescriptor Properties
        public override string Name
        {
            get { return this.fName; }
        }

        public override string Description
        {
            get { return this.fDescription; }
        }

        public override string UserData
        {
            get { return this.fUserData; }
        }

        public override string RequiredPrivilege
        {
            get { return this.fRequiredPrivilege; }
        }

        public override int MajorVersion
        {
            get { return this.fMajorVersion; }
        }

        public override int MinorVersion
        {
            get { return this.fMinorVersion; }
        }


        public Type Type
        {
            get { return this.fType; }
        }
        #endregion
        #endregion
    }
}
