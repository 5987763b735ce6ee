/*
 * IND_MOV record with REG constant "C001", the same shape as RegA001.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoC
{
    public class RegC001
    {
        public string REG { get { return "C001"; } }
        public string IND_MOV { get; set; }
    }
}
