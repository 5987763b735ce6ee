using System;
using System.Reflection;
using BranoMex.Hydra.Internal;
using BranoMex.Hydra.CrossPlatform;

namespace BranoMex.Hydra
{
    /// <summary>
    /// Loaded no-native (.NET) Hydra module.
    /// </summary>
	public class LoadedManagedModule : LoadedModule
	{
        #region Private fields

        /// <summary>
        /// .NET module controller.
        /// </summary>
        private ModuleController fModuleController;

        /// <summary>
        /// Assembly which represents the module.
        /// </summary>
        private Assembly fAssembly;

        /// <summary>
        /// Internal app domain (managed only).
        /// </summary>
        private AppDomain fAppDomain;

        /// <summary>
        /// Module file name.
        /// </summary>
        private string fFileName;

        #endregion
        
        #region Constructors

        /// <summary>
        /// Scans public, concrete types; the first ModuleController subclass found becomes the
        /// controller, and every type marked with PluginAttribute becomes a plugin.
        /// </summary>
        private void Initialize()
		{
			// load all plugins and module controller
			foreach (System.Type t in fAssembly.GetTypes())
			{
				if (t.IsPublic && !t.IsAbstract)
				{
					// Only the first controller type is instantiated; any later ones are ignored.
					if (fModuleController == null && t.IsSubclassOf(typeof(ModuleController))) 
						fModuleController = (ModuleController)Activator.CreateInstance(t);
					if (t.GetCustomAttributes(typeof(PluginAttribute), true).Length > 0)
					{
						fPlugins.Add(new ManagedPluginDescriptor(this, t));
					}
				}
			}
		}

        /// <summary>
        /// Loads managed module.
        /// </summary>
        /// <param name="filename">Module file name.</param>
        public LoadedManagedModule(String filename)
		{
			// LoadFrom resolves dependencies relative to the file's location; FileName stays null
			// for the byte array and Assembly constructors.
			fAssembly = Assembly.LoadFrom(filename);
            fFileName = filename;

			Initialize();
		}

        /// <summary>
        /// Loads managed module into internal app domain.
        /// </summary>
        /// <param name="filename">Module file name.</param>
        /// <param name="appDomain">Internal app domain.</param>
        public LoadedManagedModule(String filename, AppDomain appDomain)
            : this(filename)
        {
            // The domain is kept only so UnloadModule can unload it later; loading itself already
            // happened in the chained constructor.
            fAppDomain = appDomain;
        }

        /// <summary>
        /// Loads managed module from assembly.
        /// </summary>
        /// <param name="aAssembly">Assembly which represents the module.</param>
        public LoadedManagedModule(byte[] aAssembly)
		{
			// Loading from bytes gives an assembly with no file location, so FileName remains
			// null.
			fAssembly = Assembly.Load(aAssembly);

			Initialize();
		}

        /// <summary>
        /// Loads managed module from assembly.
        /// </summary>
        /// <param name="aAssembly">Assembly which represents the module.</param>
        public LoadedManagedModule(Assembly aAssembly)
		{
			fAssembly = aAssembly;

			Initialize();
		}

        #endregion

        #region LoadedModule Members

        /// <summary>
        /// Creates a new plugin instance.
        /// </summary>
        /// <param name="pluginDescriptor">Plugin descriptor.</param>
        /// <returns>New plugin instance.</returns>
        public override IHYCrossPlatformPlugin CreateInstance(PluginDescriptor pluginDescriptor)
        {
            // Activator wraps constructor exceptions in TargetInvocationException; the inner
            // exception is rethrown so callers see the plugin's own error, though its stack trace
            // is reset.
            try
            {
                return (IHYCrossPlatformPlugin)Activator.CreateInstance(((ManagedPluginDescriptor)pluginDescriptor).Type);
            }
            catch (TargetInvocationException ex)
            {
                throw ex.InnerException;
            }
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Module controller. Can be null.
        /// </summary>
        public override IHYCrossPlatformModuleController ModuleController
        {
            get { return fModuleController; }
        }

        /// <summary>
        /// Assembly which represent current module.
        /// </summary>
        public Assembly Assembly
        {
            get { return fAssembly; }
        }

        /// <summary>
        /// Internal app domain (only for managed modules).
        /// </summary>
        public AppDomain AppDomain
        {
            get { return fAppDomain; }
        }

        /// <summary>
        /// Module name.
        /// </summary>
        public override string Name
        {
            // The name comes from the assembly identity, not the file name.
            get { return fAssembly.GetName().Name; }
        }

        /// <summary>
        /// Module file name.
        /// </summary>
        public override string FileName
        {
            get { return fFileName; }
        }

        #endregion
    }
}
