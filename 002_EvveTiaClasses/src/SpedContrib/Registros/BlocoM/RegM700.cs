/*
 * Holds one M700 record; every field is a string set by callers.
 */
using System;

namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM700
    {
        #region Propiedades

        public String REG
        {
            get { return "M700"; }
        }

        public string COD_CONT { get; set; }

        public string VL_CONT_APUR_DIFER { get; set; }

        public string NAT_CRED_DESC { get; set; }

        public string VL_CRED_DESC_DIFER { get; set; }

        public string VL_CONT_DIFER_ANT { get; set; }

        /// <summary>
        /// PER_APUR and DT_RECEB are plain strings, so period and date formatting happens before
        /// assignment.
        /// </summary>
        public string PER_APUR { get; set; }

        public string DT_RECEB { get; set; }

        #endregion
    }
}
