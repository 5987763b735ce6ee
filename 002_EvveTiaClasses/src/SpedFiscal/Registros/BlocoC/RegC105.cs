/*
 * Data holder for record "C105": OPER and UF are free text stored as given.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC105
    {
        /// <summary>
        /// REG is get-only and set by its initializer, so callers cannot change it.
        /// </summary>
        public string REG { get; } = "C105";
        public string OPER { get; set; }
        public string UF { get; set; }
    }
}
