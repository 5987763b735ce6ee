using System;
using System.Linq;

namespace DalviZa.Util
{
    /// <summary>
    /// Enum descriptions and list membership. The conversions the callers write as x.ToDecimal() and the
    /// like are 002's EvveTia.Classes.Config.Extension, the namespace their files import.
    /// </summary>
    public static class Extensoes
    {
        /// <summary>The [Description] of an enum value, or its name when it has none.</summary>
        public static string GetDescription(this Enum valor)
        {
            var campo = valor.GetType().GetField(valor.ToString());
            var descricao = campo?.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false)
                .OfType<System.ComponentModel.DescriptionAttribute>().FirstOrDefault();
            return descricao?.Description ?? valor.ToString();
        }

        /// <summary>True when valor equals one of lista.</summary>
        public static bool IN<T>(T valor, params T[] lista)
        {
            return lista != null && lista.Contains(valor);
        }
    }
}
