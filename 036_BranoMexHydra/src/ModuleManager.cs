using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Reflection;

using BranoMex.Hydra.Unmanaged;
using BranoMex.Hydra.CrossPlatform;
using BranoMex.Hydra.Internal;

namespace BranoMex.Hydra
{
    /// <summary>
    /// Module manager component. Allows loading modules and registering plugins from them.
    /// </summary>
    [ToolboxBitmap(typeof(ModuleManager), "Glyphs.ModuleManager.bmp")]
    [LicenseProvider(typeof(Internal.ROLicenseProvider))]
    public class ModuleManager : Component
    {
        #region Private fields

        private License fLicense;

        /// <summary>
        /// Keyed by file name without directory, or by full assembly name for assemblies loaded
        /// without a file; a duplicate key makes Hashtable.Add throw.
        /// </summary>
        private Hashtable fModules = new Hashtable();

        private PluginList fPlugins = new PluginList();

        private IHYCrossPlatformHost fHost;

        #endregion

        private void UnregisterPlugins(LoadedModule aModule)
        {
            // The module's own list is left intact; only the manager's combined list is updated.
            PluginList plugins = aModule.Plugins;
            if (plugins != null)
            {
                foreach (PluginDescriptor pluginDescriptor in plugins)
                {
                    pluginDescriptor.Release();
                    fPlugins.Remove(pluginDescriptor);
                }
            }
        }

        private void RegisterPlugins(LoadedModule aModule)
        {
            // A snapshot array is iterated so the module's list is not enumerated while the
            // combined list changes.
            foreach (PluginDescriptor pluginDescriptor in aModule.Plugins.ToArray())
            {
                fPlugins.Add(pluginDescriptor);
            }
        }

        private EventHandler<ModuleLoadingEventArgs> fModuleLoading;
        private EventHandler<ModuleLoadedEventArgs> fModuleLoaded;

        private void TriggerModuleLoading(string moduleName, bool isUnmanaged = false)
        {
            fModuleLoading?.Invoke(this, new ModuleLoadingEventArgs(moduleName, isUnmanaged));
        }

        private void TriggerModuleLoaded(LoadedModule module)
        {
            fModuleLoaded?.Invoke(this, new ModuleLoadedEventArgs(module));
        }

        #region Public methods

        /// <summary>
        /// Loads .NET module.
        /// </summary>
        /// <param name="filename">The name of the file.</param>
        /// <param name="inNewAppDomain">If true, the module is loaded into new app domain.</param>
        /// <returns>Loaded module.</returns>
        public LoadedManagedModule LoadManagedModule(String filename, bool inNewAppDomain)
        {
            TriggerModuleLoading(filename);
            if (inNewAppDomain)
            {
                // The domain's base directory is the module's folder so its dependencies resolve
                // from there.
                AppDomain newDomain = AppDomain.CreateDomain(
                    Path.GetFileName(filename) + " (Hydra)",
                    AppDomain.CurrentDomain.Evidence,
                    Path.GetDirectoryName(filename),
                    "", false);

                // The module is constructed inside the new domain and comes back as a proxy,
                // because LoadedModule derives from MarshalByRefObject.
                LoadedManagedModule module;
                try
                {
                    module = (LoadedManagedModule)newDomain.CreateInstanceAndUnwrap(
                        typeof(LoadedManagedModule).Assembly.FullName,
                        typeof(LoadedManagedModule).FullName,
                        false, BindingFlags.Default, null, new object[] { filename, newDomain }, null, null, null);

                    // If the key already exists, Add throws after the domain was created, and that
                    // domain is unloaded before the exception propagates.
                    fModules.Add(Path.GetFileName(filename), module);
                }
                catch
                {
                    AppDomain.Unload(newDomain);
                    throw;
                }

                RegisterPlugins(module);
                TriggerModuleLoaded(module);

                return module;
            }
            else
            {
                LoadedManagedModule module = new LoadedManagedModule(filename);
                // When Add throws on a duplicate name, the already constructed module is not
                // disposed.
                fModules.Add(Path.GetFileName(filename), module);

                RegisterPlugins(module);
                TriggerModuleLoaded(module);

                return module;
            }
        }

        /// <summary>
        /// Loads .NET module in the same app domain.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module.</returns>
        public LoadedManagedModule LoadManagedModule(String filename)
        {
            return LoadManagedModule(filename, false);
        }

        /// <summary>
        /// Loads .NET module from assembly.
        /// </summary>
        /// <param name="aAssembly">Assembly which represents .NET module.</param>
        /// <returns>Loaded module.</returns>
        public LoadedManagedModule LoadManagedModule(byte[] aAssembly)
        {
            // Modules loaded from bytes have no file name, so the loading event receives null.
            TriggerModuleLoading(null);
            LoadedManagedModule module = new LoadedManagedModule(aAssembly);
            fModules.Add(module.Assembly.FullName, module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        /// <summary>
        /// Loads .NET module from assembly.
        /// </summary>
        /// <param name="aAssembly">Assembly which represents .NET module.</param>
        /// <returns>Loaded module.</returns>
        public LoadedManagedModule LoadManagedModule(System.Reflection.Assembly aAssembly)
        {
            TriggerModuleLoading(aAssembly.FullName);
            LoadedManagedModule module = new LoadedManagedModule(aAssembly);
            fModules.Add(module.Assembly.FullName, module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        /// <summary>
        /// Loads unmanaged module.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module.</returns>
        public LoadedUnmanagedModule LoadUnmanagedModule(string filename)
        {
            TriggerModuleLoading(filename, true);
            LoadedUnmanagedModule module = new LoadedUnmanagedModule(filename);
            fModules.Add(Path.GetFileName(filename), module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        /// <summary>
        /// Loads FireMonkey module.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module.</returns>
        public LoadedFiremonkeyModule LoadFiremonkeyModule(string filename)
        {
            TriggerModuleLoading(filename, true);
            LoadedFiremonkeyModule module = new LoadedFiremonkeyModule(filename);
            fModules.Add(Path.GetFileName(filename), module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        /// <summary>
        /// Loads Silverlight module.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module.</returns>
        public LoadedSilverlightModule LoadSilverlightModule(string filename)
        {
            TriggerModuleLoading(filename, true);
            LoadedSilverlightModule module = new LoadedSilverlightModule(filename);
            fModules.Add(Path.GetFileName(filename), module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        public LoadedJavaModule LoadJavaModule(string filename)
        {
            TriggerModuleLoading(filename, true);
            LoadedJavaModule module = new LoadedJavaModule(filename);
            fModules.Add(Path.GetFileName(filename), module);

            RegisterPlugins(module);
            TriggerModuleLoaded(module);

            return module;
        }

        /// <summary>
        /// Loads module of any type.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <param name="inNewAppDomain">If it's true and the module is managed then the module is loaded into new app domain.</param>
        /// <returns>Loaded module.</returns>
        /// <exception cref="Exception">Module is invalid or has unsupported structure.</exception>
        public LoadedModule LoadModule(string filename, bool inNewAppDomain)
        {
            LoadedModule module = null;

            // The file's format decides which loader runs; any other type throws.
            ExecutableType type = UnmanagedUtilities.GetExecutableType(filename);
            switch (type)
            {
                case ExecutableType.HY_EXECUTABLE_TYPE_NATIVE_DLL:
                case ExecutableType.HY_EXECUTABLE_TYPE_NATIVE_EXE:
                    module = LoadUnmanagedModule(filename);
                    break;
                case ExecutableType.HY_EXECUTABLE_TYPE_MANAGED_DLL:
                case ExecutableType.HY_EXECUTABLE_TYPE_MANAGED_EXE:
                    module = LoadManagedModule(filename, inNewAppDomain);
                    break;
                case ExecutableType.HY_EXECUTABLE_TYPE_FIREMONKEY:
                    module = LoadFiremonkeyModule(filename);
                    break;
                case ExecutableType.HY_EXECUTABLE_TYPE_SILVERLIGHT:
                    module = LoadSilverlightModule(filename);
                    break;
                case ExecutableType.HY_EXECUTABLE_TYPE_JAVA:
                    module = LoadJavaModule(filename);
                    break;
                default:
                    throw (new Exception("Unsupported module type."));
            }

            // The host is passed to the module controller only on this path; the type-specific
            // Load methods do not set it.
            if (fHost != null && module != null)
				if (module.ModuleController != null)
					module.ModuleController.Host = fHost;
            
            return module;
        }

        /// <summary>
        /// Loads module of any type.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module.</returns>
        public LoadedModule LoadModule(String filename)
        {
            return LoadModule(filename, false);
        }

        /// <summary>
        /// Loads module of any type. It it fails returns null.
        /// </summary>
        /// <param name="filename">Module filename.</param>
        /// <returns>Loaded module or null.</returns>
        public LoadedModule TryLoadModule(string filename)
        {
            // Any failure, including a duplicate name, returns null and the exception is
            // discarded.
            LoadedModule module = null;
            try
            {
                module = LoadModule(filename);
            }
            catch (Exception)
            {
                // ordinary situation, no-op
            }
            return module;
        }

        /// <summary>
        /// Unloads the module.
        /// </summary>
        /// <param name="module">Module to unload.</param>
        public void UnloadModule(LoadedModule module)
        {
            // Plugins are removed before Dispose so no descriptor points at a freed module.
            UnregisterPlugins(module);

            // The removal key must match the one chosen when the module was loaded.
            if (module.FileName != null)
                fModules.Remove(Path.GetFileName(module.FileName));
            else if (module is LoadedManagedModule)
                fModules.Remove(((LoadedManagedModule)module).Assembly.FullName);
            module.Dispose();

            LoadedManagedModule lmModule = module as LoadedManagedModule;
            if (lmModule != null)
            {
                // The domain is unloaded after Dispose, because the module's proxy would stop
                // working once its domain is gone; the current domain is never unloaded.
                if (lmModule.AppDomain != null && lmModule.AppDomain != AppDomain.CurrentDomain)
                {
                    AppDomain.Unload(lmModule.AppDomain);
                }
            }
        }

        /// <summary>
        /// Creates a new plugin instance.
        /// </summary>
        /// <param name="pluginDescriptor">Plugin descriptor.</param>
        /// <returns>New instance of the plugin.</returns>
        public IHYCrossPlatformPlugin CreateInstance(PluginDescriptor pluginDescriptor)
        {
            IHYCrossPlatformPlugin plugin = pluginDescriptor.Module.CreateInstance(pluginDescriptor);
            if (plugin != null && fHost != null)
            {
                // IPlugin is checked first so its own Host member is set instead of the
                // cross-platform one.
                if (plugin is IPlugin)
                {
                    ((IPlugin)plugin).Host = fHost;
                }
                else if (plugin is IHYCrossPlatformPlugin)
                {
                    plugin.Host = fHost;
                }
            }

            return plugin;
        }

        /// <summary>
        /// Creates a new plugin instance.
        /// </summary>
        /// <param name="name">Plugin name.</param>
        /// <returns>New instance of the plugin.</returns>
        public IHYCrossPlatformPlugin CreateInstance(string name)
        {
            // The plugin is looked up by name in the combined list across all loaded modules.
            return CreateInstance(Plugins[name]);
        }

        #endregion
        
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ModuleManager class.
        /// </summary>
        public ModuleManager()
        {
            // Throws when the license check fails, so the component cannot be created unlicensed.
            this.fLicense = LicenseManager.Validate(typeof(ModuleManager), this);
        }

        #endregion

        #region Public properties

        /// <summary>
        /// List of the plugins from all loaded modules.
        /// </summary>
        [Browsable(false)]
        public PluginList Plugins
        {
            get { return fPlugins; }
        }

        /// <summary>
        /// List of the loaded modules.
        /// </summary>
        [Browsable(false)]
        public ICollection Modules
        {
            // The values have no defined order.
            get { return fModules.Values; }
        }

        /// <summary>
        /// Host interface.
        /// </summary>
        [Browsable(false)]
        public IHYCrossPlatformHost Host
        {
            get { return fHost; }
            set { fHost = value; }
        }

        #endregion
        /// <summary>
        /// The event is fired before the module is loaded by Hydra module manager.
        /// </summary>
        public event EventHandler<ModuleLoadingEventArgs> ModuleLoading { add { fModuleLoading = Delegate.Combine(fModuleLoading, value) as EventHandler<ModuleLoadingEventArgs>; } remove { fModuleLoading = Delegate.Remove(fModuleLoading, value) as EventHandler<ModuleLoadingEventArgs>; } }

        /// <summary>
        /// The event is fired each time a new module is loaded.
        /// </summary>
        public event EventHandler<ModuleLoadedEventArgs> ModuleLoaded { add { fModuleLoaded = Delegate.Combine(fModuleLoaded, value) as EventHandler<ModuleLoadedEventArgs>; } remove { fModuleLoaded = Delegate.Remove(fModuleLoaded, value) as EventHandler<ModuleLoadedEventArgs>; } }
    }

    /// <summary>
    /// Hydra loaded module.
    /// </summary>
    public abstract class LoadedModule : MarshalByRefObject, IDisposable
    {
        #region Protected fields

        /// <summary>
        /// Subclasses fill this list during construction, and the manager registers it right after.
        /// </summary>
        protected PluginList fPlugins = new PluginList();

        #endregion

        #region Constructors
        
        protected LoadedModule()
        {
        }

        #endregion

        #region IDisposable methods

        /// <summary>
        /// Unloads current module, frees dll, etc.
        /// </summary>
        public virtual void Dispose()
        {
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Abstract method. Creates a new plugin instance.
        /// </summary>
        /// <param name="aPluginDescriptor">Plugin descriptor.</param>
        /// <returns>Plugin instance.</returns>
        public abstract IHYCrossPlatformPlugin CreateInstance(PluginDescriptor aPluginDescriptor);

        #endregion

        #region Public properties

        /// <summary>
        /// List of the plugins in current module.
        /// </summary>
        public PluginList Plugins
        {
            get { return fPlugins; }
        }
        
        /// <summary>
        /// Module controller. Can be null.
        /// </summary>
        public abstract IHYCrossPlatformModuleController ModuleController
        {
            get;
        }

        /// <summary>
        /// Module name.
        /// </summary>
        public abstract string Name
        {
            get;
        }

        /// <summary>
        /// Module file name.
        /// </summary>
        public abstract string FileName
        {
            get;
        }
        #endregion
    }
}
