/*
 * Carries a C198 record shaped like C188: a constant REG code and two string fields that are not
 * checked.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC198
    {
        public string REG { get { return "C198"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
