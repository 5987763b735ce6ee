/*
 * Holds one M611 record; each field is a plain string that callers set already formatted.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM611
    {
        #region Propiedades

        /// <summary>
        /// REG always returns 'M611' and cannot be set.
        /// </summary>
        public String REG
        {
            get { return "M611"; }
        }

        public string IND_TIP_COOP { get; set; }

        public string VL_BC_CONT_ANT_EXC_COOP { get; set; }

        public string VL_EXC_COOP_GER { get; set; }

        public string VL_EXC_ESP_COOP { get; set; }

        public string VL_BC_CONT { get; set; }

        #endregion
    }
}
