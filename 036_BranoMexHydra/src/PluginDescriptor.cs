using System;

namespace BranoMex.Hydra
{
    /// <summary>
	/// Base class for plugin description. Plugin descriptor is not
	/// tied to an instance and module domain.
	/// </summary>
    public abstract class PluginDescriptor : MarshalByRefObject
	{
        #region Private Fields

        private readonly LoadedModule fModule;

        #endregion

        #region IPluginInfo Members

        /// <summary>
        /// Called to check if the plugin implements specific interface.
        /// </summary>
        /// <param name="interface">Interface type.</param>
        /// <returns>True if interface is implemented; False if the interface is not implemented.</returns>
        public abstract bool CheckPluginInterface(Type @interface);

        /// <summary>
        /// Called to check if the plugin has specific attribute.
        /// </summary>
        /// <param name="attribute">Attribute type.</param>
        /// <param name="inherited">If it's true, the plugin should check if attribute is inherited. Otherwise it must be ignored.</param>
        /// <returns>True if attribute is present.</returns>
        public abstract bool CheckPluginAttribute(Type attribute, bool inherited);

        /// <summary>
        /// Called to check if the plugin is compatible with the host.
        /// </summary>
        /// <param name="type">Host type.</param>
        /// <returns>True if the plugin is compatible; False otherwise.</returns>
        public abstract bool CheckPluginType(string type);

        /// <summary>
        /// Name of the plugin.
        /// </summary>
        public abstract string Name
        {
            get;
        }

        /// <summary>
        /// User data of the plugin.
        /// </summary>
        public abstract string UserData
        {
            get;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// The owning module is fixed at construction and is what CreateInstance is dispatched to.
        /// </summary>
        protected PluginDescriptor(LoadedModule loadedModule)
        {
            fModule = loadedModule;
        }
        
        #endregion
        
        #region Public Methods

        /// <summary>
        /// Inspects the plugin if it has the specified attribute.
        /// </summary>
        /// <param name="attribute">Attribute's class type.</param>
        /// <returns>True if serarched attribute is present; False otherwise.</returns>
        public bool CheckPluginAttribute(Type attribute)
        {
            // With no flag given, inherited attributes are included in the check.
            return CheckPluginAttribute(attribute, true);
        }

        /// <summary>
        /// Forces plugin descriptor to release all external references.
        /// </summary>
        public virtual void Release()
        {
        }

        /// <summary>
        /// Returns textual representation of the plugin descriptor.
        /// </summary>
        /// <returns>Name of the plugin.</returns>
        public override string ToString()
        {
            // ToString returns the plugin name, so lists and combo boxes show the name.
            return this.Name;
        }

        #endregion
        
        #region Public properties

        /// <summary>
        /// Owner module of the plugin.
        /// </summary>
        public LoadedModule Module
        {
            get { return fModule; }
        }

        /// <summary>
        /// Virtual property. Major version of the plugin.
        /// </summary>
        public virtual int MajorVersion
        {
            // Defaults apply to descriptors that carry no version: 1.0, with an empty description
            // and an empty privilege.
            get { return 1; }
        }

        /// <summary>
        /// Virtual property. Minor version of the plugin.
        /// </summary>
        public virtual int MinorVersion
        {
            get { return 0; }
        }

        /// <summary>
        /// Virtual property. Description of the plugin.
        /// </summary>
        public virtual string Description
        {
            get { return ""; }
        }

        /// <summary>
        /// Virtual property. Required privilege to use the plugin.
        /// </summary>
        public virtual string RequiredPrivilege
        {
            get { return ""; }
        }
        #endregion
    }
}
