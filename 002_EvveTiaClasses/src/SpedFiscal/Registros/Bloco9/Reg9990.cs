/*
 * Data holder for record "9990": QTD_LIN_9 is a string, so the caller formats the count.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco9
{
    public class Reg9990
    {
        public string REG { get { return "9990"; } }
        public string QTD_LIN_9 { get; set; }
    }
}
