/*
 * Marks a property with a format string; the constructor stores it in Format for later reading.
 */
using System;

namespace EvveTia.Classes.Notas.NFE
{
    [AttributeUsage(AttributeTargets.Property)]
    public class DecimalFormatterAttribute : Attribute
    {
        public DecimalFormatterAttribute(String formatString)
        {
            this.Format = formatString;
        }

        public String Format { get; set; }
    }
}
