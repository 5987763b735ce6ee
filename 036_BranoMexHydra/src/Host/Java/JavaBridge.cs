/*
 * Wraps one JNI environment pointer so managed code can look up Java classes and methods, call
 * them, and convert values in both directions. The constructor copies the JNI function table once,
 * and every later call goes through that table together with fEnvPtr. Class and instance method
 * ids are memoized in process-wide static dictionaries, and class ids are promoted to global
 * references so they outlive local frames. CallMethod and CallStaticMethod work inside a
 * JavaLocalFrame: they convert arguments with ConvertToJValue, pick the typed JNI call from the
 * requested .NET result type, and map object results through ConvertFromJObject. CheckException
 * turns a pending Java exception into a JavaPluginException that carries the Java message.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using BranoMex.Hydra;

namespace BranoMex.Hydra.Host.Java
{
    partial class JavaBridge : IJavaReflection, IJavaFrameManager, IJavaBridge, IJavaValueConverters
    {
        /// <summary>
        /// Under JNI rules a JNIEnv pointer is valid only on the thread it was obtained for, so
        /// this bridge is tied to that thread.
        /// </summary>
        readonly IntPtr fEnvPtr;
        /// <summary>
        /// Managed copy of the JNI function table, read once in the constructor; every JNI call in
        /// this class goes through it with fEnvPtr as the first argument.
        /// </summary>
        readonly JNINativeInterface fJniInterface;

        /// <summary>
        /// Shared by all bridge instances and never evicted; a class id cached here outlives any
        /// single bridge or local frame, and a failed lookup is not cached.
        /// </summary>
        private static readonly IDictionary<string, IntPtr> fClassIdCache = new ConcurrentDictionary<string, IntPtr>(Environment.ProcessorCount, 512);
        /// <summary>
        /// Shared by all bridge instances and keyed by GetMethodCacheId. Method ids are not
        /// references, so they are stored as returned. Only GetMethodId uses this cache; static
        /// method ids are never cached.
        /// </summary>
        private static readonly IDictionary<string, IntPtr> fMethodIdCache = new ConcurrentDictionary<string, IntPtr>(Environment.ProcessorCount, 512);
        /// <summary>
        /// Filled lazily by the first CheckException that finds a pending exception. It stays zero
        /// if the lookup fails, so the lookup is tried again next time.
        /// </summary>
        private static IntPtr fThrowableClassId = IntPtr.Zero;

        /// <summary>
        /// Builds the key from the class pointer's decimal value, "++", the name and the signature
        /// run together. For example, class 6699, "getMessage" and "()Ljava/lang/String;" give
        /// "6699++getMessage()Ljava/lang/String;".
        /// </summary>
        private static string GetMethodCacheId(IntPtr classId, string name, string signature)
        {
            return (classId.ToString() + "++" + name + signature);
        }

        /// <summary>
        /// A null argument list stays null. Otherwise element i becomes JValue i in the same order,
        /// and strings and arrays become new local references at this point.
        /// </summary>
        private JValue[] ConvertMethodParameters(object[] parameters)
        {
            if (parameters == null)
            {
                return null;
            }

            JValue[] result = new JValue[parameters.Length];
            for (int i = 0; i < parameters.Length; i++)
            {
                result[i] = ConvertToJValue(parameters[i]);
            }

            return result;
        }

        /// <summary>
        /// Each typed wrapper below forwards to the matching Call*MethodA entry, using the env
        /// pointer and the JValue array. None of them checks for a Java exception afterwards.
        /// </summary>
        private IntPtr CallStaticObjectMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticObjectMethodA(fEnvPtr, classId, methodId, args);
        }

        private bool CallStaticBooleanMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticBooleanMethodA(fEnvPtr, classId, methodId, args);
        }

        private byte CallStaticByteMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticByteMethodA(fEnvPtr, classId, methodId, args);
        }

        /// <summary>
        /// A Java char is an unsigned 16-bit UTF-16 unit, so it arrives as UInt16 and callers
        /// convert it to Char.
        /// </summary>
        private UInt16 CallStaticCharMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticCharMethodA(fEnvPtr, classId, methodId, args);
        }

        private short CallStaticShortMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticShortMethodA(fEnvPtr, classId, methodId, args);
        }

        private int CallStaticIntMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticIntMethodA(fEnvPtr, classId, methodId, args);
        }

        private long CallStaticLongMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticLongMethodA(fEnvPtr, classId, methodId, args);
        }

        private float CallStaticFloatMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticFloatMethodA(fEnvPtr, classId, methodId, args);
        }

        private double CallStaticDoubleMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallStaticDoubleMethodA(fEnvPtr, classId, methodId, args);
        }

        /// <summary>
        /// Returns null so the void case fits the object-returning dispatch in CallStaticMethod.
        /// </summary>
        private object CallStaticVoidMethod(IntPtr classId, IntPtr methodId, params JValue[] args)
        {
            fJniInterface.CallStaticVoidMethodA(fEnvPtr, classId, methodId, args);
            return null;
        }

        /// <summary>
        /// These instance counterparts of the static wrappers take an object reference in place of
        /// a class id.
        /// </summary>
        private IntPtr CallObjectMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallObjectMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private bool CallBooleanMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallBooleanMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private byte CallByteMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallByteMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private UInt16 CallCharMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallCharMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private short CallShortMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallShortMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private int CallIntMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallIntMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private long CallLongMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallLongMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private float CallFloatMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallFloatMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private double CallDoubleMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            return fJniInterface.CallDoubleMethodA(fEnvPtr, instanceId, methodId, args);
        }

        private object CallVoidMethod(IntPtr instanceId, IntPtr methodId, params JValue[] args)
        {
            fJniInterface.CallVoidMethodA(fEnvPtr, instanceId, methodId, args);
            return null;
        }

        /// <summary>
        /// Uses double-checked lookup: a lock-free read first, then a second read under a lock on
        /// the cache, so concurrent first requests for the same name call FindClass only once.
        /// </summary>
        public IntPtr GetClassId(string className)
        {
            IntPtr classId;

            if (fClassIdCache.TryGetValue(className, out classId))
            {
                return classId;
            }

            lock (fClassIdCache)
            {
                if (fClassIdCache.TryGetValue(className, out classId))
                {
                    return classId;
                }

                // Class names use JNI slash form, as in "java/lang/String"; a class that is not
                // found returns IntPtr.Zero and is not cached.
                classId = fJniInterface.FindClass(fEnvPtr, className);
                if (classId != IntPtr.Zero)
                {
                    IntPtr localClassId = classId;
                    // FindClass returns a local reference that dies when its frame is popped. The
                    // cache therefore stores a global reference and frees the local one.
                    classId = fJniInterface.NewGlobalRef(fEnvPtr, localClassId);
                    fJniInterface.DeleteLocalRef(fEnvPtr, localClassId);
                    fClassIdCache[className] = classId;
                }

                return classId;
            }
        }

        /// <summary>
        /// Returns the object's class as a new local reference, which is neither cached nor global.
        /// It is freed when the enclosing frame pops or through DeleteLocalReference.
        /// </summary>
        public IntPtr GetClassId(IntPtr instanceId)
        {
            return fJniInterface.GetObjectClass(fEnvPtr, instanceId);
        }

        /// <summary>
        /// Uses the same double-checked pattern as GetClassId. JNI method ids stay valid while
        /// their class is loaded, so no reference handling is needed. A zero result is not cached,
        /// and the JNI exception raised by a failed lookup stays pending for the caller's
        /// CheckException.
        /// </summary>
        public IntPtr GetMethodId(IntPtr classId, string name, string signature)
        {
            string methodCacheId = GetMethodCacheId(classId, name, signature);
            IntPtr methodId;

            if (fMethodIdCache.TryGetValue(methodCacheId, out methodId))
            {
                return methodId;
            }

            lock (fMethodIdCache)
            {
                if (fMethodIdCache.TryGetValue(methodCacheId, out methodId))
                {
                    return methodId;
                }

                methodId = fJniInterface.GetMethodID(fEnvPtr, classId, name, signature);
                if (methodId != IntPtr.Zero)
                {
                    fMethodIdCache[methodCacheId] = methodId;
                }

                return methodId;
            }
        }

        /// <summary>
        /// Unlike GetMethodId, this does a fresh JNI lookup on every call.
        /// </summary>
        public IntPtr GetStaticMethodId(IntPtr classId, string name, string signature)
        {
            return fJniInterface.GetStaticMethodID(fEnvPtr, classId, name, signature);
        }

        /// <summary>
        /// Returns true when an instance of className can be assigned to baseClassName. For
        /// example, ("java/lang/String", "java/lang/Object") gives true. The base class is looked
        /// up only if the first lookup succeeded, so no second FindClass runs while the first
        /// failure's Java exception is pending.
        /// </summary>
        public bool IsAssignableFrom(string className, string baseClassName)
        {
            IntPtr classId;
            IntPtr baseClassId;

            classId = GetClassId(className);
            baseClassId = (classId == IntPtr.Zero) ? IntPtr.Zero : GetClassId(baseClassName);

            if (classId == IntPtr.Zero || baseClassId == IntPtr.Zero)
            {
                // Drops the pending Java error from the failed lookup before the managed exception
                // is thrown, so the JVM is not left with an exception pending.
                ClearException();
                throw new JvmException("At least one of the requested classes is not accessible: " + className + ", " + baseClassName);
            }

            return fJniInterface.IsAssignableFrom(fEnvPtr, classId, baseClassId);
        }

        /// <summary>
        /// Calls the no-argument constructor "&lt;init&gt;" with "()V". The first CheckException
        /// reports a missing constructor before NewObjectA runs. The second reports an exception
        /// thrown by the constructor. No local frame is opened here.
        /// </summary>
        public JavaObjectHandle CreateInstance(IntPtr classId)
        {
            IntPtr methodId = GetMethodId(classId, "<init>", "()V");
            CheckException();
            IntPtr instanceId = fJniInterface.NewObjectA(fEnvPtr, classId, methodId, new JValue[0]);
            CheckException();
            return new JavaObjectHandle(this, instanceId);
        }

        /// <summary>
        /// The frame is opened before the arguments are converted, so the Java strings and arrays
        /// that ConvertToJValue creates are local references owned by this frame. Object results
        /// are converted before the frame is disposed. A Java exception thrown by the callee is not
        /// checked here.
        /// </summary>
        public object CallStaticMethod(IntPtr classId, IntPtr methodId, Type resultType, params object[] args)
        {
            using (IJavaFrame jFrame = new JavaLocalFrame(this))
            {
                JValue[] jargs = ConvertMethodParameters(args);

                // Handles, strings and every array type are Java objects, so they come back
                // through the object call and are mapped by ConvertFromJObject. A Java null gives
                // a C# null.
                if (resultType == typeof(JavaObjectHandle) ||
                    resultType == typeof(JavaObjectHandle[]) ||
                    resultType == typeof(Boolean[]) ||
                    resultType == typeof(Byte[]) ||
                    resultType == typeof(Char[]) ||
                    resultType == typeof(Int16[]) ||
                    resultType == typeof(Int32[]) ||
                    resultType == typeof(Int64[]) ||
                    resultType == typeof(Single[]) ||
                    resultType == typeof(Double[]) ||
                    resultType == typeof(String) ||
                    resultType == typeof(String[]))
                {
                        return this.ConvertFromJObject(this.CallStaticObjectMethod(classId, methodId, jargs), resultType);
                }
                else if (resultType == typeof(Boolean))
                {
                    return this.CallStaticBooleanMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Byte))
                {
                    return this.CallStaticByteMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Char))
                {
                    // Maps the UTF-16 unit to the same code unit, so 65 becomes 'A'.
                    return Convert.ToChar(this.CallStaticCharMethod(classId, methodId, jargs));
                }
                else if (resultType == typeof(Int16))
                {
                    return this.CallStaticShortMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Int32))
                {
                    return this.CallStaticIntMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Int64))
                {
                    return this.CallStaticLongMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Single))
                {
                    return this.CallStaticFloatMethod(classId, methodId, jargs);
                }
                else if (resultType == typeof(Double))
                {
                    return this.CallStaticDoubleMethod(classId, methodId, jargs);
                }
                else if (resultType == null)
                {
                    return this.CallStaticVoidMethod(classId, methodId, jargs);
                }
                else
                {
                    throw new NotSupportedException(string.Format("Method result type {0} is not supported", resultType));
                }
            } // end using
        }

        /// <summary>
        /// Passes a null result type so the void branch runs.
        /// </summary>
        public void CallStaticMethod(IntPtr classId, IntPtr methodId, params object[] args)
        {
            CallStaticMethod(classId, methodId, null, args); // discard result
        }

        /// <summary>
        /// Uses the same dispatch as CallStaticMethod, but on an instance reference. Under JNI
        /// rules the method id must belong to the instance's class or one of its superclasses.
        /// </summary>
        public object CallMethod(IntPtr instanceId, IntPtr methodId, Type resultType, params object[] args)
        {
            using (IJavaFrame jFrame = new JavaLocalFrame(this))
            {

                JValue[] jargs = ConvertMethodParameters(args);

                if (resultType == typeof(JavaObjectHandle) ||
                    resultType == typeof(JavaObjectHandle[]) ||
                    resultType == typeof(Boolean[]) ||
                    resultType == typeof(Byte[]) ||
                    resultType == typeof(Char[]) ||
                    resultType == typeof(Int16[]) ||
                    resultType == typeof(Int32[]) ||
                    resultType == typeof(Int64[]) ||
                    resultType == typeof(Single[]) ||
                    resultType == typeof(Double[]) ||
                    resultType == typeof(String) ||
                    resultType == typeof(String[]))
                {
                        return this.ConvertFromJObject(this.CallObjectMethod(instanceId, methodId, jargs), resultType);
                }
                else if (resultType == typeof(Boolean))
                {
                    return this.CallBooleanMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Byte))
                {
                    return this.CallByteMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Char))
                {
                    return Convert.ToChar(this.CallCharMethod(instanceId, methodId, jargs));
                }
                else if (resultType == typeof(Int16))
                {
                    return this.CallShortMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Int32))
                {
                    return this.CallIntMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Int64))
                {
                    return this.CallLongMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Single))
                {
                    return this.CallFloatMethod(instanceId, methodId, jargs);
                }
                else if (resultType == typeof(Double))
                {
                    return this.CallDoubleMethod(instanceId, methodId, jargs);
                }
                else if (resultType == null)
                {
                    return this.CallVoidMethod(instanceId, methodId, jargs);
                }
                else
                {
                    throw new NotSupportedException(string.Format("Method result type {0} is not supported", resultType));
                }
            }
        }

        public void CallMethod(IntPtr instanceId, IntPtr methodId, params object[] args)
        {
            CallMethod(instanceId, methodId, null, args); // discard result
        }

        /// <summary>
        /// ExceptionOccurred returns a reference to the pending throwable, or zero when no
        /// exception is pending.
        /// </summary>
        public void CheckException()
        {
            IntPtr exceptionPtr = fJniInterface.ExceptionOccurred(fEnvPtr);

            if (exceptionPtr == IntPtr.Zero)
            {
                return;
            }

            // The exception must be cleared first, because the JNI lookups and the getMessage call
            // below are not allowed while an exception is pending.
            ClearException();

            if (fThrowableClassId == IntPtr.Zero)
            {
                fThrowableClassId = GetClassId("java/lang/Throwable");
            }

            IntPtr getMessageId = GetMethodId(fThrowableClassId, "getMessage", "()Ljava/lang/String;");
            // getMessage may return null. ConvertToString then returns null, so the
            // JavaPluginException carries a null message.
            string jErrorMessage = ConvertToString(CallObjectMethod(exceptionPtr, getMessageId));

            throw new JavaPluginException(jErrorMessage);
        }

        public void ClearException()
        {
            fJniInterface.ExceptionClear(fEnvPtr);
        }

        /// <summary>
        /// JNI returns 0 on success. On failure it returns a negative value and leaves an
        /// OutOfMemoryError pending, which CheckException reports first with the Java message.
        /// </summary>
        public void PushLocalFrame(int capacity)
        {
            int result = fJniInterface.PushLocalFrame(fEnvPtr, capacity);
            CheckException();

            if (result != 0)
            {
                throw new JvmException("Local frame not allocated");
            }
        }

        public void PopLocalFrame()
        {
            // A zero result reference means nothing is carried out to the outer frame. Every local
            // reference created since the matching push becomes invalid.
            fJniInterface.PopLocalFrame(fEnvPtr, IntPtr.Zero);
            CheckException();
        }

        /// <summary>
        /// Global references are not freed by frame pops; each one must be released with
        /// DeleteGlobalReference.
        /// </summary>
        public IntPtr NewGlobalReference(IntPtr objectId)
        {
            return fJniInterface.NewGlobalRef(fEnvPtr, objectId);
        }

        public void DeleteGlobalReference(IntPtr objectId)
        {
            fJniInterface.DeleteGlobalRef(fEnvPtr, objectId);
        }

        public IntPtr NewLocalReference(IntPtr objectId)
        {
            return fJniInterface.NewLocalRef(fEnvPtr, objectId);
        }

        public void DeleteLocalReference(IntPtr objectId)
        {
            fJniInterface.DeleteLocalRef(fEnvPtr, objectId);
        }

        /// <summary>
        /// A JNIEnv points to a pointer to the function table. ReadIntPtr follows that pointer
        /// once, and PtrToStructure copies the table into fJniInterface.
        /// </summary>
        public JavaBridge(IntPtr envPtr)
        {
            fEnvPtr = envPtr;
            fJniInterface = (JNINativeInterface)System.Runtime.InteropServices.Marshal.PtrToStructure(System.Runtime.InteropServices.Marshal.ReadIntPtr(fEnvPtr), typeof(JNINativeInterface));
        }

        /// <summary>
        /// Calls the static PluginLoader.loadDescriptorsForInterop(String) through the generic
        /// CallStaticMethod. Each returned string is deserialized into one descriptor, and their
        /// order is kept.
        /// </summary>
        public IList<IJarClassDescriptor> LoadJarDescription(string filename)
        {
            var classId = GetClassId("com/branomex/hydra/PluginLoader");
            var methodId = GetStaticMethodId(classId, "loadDescriptorsForInterop", "(Ljava/lang/String;)[Ljava/lang/String;");
            var descriptorStrs = CallStaticMethod<string[]>(classId, methodId, filename);
            var descriptors = new List<IJarClassDescriptor>(descriptorStrs.Length);
            var deserializer = new JarClassDescriptorDeserializer();

            for (int i = 0; i < descriptorStrs.Length; ++i)
            {
                descriptors.Add(deserializer.Deserialize(descriptorStrs[i]));
            }

            return descriptors;
        }

        /// <summary>
        /// Calls the static PluginLoader.loadClasses(String) with a void result.
        /// </summary>
        public void LoadJarClasses(string filename)
        {
            var classId = GetClassId("com/branomex/hydra/PluginLoader");
            var methodId = GetStaticMethodId(classId, "loadClasses", "(Ljava/lang/String;)V");
            CallStaticMethod(classId, methodId, filename);
        }

        /// <summary>
        /// Passes the handle's raw reference without creating a new one.
        /// </summary>
        private JValue ConvertToJValue(JavaObjectHandle value)
        {
            return new JValue { l = value.DangerousGetHandle() };
        }

        /// <summary>
        /// A null string becomes a zero reference, which Java sees as null. Otherwise NewString
        /// builds a local reference from value.Length UTF-16 units, so "héllo" gives 5.
        /// </summary>
        private JValue ConvertToJValue(string value)
        {
            IntPtr stringId = (value == null) ? IntPtr.Zero : fJniInterface.NewString(fEnvPtr, value, value.Length);
            return new JValue { l = stringId };
        }

        /// <summary>
        /// Creates a java.lang.String array whose elements all start as null. Null entries are
        /// skipped and stay null, so {"a", null, "b"} gives a length-3 array with index 1 null.
        /// </summary>
        private JValue ConvertToJValue(string[] value)
        {
            IntPtr stringClassId = GetClassId("java/lang/String");
            IntPtr arrayId = fJniInterface.NewObjectArray(fEnvPtr, value.Length, stringClassId, IntPtr.Zero);
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] == null)
                {
                    continue;
                }

                var jarg = ConvertToJValue(value[i]);
                fJniInterface.SetObjectArrayElement(fEnvPtr, arrayId, i, jarg.l);
            }

            return new JValue { l = arrayId };
        }

        /// <summary>
        /// Each primitive overload sets the jvalue union field for its JNI type: z boolean, b byte,
        /// c char, s short, i int, j long, f float, d double.
        /// </summary>
        private JValue ConvertToJValue(Boolean value)
        {
            return new JValue { z = value };
        }

        private JValue ConvertToJValue(Byte value)
        {
            return new JValue { b = value };
        }

        private JValue ConvertToJValue(Char value)
        {
            // Stores the UTF-16 unit, so 'A' becomes 65.
            return new JValue { c = Convert.ToUInt16(value) };
        }

        private JValue ConvertToJValue(Int16 value)
        {
            return new JValue { s = value };
        }

        private JValue ConvertToJValue(Int32 value)
        {
            return new JValue { i = value };
        }

        private JValue ConvertToJValue(Int64 value)
        {
            return new JValue { j = value };
        }

        private JValue ConvertToJValue(Single value)
        {
            return new JValue { f = value };
        }

        private JValue ConvertToJValue(Double value)
        {
            return new JValue { d = value };
        }

        /// <summary>
        /// Dispatches on the exact runtime type, so a derived type falls through to
        /// NotSupportedException. A null becomes a Java null reference, and a JValue passes through
        /// unchanged so callers can supply prebuilt values.
        /// </summary>
        public JValue ConvertToJValue(object value)
        {
            if (value == null)
            {
                return new JValue { l = IntPtr.Zero };
            }

            Type valueType = value.GetType();
            if (valueType == typeof(JValue))
            {
                return (JValue)value;
            }
            else if (valueType == typeof(JavaObjectHandle))
            {
                return ConvertToJValue(value as JavaObjectHandle);
            }
            else if (valueType == typeof(string))
            {
                return ConvertToJValue(value as string);
            }
            else if (valueType == typeof(string[]))
            {
                return ConvertToJValue(value as string[]);
            }
            else if (valueType == typeof(Boolean))
            {
                return ConvertToJValue((Boolean)value);
            }
            else if (valueType == typeof(Boolean[]))
            {
                return ConvertToJValue(value as Boolean[]);
            }
            else if (valueType == typeof(Byte))
            {
                return ConvertToJValue((Byte)value);
            }
            else if (valueType == typeof(Byte[]))
            {
                return ConvertToJValue(value as Byte[]);
            }
            else if (valueType == typeof(Char))
            {
                return ConvertToJValue((Char)value);
            }
            else if (valueType == typeof(Char[]))
            {
                return ConvertToJValue(value as Char[]);
            }
            else if (valueType == typeof(Int16))
            {
                return ConvertToJValue((Int16)value);
            }
            else if (valueType == typeof(Int16[]))
            {
                return ConvertToJValue(value as Int16[]);
            }
            else if (valueType == typeof(Int32))
            {
                return ConvertToJValue((Int32)value);
            }
            else if (valueType == typeof(Int32[]))
            {
                return ConvertToJValue(value as Int32[]);
            }
            else if (valueType == typeof(Int64))
            {
                return ConvertToJValue((Int64)value);
            }
            else if (valueType == typeof(Int64[]))
            {
                return ConvertToJValue(value as Int64[]);
            }
            else if (valueType == typeof(Single))
            {
                return ConvertToJValue((Single)value);
            }
            else if (valueType == typeof(Single[]))
            {
                return ConvertToJValue(value as Single[]);
            }
            else if (valueType == typeof(Double))
            {
                return ConvertToJValue((Double)value);
            }
            else if (valueType == typeof(Double[]))
            {
                return ConvertToJValue(value as Double[]);
            }
            else
            {
                throw new NotSupportedException(string.Format("Value of type {0} cannot be converted to an JValue", valueType));
            }
        }
        /// <summary>
        /// Wraps the reference as given, without creating a new reference.
        /// </summary>
        private JavaObjectHandle ConvertToJavaObjectHandle(IntPtr value)
        {
            return new JavaObjectHandle(this, value);
        }

        /// <summary>
        /// Each element from GetObjectArrayElement is a new local reference wrapped in its own
        /// handle. A Java null element gives a handle with a zero reference, and a zero-length
        /// array gives an empty result.
        /// </summary>
        private JavaObjectHandle[] ConvertToJavaObjectHandleArray(IntPtr value)
        {
            int arrayLength = fJniInterface.GetArrayLength(fEnvPtr, value);
            JavaObjectHandle[] result = new JavaObjectHandle[arrayLength];

            for (int i = 0; i < arrayLength; i++)
            {
                IntPtr elementPtr = fJniInterface.GetObjectArrayElement(fEnvPtr, value, i);
                result[i] = new JavaObjectHandle(this, elementPtr);
            }

            return result;
        }

        /// <summary>
        /// Zero maps to null. GetStringChars may pin or copy the characters, and the isCopy flag
        /// reports which but is ignored. Every Get is paired with ReleaseStringChars once the
        /// managed string is built.
        /// </summary>
        private string ConvertToString(IntPtr value)
        {
            if (value == IntPtr.Zero)
            {
                return null;
            }

            byte isCopy = 0;
            IntPtr jchars = fJniInterface.GetStringChars(fEnvPtr, value, ref isCopy);
            string result = System.Runtime.InteropServices.Marshal.PtrToStringUni(jchars);
            fJniInterface.ReleaseStringChars(fEnvPtr, value, jchars);

            return result;
        }

        /// <summary>
        /// Each element is converted through ConvertToString, so Java null elements become null
        /// strings.
        /// </summary>
        private string[] ConvertToStringArray(IntPtr value)
        {
            int arrayLength = fJniInterface.GetArrayLength(fEnvPtr, value);
            string[] result = new string[arrayLength];

            for (int i = 0; i < arrayLength; i++)
            {
                IntPtr elementPtr = fJniInterface.GetObjectArrayElement(fEnvPtr, value, i);
                result[i] = ConvertToString(elementPtr);
            }

            return result;
        }

        /// <summary>
        /// The zero and null checks come first, so a Java null gives null for any requested type.
        /// Scalar types are not accepted here; typeof(int), for example, throws
        /// NotSupportedException.
        /// </summary>
        public object ConvertFromJObject(IntPtr value, Type expectedType)
        {
            if (value == IntPtr.Zero || expectedType == null)
            {
                return null;
            }

            if (expectedType == typeof(JavaObjectHandle))
            {
                return ConvertToJavaObjectHandle(value);
            }
            else if (expectedType == typeof(JavaObjectHandle[]))
            {
                return ConvertToJavaObjectHandleArray(value);
            }
            else if (expectedType == typeof(string))
            {
                return ConvertToString(value);
            }
            else if (expectedType == typeof(string[]))
            {
                return ConvertToStringArray(value);
            }
            else if (expectedType == typeof(Boolean[]))
            {
                return ConvertToBooleanArray(value);
            }
            else if (expectedType == typeof(Byte[]))
            {
                return ConvertToByteArray(value);
            }
            else if (expectedType == typeof(Char[]))
            {
                return ConvertToCharArray(value);
            }
            else if (expectedType == typeof(Int16[]))
            {
                return ConvertToShortArray(value);
            }
            else if (expectedType == typeof(Int32[]))
            {
                return ConvertToIntArray(value);
            }
            else if (expectedType == typeof(Int64[]))
            {
                return ConvertToLongArray(value);
            }
            else if (expectedType == typeof(Single[]))
            {
                return ConvertToFloatArray(value);
            }
            else if (expectedType == typeof(Double[]))
            {
                return ConvertToDoubleArray(value);
            }
            else
            {
                throw new NotSupportedException(string.Format("Value of type {0} cannot be converted from an JObject", expectedType));
            }
        }
    }
}
