#pragma warning disable 1591
using System;

namespace BranoMex.Hydra.Host.Java
{

    public interface IJavaReflection
	{
        /// <summary>
        /// Returns a class handle, looked up either by class name or from an existing instance.
        /// </summary>
        nint/*JArrayRef, JObjectRef*/ GetClassId(String className);
        nint/*JArrayRef, JObjectRef*/ GetClassId(nint/*JArrayRef, JObjectRef*/ instanceId);

        /// <summary>
        /// signature uses the JNI type-descriptor form, and static and instance methods need their
        /// own lookup.
        /// </summary>
        nint/*JMethodId*/ GetMethodId(nint/*JArrayRef, JObjectRef*/ classId, String name, String signature);
        nint/*JMethodId*/ GetStaticMethodId(nint/*JArrayRef, JObjectRef*/ classId, String name, String signature);

        Boolean IsAssignableFrom(String className, String baseClassName);

		JavaObjectHandle CreateInstance(nint/*JArrayRef, JObjectRef*/ classId);

		/// <summary>
		/// Overloads differ only in how the result is produced: boxed as resultType, discarded, or
		/// converted to T.
		/// </summary>
		object CallStaticMethod(nint/*JArrayRef, JObjectRef*/ classId, nint/*JMethodId*/ methodId, Type resultType, params object[] args);
		void CallStaticMethod(nint/*JArrayRef, JObjectRef*/ classId, nint/*JMethodId*/ methodId, params object[] args);
		T CallStaticMethod<T>(nint/*JArrayRef, JObjectRef*/ classId, nint/*JMethodId*/ methodId, params object[] args);

        object CallMethod(nint/*JArrayRef, JObjectRef*/ instanceId, nint/*JMethodId*/ methodId, Type resultType, params object[] args);
        void CallMethod(nint/*JArrayRef, JObjectRef*/ instanceId, nint/*JMethodId*/ methodId, params object[] args);
        T CallMethod<T>(nint/*JArrayRef, JObjectRef*/ instanceId, nint/*JMethodId*/ methodId, params object[] args);
    }
}
#pragma warning restore 1591
