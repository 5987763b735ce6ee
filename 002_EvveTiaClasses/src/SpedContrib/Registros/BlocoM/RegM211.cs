/*
 * Holds an M211 record: five settable strings after the fixed REG. VL_BC_CONT is not checked
 * against the other fields.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM211
    {
        public string REG { get { return "M211"; } }
        public string IND_TIP_COOP { get; set; }
        public string VL_BC_CONT_ANT_EXC_COOP { get; set; }
        public string VL_EXC_COOP_GER { get; set; }
        public string VL_EXC_ESP_COOP { get; set; }
        public string VL_BC_CONT { get; set; }
    }
}
