/*
 * Declares delegate signatures that mirror JNI invocation-API and JNIEnv functions, so native
 * function pointers can be called as managed delegates. It also imports the Windows kernel32 calls
 * for loading a library and finding its exports. Each JNIEnv delegate takes the environment
 * pointer first. Call delegates pass arguments as a JValue array, the argument-array form of JNI
 * calls.
 */
#pragma warning disable 1591
using System;
using System.Runtime.InteropServices;

namespace BranoMex.Hydra.Host.Java
{
	/// <summary>
	/// The new VM and the calling thread's JNIEnv come back through the out parameters; the init
	/// arguments go by reference.
	/// </summary>
	internal delegate void CreateJavaVMDelegate(out IntPtr vm, out IntPtr env, ref JavaVMInitArgs args);
	/// <summary>
	/// On success JNI returns 0 and env holds the current thread's JNIEnv.
	/// </summary>
	public delegate Int32 AttachCurrentThreadDelegate(IntPtr vm, ref IntPtr env, ref IntPtr args);
	/// <summary>
	/// Unlike AttachCurrentThreadDelegate, args here goes as a raw pointer by value, so zero can be
	/// passed directly.
	/// </summary>
	internal delegate Int32 AttachCurrentThreadAsDaemonDelegate(IntPtr vm, ref IntPtr env, IntPtr args);
    public delegate Int32 DestroyJavaVMDelegate(IntPtr vm);
	public delegate Int32 DetachCurrentThreadDelegate(IntPtr vm);
	/// <summary>
	/// Returns 0 and fills env only if the thread is already attached and supports the requested
	/// version; otherwise it returns a nonzero status.
	/// </summary>
	public delegate Int32 GetEnvDelegate(IntPtr vm, ref IntPtr env, Int32 version);
	/// <summary>
	/// JNI reads args.Version first and fills the remaining fields with defaults for that version.
	/// </summary>
	internal delegate void GetDefaultJavaVMInitArgsDelegate(ref JavaVMInitArgs args);

	//
	// JNI Enums.
	//
	public enum JObjectRefType
	{
		/// <summary>
		/// Values match the jobjectRefType codes that JNI reports for a reference.
		/// </summary>
		JNIInvalidRefType = 0,
		JNILocalRefType = 1,
		JNIGlobalRefType = 2,
		JNIWeakGlobalRefType = 3
	}

	internal static class JNIInterop
    {
		/// <summary>
		/// CharSet.None marshals strings as ANSI, and ExactSpelling=false lets the runtime also
		/// bind to the A-suffixed export.
		/// </summary>
		[DllImport("kernel32", CharSet = CharSet.None, ExactSpelling = false)]
		public static extern IntPtr LoadLibrary(String fn);
		/// <summary>
		/// Returns zero when the library has no export of that name.
		/// </summary>
		[DllImport("kernel32", CharSet = CharSet.None, ExactSpelling = false)]
		public static extern IntPtr GetProcAddress(IntPtr handle, String name);
		[DllImport("kernel32", CharSet = CharSet.None, ExactSpelling = false)]
		public static extern void FreeLibrary(IntPtr handle);
	}

	/// <summary>
	/// Each reference from NewGlobalRef needs one matching delete, or the object stays reachable
	/// and is never collected.
	/// </summary>
	public delegate void JNI_DeleteGlobalRef(IntPtr env, IntPtr globalReference);
	public delegate void JNI_DeleteLocalRef(IntPtr env, IntPtr localReference);
	public delegate void JNI_ExceptionClear(IntPtr env);
	public delegate IntPtr JNI_ExceptionOccurred(IntPtr env);
	/// <summary>
	/// jboolean is one unsigned byte, so U1 is needed; default bool marshalling would read a 4-byte
	/// value.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public delegate Boolean JNI_IsAssignableFrom(IntPtr env, IntPtr classId, IntPtr superclassId);
	public delegate IntPtr JNI_NewGlobalRef(IntPtr env, IntPtr localReference);
	public delegate IntPtr JNI_NewLocalRef(IntPtr env, IntPtr reference);
	/// <summary>
	/// Frees every local reference created since the matching push. The response reference is
	/// carried into the outer frame and returned, and zero in gives zero out.
	/// </summary>
	public delegate IntPtr JNI_PopLocalFrame(IntPtr env, IntPtr response);
	/// <summary>
	/// Returns 0 on success; a negative result leaves an OutOfMemoryError pending.
	/// </summary>
	public delegate Int32 JNI_PushLocalFrame(IntPtr env, Int32 capacity);

	/// <summary>
	/// JNI expects the slash-separated class name, for example java/lang/String, not the dotted
	/// form.
	/// </summary>
	public delegate IntPtr JNINativeInterface_FindClass(IntPtr env, String name);
	public delegate IntPtr JNINativeInterface_FromReflectedField(IntPtr env, IntPtr field);
	public delegate IntPtr JNINativeInterface_FromReflectedMethod(IntPtr env, IntPtr meth);
    public delegate IntPtr JNINativeInterface_DefineClass(IntPtr env, String name, IntPtr loader, Byte[] buf, IntPtr len);

	public delegate IntPtr JNINativeInterface_GetSuperClass(IntPtr env, IntPtr sub);
	public delegate Int32 JNINativeInterface_GetVersion(IntPtr env);
	public delegate IntPtr JNINativeInterface_ToReflectedMethod(IntPtr env, IntPtr cls, IntPtr meth, Boolean isStatic);

	/// <summary>
	/// Unicode marshals the string as UTF-16 to match jchar. Length counts UTF-16 code units, so
	/// "abc" gives 3.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Unicode)]
	internal delegate IntPtr JNI_NewString(IntPtr env, String value, Int32 length);

	// Calling Static methods
	[return: MarshalAs(UnmanagedType.U1)]
	internal delegate Boolean JNI_CallStaticBooleanMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Byte JNI_CallStaticByteMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate UInt16 JNI_CallStaticCharMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Double JNI_CallStaticDoubleMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Single JNI_CallStaticFloatMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Int32 JNI_CallStaticIntMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Int64 JNI_CallStaticLongMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	/// <summary>
	/// The result is a local reference, valid until its frame is popped or it is deleted.
	/// </summary>
	internal delegate IntPtr JNI_CallStaticObjectMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate Int16 JNI_CallStaticShortMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	internal delegate void JNI_CallStaticVoidMethod(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	// Calling "normal" methods.
	[return: MarshalAs(UnmanagedType.U1)]
	internal delegate Boolean JNI_CallBooleanMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Byte JNI_CallByteMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate UInt16 JNI_CallCharMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Double JNI_CallDoubleMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Single JNI_CallFloatMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Int32 JNI_CallIntMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Int64 JNI_CallLongMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	/// <summary>
	/// As with the static form, the returned object is a local reference.
	/// </summary>
	internal delegate IntPtr JNI_CallObjectMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Int16 JNI_CallShortMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate void JNI_CallVoidMethod(IntPtr env, IntPtr instanceId, IntPtr methodId, JValue[] args);

	internal delegate Int32 JNI_GetArrayLength(IntPtr env, IntPtr value);

	/// <summary>
	/// The signature uses JNI descriptor form, for example (Ljava/lang/String;)V, and constructors
	/// use the name &lt;init&gt;. An unknown method returns zero with an exception pending.
	/// </summary>
	internal delegate IntPtr JNI_GetMethodId(IntPtr env, IntPtr classId, String name, String signature);

	internal delegate IntPtr JNI_GetObjectArrayElement(IntPtr env, IntPtr array, Int32 index);

	internal delegate IntPtr JNI_GetObjectClass(IntPtr env, IntPtr instanceId);

	internal delegate IntPtr JNI_GetStaticFieldId(IntPtr env, IntPtr classId, String name, String signature);

	internal delegate IntPtr JNI_GetStaticObjectField(IntPtr env, IntPtr classId, IntPtr field);

	/// <summary>
	/// isCopy becomes nonzero when the chars are a copy. The pointer is not guaranteed
	/// zero-terminated and must be handed back through JNI_ReleaseStringChars.
	/// </summary>
	internal delegate IntPtr JNI_GetStringChars(IntPtr env, IntPtr value, ref Byte isCopy);

	/// <summary>
	/// methodId must be an &lt;init&gt; constructor of classId.
	/// </summary>
	internal delegate IntPtr JNI_NewObject(IntPtr env, IntPtr classId, IntPtr methodId, JValue[] args);

	/// <summary>
	/// initialElement is stored in every slot; zero leaves all elements null.
	/// </summary>
	internal delegate IntPtr JNI_NewObjectrray(IntPtr env, Int32 length, IntPtr classId, IntPtr initialElement);

	internal delegate void JNI_ReleaseStringChars(IntPtr env, IntPtr value, IntPtr chars);

	/// <summary>
	/// An index outside 0 to length-1 leaves an ArrayIndexOutOfBoundsException pending and stores
	/// nothing.
	/// </summary>
	internal delegate void JNI_SetObjectArrayElement(IntPtr env, IntPtr array, Int32 index, IntPtr value);

	// Working with array-values, there is some ugliness here...the return
	// value for newValueArray is an opaque pointer. That means convenience.
	// But getValueArrayRegion passes an opaque raw memory buffer. That means
	// I need to ask, per-type, what the underlying representation is to work
	// with the raw memory buffer, and even then, there is no proper way to
	// dereference an IntPtr via C#. So we have to use Marshal.ReadXXX to
	// get at the memory buffer.
	internal delegate IntPtr JNI_NewValueArray(IntPtr env, Int32 length);

	/// <summary>
	/// Copies length elements starting at start into buffer, which must hold length times the
	/// element size; ten ints need 40 bytes.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.StdCall)]
	internal delegate void JNI_GetValueArrayRegion(IntPtr env, IntPtr arrayPointer, Int32 start, Int32 length, IntPtr buffer);

	/// <summary>
	/// The reverse of the get form: reads length elements from buffer and writes them into the
	/// array from start.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.StdCall)]
	internal delegate void JNI_SetValueArrayRegion(IntPtr env, IntPtr arrayPointer, Int32 start, Int32 length, IntPtr buffer);
}
#pragma warning restore 1591
