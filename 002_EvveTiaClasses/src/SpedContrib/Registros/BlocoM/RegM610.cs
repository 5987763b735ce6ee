/*
 * Holds one M610 record as strings, one property per field, so any number or rate formatting is
 * done by the code that sets the properties.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM610
    {
        #region Propiedades

        /// <summary>
        /// REG is read-only and always returns 'M610', so every instance carries its record code
        /// without being set.
        /// </summary>
        public String REG
        {
            get { return "M610"; }
        }

        public string COD_CONT { get; set; }

        public string VL_REC_BRT { get; set; }

        public string VL_BC_CONT { get; set; }

        public string VL_AJUS_ACRES_BC_PIS { get; set; }

        public string VL_AJUS_REDUC_BC_PIS { get; set; }

        public string VL_BC_CONT_AJUS { get; set; }

        public string ALIQ_COFINS { get; set; }

        public string QUANT_BC_COFINS { get; set; }

        public string ALIQ_COFINS_QUANT { get; set; }

        public string VL_CONT_APUR { get; set; }

        public string VL_AJUS_ACRES { get; set; }

        public string VL_AJUS_REDUC { get; set; }

        public string VL_CONT_DIFER { get; set; }

        public string VL_CONT_DIFER_ANT { get; set; }

        public string VL_CONT_PER { get; set; }

        #endregion
    }
}
