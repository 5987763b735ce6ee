/*
 * Loads a native DLL as a Hydra module. It loads the library, calls the exported
 * HYGetCrossPlatformModule to get the module object and its controller, then adds one
 * UnmanagedPluginDescriptor for each plugin index the module reports. Creating a plugin is handed
 * to the native module by descriptor name. Dispose releases the controller and module COM
 * references before freeing the library, and the constructor calls it itself when a step after
 * LoadLibrary fails.
 */
using System;
using System.Runtime.InteropServices;

using BranoMex.Hydra.Unmanaged;
using BranoMex.Hydra.CrossPlatform;
using System.IO;

namespace BranoMex.Hydra
{
	public class LoadedUnmanagedModule : LoadedModule
    {
        #region Private fields

        /// <summary>
        /// Inner module controller object.
        /// </summary>
        private IHYCrossPlatformModuleController fUnmanagedModuleController;

        /// <summary>
        /// Inner module object.
        /// </summary>
        private IHYCrossPlatformModule fUnmanagedModule;

        /// <summary>
        /// Module dll handle.
        /// </summary>
        private IntPtr fDllHandle;

        /// <summary>
        /// Module name.
        /// </summary>
        private string fName;

        /// <summary>
        /// Module file name.
        /// </summary>
        private string fFileName;

        #endregion

        #region Constructors

        /// <summary>
        /// Loads unmanaged module.
        /// </summary>
        /// <param name="filename">Module file name.</param>
        public LoadedUnmanagedModule(String filename)
        {
            // Load the dll first
            fDllHandle = UnsafeNativeMethods.LoadLibrary(filename);

            // LoadLibrary returns zero on failure, and the Win32 error code goes into the message.
            // Nothing needs releasing yet, so this throw sits outside the try.
            if (fDllHandle == IntPtr.Zero)
            {
                throw new FileLoadException(String.Format("Could not load unmanaged module dll ({0})", Marshal.GetLastWin32Error()));
            }

            try
            {
                // Environment.Version is the runtime version. Below 2, the entry point is fetched
                // as a raw address and invoked through a helper. From 2 on, it arrives as an
                // UnmanagedEntryPoint delegate and is called directly, filling fUnmanagedModule
                // through its out parameter.
                if (Environment.Version.Major < 2)
                {
                    IntPtr unmanagedModuleEntryPoint = UnsafeNativeMethods.GetProcAddressInt(fDllHandle, "HYGetCrossPlatformModule");
                    if (unmanagedModuleEntryPoint == IntPtr.Zero)
                    {
                        throw new Exception(String.Format("Module is not a Hydra plugin module ({0})", Marshal.GetLastWin32Error()));
                    }
                    fUnmanagedModule = UnsafeNativeMethods.CallUnmanagedEntryPoint(unmanagedModuleEntryPoint);
                }
                else
                {
                    UnmanagedEntryPoint unmanagedModuleEntryPoint = UnsafeNativeMethods.GetProcAddress(fDllHandle, "HYGetCrossPlatformModule");
                    if (unmanagedModuleEntryPoint == null)
                    {
                        throw new Exception(String.Format("Module is not a Hydra plugin module ({0})", Marshal.GetLastWin32Error()));
                    }
                    unmanagedModuleEntryPoint(out fUnmanagedModule);
                }

                // Fetched inside the try, so a failure here also frees the library.
                fUnmanagedModuleController = fUnmanagedModule.GetModuleController();
            }
            catch (Exception)
            {
                // Dispose frees the DLL and whatever COM references were obtained so far; the bare
                // throw keeps the original exception and stack trace.
                this.Dispose();
                throw;
            }

            // Unlike the Java and Silverlight modules, Name keeps the extension: "lib\\Foo.dll"
            // gives "Foo.dll".
            fName = Path.GetFileName(filename);
            fFileName = filename;

            // load all plugins from the module
            for (int pluginIndex = 0; pluginIndex < fUnmanagedModule.PluginCount; pluginIndex++)
            {
                // load the plugin
                fPlugins.Add(new UnmanagedPluginDescriptor(this, fUnmanagedModule[pluginIndex]));
            }
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Unloads the module, frees the dll.
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();

            // The handle is zeroed at the end, so a second Dispose does nothing here.
            if (fDllHandle != IntPtr.Zero)
            {
                // The controller is released before the module, and both before FreeLibrary,
                // because their code lives in the DLL. Objects that are not COM wrappers are only
                // dropped.
                if (fUnmanagedModuleController != null && Marshal.IsComObject(fUnmanagedModuleController))
                {
                    Marshal.FinalReleaseComObject(fUnmanagedModuleController);
                }
                fUnmanagedModuleController = null;

                if (fUnmanagedModule != null && Marshal.IsComObject(fUnmanagedModule))
                {
                    Marshal.FinalReleaseComObject(fUnmanagedModule);
                }
                fUnmanagedModule = null;

                UnsafeNativeMethods.FreeLibrary(fDllHandle);
                fDllHandle = IntPtr.Zero;
            }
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
            // The native module creates the instance from the descriptor's Name alone; the
            // descriptor's type is not checked.
            return fUnmanagedModule.CreateInstance(pluginDescriptor.Name);
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Inner unmanaged module interface.
        /// </summary>
        public IHYCrossPlatformModule UnmanagedModule
        {
            get { return fUnmanagedModule; }
        }

        #endregion

        #region IModule Members

        /// <summary>
        /// Module controller which provides additional module interface.
        /// </summary>
        public override IHYCrossPlatformModuleController ModuleController
        {
            get { return fUnmanagedModuleController; }
        }

        /// <summary>
        /// Module file name.
        /// </summary>
        public override string Name
        {
            get { return fName; }
        }

        public override string FileName
        {
            get  { return fFileName; }
        }

        #endregion
    }
}
