/*
 * IND_MOV record with REG constant "A001"; the only setter is for IND_MOV.
 */
namespace EvveTia.Classes.SpedContrib.Registros.BlocoA
{
    public class RegA001
    {
        public string REG { get { return "A001"; } }
        public string IND_MOV { get; set; }
    }
}
