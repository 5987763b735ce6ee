/*
 * Holds one C001 record: a fixed REG code and an IND_MOV string the caller sets.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC001
    {
        public string REG => "C001";

        public string IND_MOV { get; set; }
    }
}
