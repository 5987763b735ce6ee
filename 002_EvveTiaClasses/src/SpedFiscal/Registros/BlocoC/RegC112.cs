/*
 * Data holder for record "C112": every field, including VL_DA and both dates, is a string, so
 * numbers and dates must be formatted before assignment.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC112
    {
        public string REG { get; } = "C112";
        public string COD_DA { get; set; }
        public string UF { get; set; }
        public string NUM_DA { get; set; }
        public string COD_AUT { get; set; }
        public string VL_DA { get; set; }
        public string DT_VCTO { get; set; }
        public string DT_PGTO { get; set; }
    }
}
