/*
 * Fixed REG "9900" plus REG_BLC and QTD_REG_BLC, both plain strings.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco9
{
    public class Reg9900
    {
        public string REG { get { return "9900"; } }
        public string REG_BLC { get; set; }
        public string QTD_REG_BLC { get; set; }
    }
}
