/*
 * Declares conversions from a managed object to a JValue for call arguments, and from a Java
 * object, array or string handle to a requested managed type.
 */
#pragma warning disable 1591
using System;

namespace BranoMex.Hydra.Host.Java
{
    public interface IJavaValueConverters
    {
        JValue ConvertToJValue(object value);

        object ConvertFromJObject(nint/*JArrayRef, JObjectRef, JStringRef*/ value, Type expectedType);
        T ConvertFromJObject<T>(nint/*JArrayRef,JObjectRef,JStringRef*/ value);
    }

}
#pragma warning restore 1591
