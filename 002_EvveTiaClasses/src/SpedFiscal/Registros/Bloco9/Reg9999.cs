/*
 * Data holder for record "9999", holding a fixed REG and one caller-set QTD_LIN_9 string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco9
{
    public class Reg9999
    {
        public string REG { get { return "9999"; } }
        public string QTD_LIN_9 { get; set; }
    }
}
