/*
 * Connects .NET code to a Java virtual machine through JNI. JavaVM loads jvm.dll from JAVA_HOME,
 * creates the machine with the given jar on its class path, and keeps the invoke table used to
 * attach and detach threads. JavaObjectHandle holds a global reference and deletes it when
 * released. The JavaBridge parts add typed wrappers over its untyped calls and copy primitive
 * arrays both ways, pinning the .NET array while JNI region functions do the copy.
 * JarClassDescriptorDeserializer splits the pipe-separated plug-in descriptors into their six
 * fields.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace BranoMex.Hydra.Host.Java
{
    /// <summary>Disposes the Java local frame it opened.</summary>
    internal interface IJavaFrame : IDisposable { }

    /// <summary>A global reference to a Java object, deleted when the handle is released.</summary>
    public sealed class JavaObjectHandle : SafeHandle
    {
        public IJavaBridge Environment { get; }

        /// <summary>
        /// ownsHandle is true, so ReleaseHandle runs when the handle is disposed or finalized. A
        /// new global reference is made from the one passed in, so the object stays reachable
        /// beyond the local frame that produced it; the passed reference stays the caller's.
        /// </summary>
        internal JavaObjectHandle(IJavaBridge environment, IntPtr localOrGlobalRef) : base(IntPtr.Zero, true)
        {
            Environment = environment;
            SetHandle(environment.NewGlobalReference(localOrGlobalRef));
        }

        public override bool IsInvalid { get { return handle == IntPtr.Zero; } }

        /// <summary>
        /// Deletes the global reference through the bridge stored at construction; returning true
        /// reports success to SafeHandle.
        /// </summary>
        protected override bool ReleaseHandle()
        {
            Environment.DeleteGlobalReference(handle);
            return true;
        }
    }

    partial class JavaBridge
    {
        /// <summary>
        /// Passes typeof(T) to the untyped overload and casts its object result to T.
        /// </summary>
        public T CallStaticMethod<T>(IntPtr classId, IntPtr methodId, params object[] args)
        {
            return (T)CallStaticMethod(classId, methodId, typeof(T), args);
        }

        public T CallMethod<T>(IntPtr instanceId, IntPtr methodId, params object[] args)
        {
            return (T)CallMethod(instanceId, methodId, typeof(T), args);
        }

        public T ConvertFromJObject<T>(IntPtr value)
        {
            return (T)ConvertFromJObject(value, typeof(T));
        }
    }

    /// <summary>
    /// The Java virtual machine, created once from the library named by JAVA_HOME (jvm.dll under
    /// bin\server or bin\client) with the bridge jar on its class path.
    /// </summary>
    internal sealed class JavaVM
    {
        /// <summary>
        /// JNI version 1.6 in its major-in-high-word, minor-in-low-word form, requested when the VM
        /// is created.
        /// </summary>
        private const int JNI_VERSION_1_6 = 0x00010006;
        private readonly IntPtr fVm;
        private readonly JNIInvokeInterface fInvoke;

        public JavaVM(string jarPath)
        {
            // An unset JAVA_HOME becomes empty, which makes the paths below relative to the
            // current directory.
            string javaHome = Environment.GetEnvironmentVariable("JAVA_HOME") ?? "";
            string dll = Path.Combine(javaHome, "bin", "server", "jvm.dll");
            // The server VM is preferred; the client VM is tried only when the server library file
            // does not exist.
            if (!File.Exists(dll)) dll = Path.Combine(javaHome, "bin", "client", "jvm.dll");
            IntPtr lib = JNIInterop.LoadLibrary(dll);
            if (lib == IntPtr.Zero) throw new JvmException("Could not load the Java virtual machine (" + dll + ")");
            IntPtr create = JNIInterop.GetProcAddress(lib, "JNI_CreateJavaVM");
            if (create == IntPtr.Zero) throw new JvmException("JNI_CreateJavaVM not found in " + dll);

            // The class-path option is copied to unmanaged ANSI memory for the create call and
            // freed in the finally once that call returns, whether it succeeded or threw.
            IntPtr option = Marshal.StringToHGlobalAnsi("-Djava.class.path=" + (jarPath ?? ""));
            try
            {
                unsafe
                {
                    var opt = new JavaVMOption { OptionString = option };
                    // One option is passed; IgnoreUnrecognized lets the VM start even if it does
                    // not recognise an option.
                    var args = new JavaVMInitArgs { Version = JNI_VERSION_1_6, NOptions = 1, Options = &opt, IgnoreUnrecognized = true };
                    IntPtr env;
                    ((CreateJavaVMDelegate)Marshal.GetDelegateForFunctionPointer(create, typeof(CreateJavaVMDelegate)))(out fVm, out env, ref args);
                }
            }
            finally
            {
                Marshal.FreeHGlobal(option);
            }
            // The create call's return code is not read; a null VM pointer is what signals
            // failure.
            if (fVm == IntPtr.Zero) throw new JvmException("The Java virtual machine could not be created");
            // fVm points to a structure whose first field is the address of the invoke function
            // table. That address is read and the table copied into a managed struct, whose
            // delegates the methods below call.
            fInvoke = (JNIInvokeInterface)Marshal.PtrToStructure(Marshal.ReadIntPtr(fVm), typeof(JNIInvokeInterface));
        }

        public IntPtr AttachCurrentThread()
        {
            IntPtr env = IntPtr.Zero, args = IntPtr.Zero;
            // JNI returns 0 on success and any other code throws here. The env returned is valid
            // only on the calling thread.
            if (fInvoke.AttachCurrentThread(fVm, ref env, ref args) != 0) throw new JvmException("Could not attach the thread to the Java virtual machine");
            return env;
        }

        public void DetachCurrentThread(IntPtr env)
        {
            // Detaches the calling thread; env is not used and the return code is not checked.
            fInvoke.DetachCurrentThread(fVm);
        }
    }
}

namespace BranoMex.Hydra.Host.Java
{
    partial class JavaBridge
    {
        /// <summary>Copies a Java primitive array into a new .NET array through the given Get*ArrayRegion function.</summary>
        private T[] ConvertToPrimitiveArray<T>(IntPtr value, JNI_GetValueArrayRegion getRegion) where T : struct
        {
            // The length is read first so the .NET array matches; an empty Java array gives an
            // empty .NET array.
            int length = fJniInterface.GetArrayLength(fEnvPtr, value);
            var result = new T[length];
            // Pinning keeps the garbage collector from moving the array while JNI writes into its
            // memory; the pin is freed even if the copy throws.
            GCHandle pin = GCHandle.Alloc(result, GCHandleType.Pinned);
            try { getRegion(fEnvPtr, value, 0, length, pin.AddrOfPinnedObject()); }
            finally { pin.Free(); }
            return result;
        }

        /// <summary>Copies a .NET primitive array into a new Java array made by the given New*Array function.</summary>
        private JValue ConvertToPrimitiveJArray<T>(T[] value, JNI_NewValueArray newArray, JNI_SetValueArrayRegion setRegion) where T : struct
        {
            // A null .NET array becomes a null Java reference rather than an empty Java array.
            if (value == null) return new JValue { l = IntPtr.Zero };
            IntPtr array = newArray(fEnvPtr, value.Length);
            GCHandle pin = GCHandle.Alloc(value, GCHandleType.Pinned);
            try { setRegion(fEnvPtr, array, 0, value.Length, pin.AddrOfPinnedObject()); }
            finally { pin.Free(); }
            return new JValue { l = array };
        }

        private JValue ConvertToJValue(bool[] value)
        {
            // Java booleans are one byte each, so true and false are copied as the bytes 1 and 0.
            return ConvertToPrimitiveJArray(value == null ? null : Array.ConvertAll(value, b => (byte)(b ? 1 : 0)), fJniInterface.NewBooleanArray, fJniInterface.SetBooleanArrayRegion);
        }

        private JValue ConvertToJValue(byte[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewByteArray, fJniInterface.SetByteArrayRegion); }
        private JValue ConvertToJValue(char[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewCharArray, fJniInterface.SetCharArrayRegion); }
        private JValue ConvertToJValue(short[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewShortArray, fJniInterface.SetShortArrayRegion); }
        private JValue ConvertToJValue(int[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewIntArray, fJniInterface.SetIntArrayRegion); }
        private JValue ConvertToJValue(long[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewLongArray, fJniInterface.SetLongArrayRegion); }
        private JValue ConvertToJValue(float[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewFloatArray, fJniInterface.SetFloatArrayRegion); }
        private JValue ConvertToJValue(double[] value) { return ConvertToPrimitiveJArray(value, fJniInterface.NewDoubleArray, fJniInterface.SetDoubleArrayRegion); }

        private bool[] ConvertToBooleanArray(IntPtr value)
        {
            // Any nonzero byte reads as true.
            return Array.ConvertAll(ConvertToPrimitiveArray<byte>(value, fJniInterface.GetBooleanArrayRegion), b => b != 0);
        }

        private byte[] ConvertToByteArray(IntPtr value) { return ConvertToPrimitiveArray<byte>(value, fJniInterface.GetByteArrayRegion); }
        /// <summary>
        /// char is two bytes in .NET as in Java, so UTF-16 units copy one for one.
        /// </summary>
        private char[] ConvertToCharArray(IntPtr value) { return ConvertToPrimitiveArray<char>(value, fJniInterface.GetCharArrayRegion); }
        private short[] ConvertToShortArray(IntPtr value) { return ConvertToPrimitiveArray<short>(value, fJniInterface.GetShortArrayRegion); }
        private int[] ConvertToIntArray(IntPtr value) { return ConvertToPrimitiveArray<int>(value, fJniInterface.GetIntArrayRegion); }
        private long[] ConvertToLongArray(IntPtr value) { return ConvertToPrimitiveArray<long>(value, fJniInterface.GetLongArrayRegion); }
        private float[] ConvertToFloatArray(IntPtr value) { return ConvertToPrimitiveArray<float>(value, fJniInterface.GetFloatArrayRegion); }
        private double[] ConvertToDoubleArray(IntPtr value) { return ConvertToPrimitiveArray<double>(value, fJniInterface.GetDoubleArrayRegion); }
    }

    /// <summary>
    /// Reads the descriptor strings the Java plug-in loader returns: the fields Name, Description,
    /// UserData, MajorVersion, MinorVersion and ClassName separated by '|'.
    /// </summary>
    internal class JarClassDescriptorDeserializer
    {
        /// <summary>
        /// Plain holder for the six parsed fields.
        /// </summary>
        private sealed class Descriptor : IJarClassDescriptor
        {
            public string Name { get; set; }
            public string Description { get; set; }
            public string UserData { get; set; }
            public int MajorVersion { get; set; }
            public int MinorVersion { get; set; }
            public string ClassName { get; set; }
        }

        public IJarClassDescriptor Deserialize(string text)
        {
            // Exactly six fields are required, so a '|' inside a field's text changes the count
            // and the string is rejected. Clock|Shows time|x|1|2|com.ex.Clock gives Name Clock,
            // versions 1 and 2 and ClassName com.ex.Clock. A version that is not an integer makes
            // int.Parse throw.
            string[] f = text.Split('|');
            if (f.Length != 6) throw new JvmException("Bad plug-in descriptor: " + text);
            return new Descriptor
            {
                Name = f[0], Description = f[1], UserData = f[2],
                MajorVersion = int.Parse(f[3]), MinorVersion = int.Parse(f[4]), ClassName = f[5]
            };
        }
    }
}
