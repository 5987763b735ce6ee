/*
 * Provides string helpers for comparing and formatting dates and times. Every method needs
 * non-null input, and the date helpers parse with the server culture, so unparsable text throws.
 */
using EvveTia.Classes.Config;
using System;

namespace WEBBI
{
    public class Validacoes
    {
        /// <summary>
        /// Strings of 10 characters or fewer are returned untouched; longer ones are parsed and
        /// reformatted as dd/MM/yyyy.
        /// </summary>
        public string formataDataToDataTime(string data)
        {
            if (data.Length > 10)
            {
                data = Convert.ToDateTime(data).ToString("dd/MM/yyyy");
            }

            return data;
        }

        public bool isDataInicioMaiorQFinal(string dataInicio, string dataFim)
        {
            // This is true only when the start is strictly later, so equal dates give false.
            if (Convert.ToDateTime(dataInicio) > Convert.ToDateTime(dataFim))
            {
                return true;
            }

            return false;
        }

        public bool isHoraInicioIgualOuMaiorQFinal(string dataInicio, string dataFim)
        {
            if (dataInicio.Equals(dataInicio))
            {
                dataInicio = dataInicio.Replace(":", "");
                dataFim = dataFim.Replace(":", "");
                // Colons are removed and the rest is compared as integers, so "08:30" becomes 830
                // and "10:00" becomes 1000, giving false.
                if (int.Parse(dataInicio) >= int.Parse(dataFim))
                {
                    return true;
                }

                return false;
            }

            return false;
        }

        public bool isDataInicioIgualQFinal(string dataInicio, string dataFim)
        {
            // Ordinal string equality, so the same day written in two formats counts as different.
            if (dataInicio.Equals(dataFim))
            {
                return true;
            }

            return false;
        }
    }

}
