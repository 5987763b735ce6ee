/*
 * Carries a C489 record: a constant REG code plus two string fields that are not checked.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC489
    {
        public string REG { get { return "C489"; } }
        public string NUM_PROC { get; set; }
        public string IND_PROC { get; set; }
    }
}
