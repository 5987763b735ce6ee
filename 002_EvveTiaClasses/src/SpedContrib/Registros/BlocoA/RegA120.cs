/*
 * Record with read-only REG "A120" and eight strings: VL_ values, DT_PAG_PIS and DT_PAG_COFINS,
 * and LOC_EXE_SERV. None of the dates or values is parsed, so each holds exactly the text
 * assigned.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA120
    {
        public string REG { get { return "A120"; } }
        public string VL_TOT_SERV { get; set; }
        public string VL_BC_PIS { get; set; }
        public string VL_PIS_IMP { get; set; }
        public string DT_PAG_PIS { get; set; }
        public string VL_BC_COFINS { get; set; }
        public string VL_COFINS_IMP { get; set; }
        public string DT_PAG_COFINS { get; set; }
        public string LOC_EXE_SERV { get; set; }
    }
}
