/*
 * Data holder for record "9900": each instance pairs one REG_BLC value with its QTD_REG_BLC, both
 * kept as text.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.Bloco9
{
    public class Reg9900
    {
        public string REG { get { return "9900"; } }
        public string REG_BLC { get; set; }
        public string QTD_REG_BLC { get; set; }
    }
}
