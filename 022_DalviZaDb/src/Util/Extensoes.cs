using System;
using System.Linq;

namespace DalviZa.Util
{
    /// <summary>
    /// Conversions of values read from the database or typed by the user. Strings are read in the
    /// current culture (the program's, pt-BR); null, DBNull and text that is not a number give 0.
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

        public static decimal ToDecimal(object valor)
        {
            if (valor == null || valor == DBNull.Value) return 0m;
            if (valor is string s)
                return decimal.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d) ? d : 0m;
            return Convert.ToDecimal(valor);
        }

        public static int ToInt32(object valor)
        {
            return (int)Math.Round(ToDecimal(valor), MidpointRounding.AwayFromZero);
        }

        public static long ToInt64(object valor)
        {
            return (long)Math.Round(ToDecimal(valor), MidpointRounding.AwayFromZero);
        }

        public static double ToDouble(object valor)
        {
            return (double)ToDecimal(valor);
        }

        public static float ToFloat(object valor)
        {
            return (float)ToDecimal(valor);
        }

        /// <summary>Rounds half away from zero, 2 places unless told.</summary>
        public static decimal RoundDecimal(decimal valor, int casas = 2)
        {
            return Math.Round(valor, casas, MidpointRounding.AwayFromZero);
        }

        /// <summary>DateTime.MinValue for null, DBNull or text that is not a date.</summary>
        public static DateTime ToDateTime(object valor)
        {
            if (valor == null || valor == DBNull.Value) return DateTime.MinValue;
            if (valor is DateTime d) return d;
            return DateTime.TryParse(Convert.ToString(valor), System.Globalization.CultureInfo.CurrentCulture,
                System.Globalization.DateTimeStyles.None, out var data) ? data : DateTime.MinValue;
        }

        /// <summary>True for true, "S", "1" and non-zero numbers.</summary>
        public static bool ToBoolean(object valor)
        {
            if (valor == null || valor == DBNull.Value) return false;
            if (valor is bool b) return b;
            var s = Convert.ToString(valor).Trim();
            return s.Equals("S", StringComparison.OrdinalIgnoreCase) || s.Equals("true", StringComparison.OrdinalIgnoreCase) || ToDecimal(s) != 0;
        }

        /// <summary>True when the text is a number in the current culture.</summary>
        public static bool IsNumeric(string valor)
        {
            return decimal.TryParse(valor, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out _);
        }
    }
}
