/*
 * Wraps a Java object, reached through a JVM reflection bridge, so the host can drive it as a
 * Hydra plugin. JavaObjectWrapper either creates a new instance of a class or adopts an existing
 * handle, and keeps the class id and raw instance pointer that every call uses. The visual wrapper
 * forwards visibility, size, position and window handle to Java methods named with JNI signatures,
 * and re-parents the returned window natively. The non-visual wrapper forwards start, stop, pause
 * and resume. Each call looks the Java method id up again.
 */
using System;

using BranoMex.Hydra;
using BranoMex.Hydra.CrossPlatform;
using System.Runtime.InteropServices;


namespace BranoMex.Hydra.Host.Java
{
    public class JavaVisualPluginWrapper : JavaObjectWrapper, IBasePlugin, IVisualPlugin, CrossPlatform.IHYCrossPlatformPlugin, CrossPlatform.IHYCrossPlatformVisualPlugin
    {
        /// <summary>
        /// Window handle reported by Java, cached by GetHandle; zero means it has not been fetched
        /// yet.
        /// </summary>
        private IntPtr fPluginHandle;

        /// <summary>
        /// Taken from Internal.PluginServices.GetNextID when the wrapper is created; unrelated to
        /// fInstanceId, which is the Java object pointer.
        /// </summary>
        private readonly int fInstanceID = Internal.PluginServices.GetNextID();
        public int InstanceID
        {
            get { return fInstanceID; }
        }

        /// <summary>
        /// Win32 SetParent, used by ShowParented to place the Java plugin's window inside the
        /// host's window.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SetParent", CharSet = CharSet.Auto, BestFitMapping = false)]
        private static extern IntPtr SetParent(IntPtr hWnd, IntPtr hWndParent);

        private IHYCrossPlatformHost _Host;
        /// <summary>
        /// Host interface.
        /// </summary>
        public IHYCrossPlatformHost Host
        {
            get { return _Host; }
            set { _Host = value; }
        }

        /// <summary>
        /// Both directions go straight to Java: getPluginVisible "()Z" takes no arguments and
        /// returns a boolean, setPluginVisible "(Z)V" takes one and returns void; nothing is cached
        /// here.
        /// </summary>
        public bool Visible
        {
            get
            {
                return fJVM.CallMethod<bool>(
                    fInstanceId,
                    fJVM.GetMethodId(fClassId, "getPluginVisible", "()Z")
                );
            }
            set
            {
                fJVM.CallMethod(
                    fInstanceId,
                    fJVM.GetMethodId(fClassId, "setPluginVisible", "(Z)V"),
                    value
                );
            }
        }

        /// <summary>
        /// Runs in ShowParented after SetParent, so Java positions its window once it is already a
        /// child of the host window.
        /// </summary>
        private void SetBasePluginPosition()
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "setPluginPosition", "()V")
            );
        }

        public JavaVisualPluginWrapper(IJavaReflection jvm, IntPtr classId)
            : base(jvm, classId)
        {
        }

        /// <summary>
        /// Order matters: the plugin is shown first, then its handle is fetched and re-parented,
        /// and only then positioned.
        /// </summary>
        public void ShowParented(IntPtr parent)
        {
            Show();
            SetParent(GetHandle(), parent);
            SetBasePluginPosition();
        }

        public void Show()
        {
            Visible = true;
        }

        public void Hide()
        {
           Visible = false;
        }

        /// <summary>
        /// Width and height are passed as JNI int values to match the "(II)V" signature.
        /// </summary>
        public void SetSize(int width, int height)
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "setPluginSize", "(II)V"),
                new JValue { i = width },
                new JValue { i = height }
            );
        }

        /// <summary>
        /// Keyboard accelerators, tab navigation, entry-control selection and focus are not
        /// forwarded to Java: these members return false or do nothing.
        /// </summary>
        public bool HandleKeyboardAccelerator(UInt16 @char)
        {
            return false;
        }

        /// <summary>
        /// Fixed value; the Java side is not asked.
        /// </summary>
        public int GetDialogCode()
        {
            return 128;
        }

        /// <summary>
        /// The first call asks Java's getPluginHandle "()J" for a long and wraps it as an IntPtr,
        /// and later calls reuse it. If Java returns 0, the field stays zero and the next call asks
        /// again.
        /// </summary>
        public IntPtr GetHandle()
        {
            if (fPluginHandle != IntPtr.Zero)
            {
                return fPluginHandle;
            }
            else
            {
                long handleValue = fJVM.CallMethod<long>(
                    fInstanceId, 
                    fJVM.GetMethodId(fClassId, "getPluginHandle", "()J")
                );
                fPluginHandle = new IntPtr(handleValue);
                return fPluginHandle;
            }
        }

        public bool ProcessTabKey(bool forward)
        {
            return false;
        }

        public bool SelectEntryControl(bool forward)
        {
            return false;
        }

        public void SetFocus()
        {
        }
    }

    /// <summary>
    /// Base of the Java wrappers. fInstanceHandle is kept in a field so the owning handle stays
    /// alive while fInstanceId, its raw value from DangerousGetHandle, is passed to every bridge
    /// call.
    /// </summary>
    public abstract class JavaObjectWrapper : IHYCrossPlatformInterface
    {
        protected readonly IJavaReflection fJVM;
        protected readonly IntPtr fClassId;
        protected readonly JavaObjectHandle fInstanceHandle;
        protected readonly IntPtr fInstanceId;

        /// <summary>
        /// Creates a fresh Java instance of classId through the bridge.
        /// </summary>
        protected JavaObjectWrapper(IJavaReflection jvm, IntPtr classId)
        {
            fJVM = jvm;
            fClassId = classId;
            fInstanceHandle = fJVM.CreateInstance(fClassId);
            fInstanceId = fInstanceHandle.DangerousGetHandle();
        }

        /// <summary>
        /// Adopts an existing Java object: the bridge comes from the handle's Environment, and the
        /// class id is looked up from the instance.
        /// </summary>
        protected JavaObjectWrapper(JavaObjectHandle instanceHandle)
        {
            fJVM = instanceHandle.Environment;
            fInstanceHandle = instanceHandle;
            fInstanceId = fInstanceHandle.DangerousGetHandle();
            fClassId = fJVM.GetClassId(fInstanceId);
        }
    }

    /// <summary>
    /// Each lifecycle method calls the Java method of the same lower-case name with signature
    /// "()V", meaning no arguments and no return value.
    /// </summary>
    public class JavaNonVisualPluginWrapper : JavaObjectWrapper, IBasePlugin, INonVisualPlugin, CrossPlatform.IHYCrossPlatformPlugin, CrossPlatform.IHYCrossPlatformNonVisualPlugin
    {
        private readonly int fInstanceID = Internal.PluginServices.GetNextID();
        public int InstanceID
        {
            get { return fInstanceID; }
        }

        private IHYCrossPlatformHost _Host;
        /// <summary>
        /// Host interface.
        /// </summary>
        public IHYCrossPlatformHost Host
        {
            get { return _Host; }
            set { _Host = value; }
        }

        public JavaNonVisualPluginWrapper(IJavaReflection jvm, IntPtr classId)
            : base(jvm, classId)
        {
        }
        public void Start()
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "start", "()V")
            );
        }

        public void Stop()
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "stop", "()V")
            );
        }

        public void Pause()
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "pause", "()V")
            );
        }

        public void Resume()
        {
            fJVM.CallMethod(
                fInstanceId,
                fJVM.GetMethodId(fClassId, "resume", "()V")
            );
        }
    }
}
