/*
 * Holds a 1400 record: a fixed REG code with COD_ITEM, MUN and VALOR, all strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco1
{
    public class Reg1400
    {
        public string REG { get { return "1400"; } }
        public string COD_ITEM { get; set; }
        public string MUN { get; set; }
        public string VALOR { get; set; }
    }
}
