/*
 * Holds a 0305 record: a fixed REG code plus COD_CCUS, FUNC and VIDA_UTIL, all stored as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco0
{
    public class Reg0305
    {
        public string REG { get { return "0305"; } }
        public string COD_CCUS { get; set; }
        public string FUNC { get; set; }
        public string VIDA_UTIL { get; set; }
    }
}
