/*
 * Holds an M001 record: a constant REG and one settable IND_MOV string.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoM
{
    public class RegM001
    {
        public string REG { get { return "M001"; } }
        public string IND_MOV { get; set; }
    }
}
