/*
 * Stores an item record's fields as unchecked strings with the fixed record code.
 */
namespace EvveTia.Classes.SpedContrib.Registros.Bloco0
{
    /// <summary>
    /// SPED Contribuições record 0200, with the fixed code in REG.
    /// </summary>
    public class Reg0200
    {
        public string REG { get { return "0200"; } }
        public string COD_ITEM { get; set; }
        public string DESCR_ITEM { get; set; }
        public string COD_BARRA { get; set; }
        public string COD_ANT_ITEM { get; set; }
        public string UNID_INV { get; set; }
        public string TIPO_ITEM { get; set; }
        public string COD_NCM { get; set; }
        public string EX_IPI { get; set; }
        public string COD_GEN { get; set; }
        public string COD_LST { get; set; }
        /// <summary>
        /// The rate is text, so its separator and decimal places are whatever the filler writes.
        /// </summary>
        public string ALIQ_ICMS { get; set; }
    }
}
