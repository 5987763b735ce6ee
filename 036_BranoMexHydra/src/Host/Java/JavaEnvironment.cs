/*
 * Gives each calling thread a bridge into one process-wide Java VM. The VM is created lazily under
 * a lock the first time any thread attaches. It loads the bridge jar found under the path set by
 * SetBasePath, or else beside the entry assembly. Each thread attaches once and caches its
 * environment pointer in a thread-static field. JavaLocalFrame pushes a local frame in its
 * constructor and pops it in Dispose, so it fits a using block.
 */
using System;
using System.IO;
using System.Reflection;

namespace BranoMex.Hydra.Host.Java
{
    internal sealed class JavaLocalFrame : IJavaFrame
    {
        #region Implementation
        /// <summary>
        /// Capacity requested for each pushed local frame.
        /// </summary>
        private const int FRAME_SIZE = 16;

        private readonly IJavaFrameManager fJVM;

        #endregion

        #region Construction

        public JavaLocalFrame(IJavaFrameManager jvm)
        {
            fJVM = jvm;
            fJVM.PushLocalFrame(FRAME_SIZE);
        }

        #endregion

        #region IDisposable Members
        public void Dispose()
        {
            fJVM.PopLocalFrame();
        }

        #endregion
    }

    public static class JavaEnvironment
    {
        #region Implementation
        private static readonly object fSyncRoot;

        private static JavaVM fJVM;
        private static string fBasePath;
        /// <summary>
        /// Thread-static, so each thread keeps its own environment pointer; IntPtr.Zero means this
        /// thread has not attached yet.
        /// </summary>
        [ThreadStatic]
        private static IntPtr fEnvPtr;

        static JavaEnvironment()
        {
            fSyncRoot = new object();
        }

        private static void Init()
        {
            // Checking for null inside the lock ensures only one JavaVM is created when several
            // threads attach at the same time.
            lock (fSyncRoot)
            {
                if (fJVM == null)
                {
                    string jarPath = GetJarBridgeFilename();

                    fJVM = new JavaVM(jarPath);
                }
            }
        }

        private static string GetBasePath()
        {
            // A path given to SetBasePath takes priority; a null or empty one falls back to the
            // entry assembly's folder.
            if (!string.IsNullOrEmpty(fBasePath))
                return fBasePath;

            Assembly asm = Assembly.GetEntryAssembly();
            // GetEntryAssembly returns null when the process was not started from a managed
            // executable. The base path is then empty, and Path.Combine yields the bare jar name,
            // which File.Exists resolves against the current directory.
            if (asm == null)
                return "";

            string fname = asm.Location;
            return Path.GetDirectoryName(fname);
        }

        private static string GetJarBridgeFilename()
        {
            string basePath = GetBasePath();
            string path = Path.Combine(basePath, "com.branomex.hydra.jar");
            // Returns null when the jar is absent, and that null is passed to the JavaVM
            // constructor.
            return !File.Exists(path) ? null : path;
        }

        private static void Attach()
        {
            // Only the first call on a thread initialises and attaches; later calls reuse the
            // cached pointer.
            if (fEnvPtr == IntPtr.Zero)
            {
                Init();

                fEnvPtr = fJVM.AttachCurrentThread();
            }
        }

        private static void Detach()
        {
            fJVM.DetachCurrentThread(fEnvPtr);
        }
        #endregion

        #region Public
        /// <summary>
        /// Has an effect only before the first GetJavaBridge call in the process, since the VM and
        /// its jar path are fixed once created.
        /// </summary>
        public static void SetBasePath(string path)
        {
            fBasePath = path;
        }

        public static IJavaBridge GetJavaBridge()
        {
            Attach();
            // Every call creates a new bridge object around the same per-thread environment
            // pointer.
            return new JavaBridge(fEnvPtr);
        }
        #endregion
    }
}
