/*
 * Record with fixed REG "D600" and eighteen settable strings: document identifiers, QTD_CONS, the
 * DT_DOC_INI and DT_DOC_FIN dates, and a run of VL_ values. Each property stores only what it is
 * given.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoD
{
    public class RegD600
    {
        public string REG { get { return "D600"; } }
        public string COD_MOD { get; set; }
        public string COD_MUN { get; set; }
        public string SER { get; set; }
        public string SUB { get; set; }
        public string IND_REC { get; set; }
        public string QTD_CONS { get; set; }
        public string DT_DOC_INI { get; set; }
        public string DT_DOC_FIN { get; set; }
        /// <summary>
        /// VL_DOC is not summed from VL_SERV, VL_TERC or the other fields; every VL_ field is set
        /// on its own.
        /// </summary>
        public string VL_DOC { get; set; }
        public string VL_DESC { get; set; }
        public string VL_SERV { get; set; }
        public string VL_SERV_NT { get; set; }
        public string VL_TERC { get; set; }
        public string VL_DA { get; set; }
        public string VL_BC_ICMS { get; set; }
        public string VL_ICMS { get; set; }
        public string VL_PIS { get; set; }
        public string VL_COFINS { get; set; }
    }
}
