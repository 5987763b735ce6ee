/*
 * Presents a descriptor from a native module, reached through the cross-platform descriptor
 * interface, as a PluginDescriptor. Name and user data are always copied at construction. Version,
 * description and required privilege are copied only from descriptors that also implement the
 * extended interface. Interface and type queries go to the native object when they are called,
 * attribute queries return false, and Release frees the COM object.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra
{
    public class UnmanagedPluginDescriptor : PluginDescriptor
    {
        #region Implementation

        private string fName;
        private string fUserData;
        private int fMajorVersion;
        private int fMinorVersion;
        private string fDescription;
        private string fRequiredPrivilege;
        /// <summary>
        /// Retained for call-time queries and for Release.
        /// </summary>
        private readonly IHYCrossPlatformPluginDescriptor fUnmanagedPluginDescriptor;

        #endregion

        #region Construction

        internal UnmanagedPluginDescriptor(
            LoadedUnmanagedModule loadedModule,
            IHYCrossPlatformPluginDescriptor unmanagedPluginDescriptor)
            :
            base(loadedModule)
        {
            this.fUnmanagedPluginDescriptor = unmanagedPluginDescriptor;
            this.fName = unmanagedPluginDescriptor.Name;
            this.fUserData = unmanagedPluginDescriptor.UserData;
            // Without the extended interface, the versions stay 0 and Description and
            // RequiredPrivilege stay null, unlike ManagedPluginDescriptor, which uses empty
            // strings.
            if (unmanagedPluginDescriptor is IHYCrossPlatformPluginDescriptorEx)
            {
                var UnmanagedPluginDescriptorEx = (IHYCrossPlatformPluginDescriptorEx)unmanagedPluginDescriptor;

                this.fMajorVersion = UnmanagedPluginDescriptorEx.MajorVersion;
                this.fMinorVersion = UnmanagedPluginDescriptorEx.MinorVersion;
                this.fDescription = UnmanagedPluginDescriptorEx.Description;
                this.fRequiredPrivilege = UnmanagedPluginDescriptorEx.RequiredPrivilege;
            }
        }
        #endregion

        #region Public

        #region PluginDescriptor Members

        public override bool CheckPluginInterface(Type _interface)
        {
            // Only the interface's GUID crosses to the native side, and it is passed by reference
            // as the interface requires.
            Guid interfaceId = _interface.GUID;

            return this.fUnmanagedPluginDescriptor.CheckPluginInterface(ref interfaceId);
        }

        public override bool CheckPluginAttribute(Type attribute, bool inherited)
        {
            // Attributes cannot be checked for unmanaged plugins
            return false;
        }

        public override bool CheckPluginType(string type)
        {
            // The type string is passed unchanged; any case handling is left to the native
            // descriptor.
            return this.fUnmanagedPluginDescriptor.CheckPluginType(type);
        }

        public override void Release()
        {
            // FinalReleaseComObject releases all wrapper references at once, so the descriptor
            // must not be used afterwards; objects that are not COM objects are skipped.
            if (this.fUnmanagedPluginDescriptor != null && System.Runtime.InteropServices.Marshal.IsComObject(this.fUnmanagedPluginDescriptor))
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(this.fUnmanagedPluginDescriptor);
            }
        }
        #endregion

        #region Public Properties
        public override string Name
        {
            get { return this.fName; }
        }

        public override string UserData
        {
            get { return this.fUserData; }
        }

        public override int MajorVersion
        {
            get { return this.fMajorVersion; }
        }

        public override int MinorVersion
        {
            get { return this.fMinorVersion; }
        }

        public override string Description
        {
            get { return this.fDescription; }
        }

        public override string RequiredPrivilege
        {
            get { return this.fRequiredPrivilege; }
        }


        /// <summary>
        /// Still returns the released reference after Release, since the field is never cleared.
        /// </summary>
        public IHYCrossPlatformPluginDescriptor UnmanagedDescriptor
        {
            get { return this.fUnmanagedPluginDescriptor; }
        }
        #endregion
        #endregion
    }
}
