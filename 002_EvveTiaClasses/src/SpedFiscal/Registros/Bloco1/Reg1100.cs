/*
 * Holds a 1100 record of settable strings after a fixed REG code. The DT_* fields are strings too,
 * so date text is stored exactly as given, unlike the DateTime dates in the block 0 records.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1100
    {
        public string REG { get { return "1100"; } }
        public string IND_DOC { get; set; }
        public string NRO_DE { get; set; }
        public string DT_DE { get; set; }
        public string NAT_EXP { get; set; }
        public string NRO_RE { get; set; }
        public string DT_RE { get; set; }
        public string CHC_EMB { get; set; }
        public string DT_CHC { get; set; }
        public string DT_AVB { get; set; }
        public string TP_CHC { get; set; }
        public string PAIS { get; set; }
    }
}
