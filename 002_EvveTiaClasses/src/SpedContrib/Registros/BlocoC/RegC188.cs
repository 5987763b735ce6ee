/*
 * Carries a C188 record: a constant REG code plus two string fields that are not checked.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC188
    {
        public string REG { get { return "C188"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
