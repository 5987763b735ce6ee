/*
 * Data holder for record "1001": REG is read-only, and the caller sets IND_MOV as text.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1001
    {
        /// <summary>
        /// REG has no setter, so no instance can carry any other code.
        /// </summary>
        public string REG { get { return "1001"; } }

        public string IND_MOV { get; set; }
    }
}
