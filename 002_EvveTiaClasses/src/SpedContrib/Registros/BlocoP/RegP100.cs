/*
 * Holds record P100 as strings, with REG always reading "P100". It holds a DT_INI to DT_FIN
 * period, revenue amounts, VL_EXC, VL_BC_CONT with ALIQ_CONT, and VL_CONT_APU.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoP {
    public class RegP100 {
        public string REG => "P100";
        public string DT_INI { get; set; }
        public string DT_FIN { get; set; }
        public string VL_REC_TOT_EST { get; set; }
        public string COD_ATIV_ECON { get; set; }
        public string VL_REC_ATIV_ESTAB { get; set; }
        public string VL_EXC { get; set; }
        public string VL_BC_CONT { get; set; }
        public string ALIQ_CONT { get; set; }
        public string VL_CONT_APU { get; set; }
        public string COD_CTA { get; set; }
        public string INFO_COMPL { get; set; }
    }
}
