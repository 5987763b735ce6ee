/*
 * Record with constant REG "0190" and two settable strings, UNID and DESCR.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    public class Reg0190
    {
        public string REG { get { return "0190"; } }
        public string UNID { get; set; }
        public string DESCR { get; set; }
    }
}
