/*
 * Holds record F200 as strings, with REG always reading "F200". Alongside the paired PIS and
 * COFINS fields, it carries sale data such as UNID_IMOB, NUM_CONT and DT_OPER, and the
 * VL_TOT_VEND, VL_REC_ACUM and VL_TOT_REC amounts.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoF {
    public class RegF200 {
        public string REG => "F200";
        public string IND_OPER { get; set; }
        public string UNID_IMOB { get; set; }
        public string IDENT_EMP { get; set; }
        public string DESC_UNID_IMOB { get; set; }
        public string NUM_CONT { get; set; }
        /// <summary>
        /// CPF_CNPJ_ADQU is a single untyped string, so its length and format are not checked here.
        /// </summary>
        public string CPF_CNPJ_ADQU { get; set; }
        public string DT_OPER { get; set; }
        public string VL_TOT_VEND { get; set; }
        public string VL_REC_ACUM { get; set; }
        public string VL_TOT_REC { get; set; }
        public string CST_PIS { get; set; }
        public string VL_BC_PIS { get; set; }
        public string ALIQ_PIS { get; set; }
        public string VL_PIS { get; set; }
        public string CST_COFINS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string ALIQ_COFINS { get; set; }
        public string VL_COFINS { get; set; }
        public string PERC_REC_RECEB { get; set; }
        public string IND_NAT_EMP { get; set; }
        public string INF_COMP { get; set; }
    }
}
