/*
 * Wraps a plugin descriptor object from a loaded FireMonkey module so it can act as a
 * PluginDescriptor. The constructor copies the name and user data right away. It copies version,
 * description and required privilege only when the object also implements the extended descriptor
 * interface. Interface and type checks go to the wrapped object each time they are called, and
 * attribute checks always return false. Release frees the COM object behind the wrapper.
 */
using System;
using ComTypes = System.Runtime.InteropServices.ComTypes;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra
{
    public class FireMonkeyPluginDescriptor : PluginDescriptor
    {
        #region Implementation

        private string fName;
        private string fUserData;
        private int fMajorVersion;
        private int fMinorVersion;
        private string fDescription;
        private string fRequiredPrivilege;
        /// <summary>
        /// Kept after construction so that CheckPluginInterface, CheckPluginType and Release can
        /// call through it; because it is readonly, Release does not clear it.
        /// </summary>
        private readonly IHYCrossPlatformPluginDescriptor fUnmanagedPluginDescriptor;

        #endregion

        #region Construction

        internal FireMonkeyPluginDescriptor(
            LoadedFiremonkeyModule loadedModule,
            IHYCrossPlatformPluginDescriptor unmanagedPluginDescriptor)
            :
            base(loadedModule)
        {
            this.fName = unmanagedPluginDescriptor.Name;
            this.fUserData = unmanagedPluginDescriptor.UserData;
            this.fUnmanagedPluginDescriptor = unmanagedPluginDescriptor;

            // For a descriptor without the extended interface, MajorVersion and MinorVersion stay
            // 0, and Description and RequiredPrivilege stay null.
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
            // The managed Type is reduced to its GUID, and the wrapped descriptor compares only
            // that value, so a managed interface matches only when its GUID equals the id the
            // plugin checks against.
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
            return this.fUnmanagedPluginDescriptor.CheckPluginType(type);
        }

        public override void Release()
        {
            // FinalReleaseComObject drops every runtime-callable-wrapper reference at once, so no
            // later call may go through the descriptor. Implementations that are not COM objects
            // are left untouched.
            if (this.fUnmanagedPluginDescriptor != null && 
                System.Runtime.InteropServices.Marshal.IsComObject(this.fUnmanagedPluginDescriptor))
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(this.fUnmanagedPluginDescriptor);
            }
        }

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
        /// Returns the same reference even after Release, because the field is never cleared.
        /// </summary>
        public IHYCrossPlatformPluginDescriptor UnmanagedPluginDescriptor
        {
            get { return this.fUnmanagedPluginDescriptor; }
        }

        #endregion
        #endregion
    }
}
