/*
 * Resolves display text for enum values by reflection over the member's field, looking first for
 * this attribute, then for DescriptionAttribute, then using the name; the extension method exposes
 * the same lookup as value.GetEnumDescription().
 */
using System;
using System.ComponentModel;
using System.Reflection;

namespace AlreLor.Utilities
{
    /// <summary>Gives an enum member a display text; members without it fall back to [Description] or their name.</summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class EnumDescriptionAttribute : Attribute
    {
        public EnumDescriptionAttribute(string description) { Description = description; }

        public string Description { get; }

        public static string GetEnumDescription(Enum value)
        {
            // A null value returns null instead of throwing from GetType.
            return value == null ? null : GetEnumDescription(value.GetType(), value);
        }

        public static string GetEnumDescription(Type enumType, object value)
        {
            string name = Enum.GetName(enumType, value);
            // A value matching no single member, such as a cast int or combined flags, has no name
            // and is returned as its number in text.
            if (name == null) return Convert.ToString(value);
            // Each enum member is a public static field, so its attributes are read from the
            // FieldInfo.
            FieldInfo fi = enumType.GetField(name);
            var ed = fi.GetCustomAttribute<EnumDescriptionAttribute>();
            if (ed != null) return ed.Description;
            var d = fi.GetCustomAttribute<DescriptionAttribute>();
            return d != null ? d.Description : name;
        }
    }

    public static class EnumDescriptionExtensions
    {
        public static string GetEnumDescription(this Enum value) => EnumDescriptionAttribute.GetEnumDescription(value);
    }
}
