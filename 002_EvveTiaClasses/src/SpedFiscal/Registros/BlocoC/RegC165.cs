/*
 * Data holder for record "C165": it carries the same COD_PART, VEIC_ID, QTD_VOL, PESO_BRT,
 * PESO_LIQ and UF_ID fields as RegC160, plus COD_AUT, NR_PASSE, HORA, TEMPER, NOM_MOT and CPF, all
 * as strings.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC165
    {
        public string REG { get; } = "C165";
        public string COD_PART { get; set; }
        public string VEIC_ID { get; set; }
        public string COD_AUT { get; set; }
        public string NR_PASSE { get; set; }
        /// <summary>
        /// HORA is a string, so the caller fixes its time layout.
        /// </summary>
        public string HORA { get; set; }
        public string TEMPER { get; set; }
        public string QTD_VOL { get; set; }
        public string PESO_BRT { get; set; }
        public string PESO_LIQ { get; set; }
        public string NOM_MOT { get; set; }
        public string CPF { get; set; }
        public string UF_ID { get; set; }
    }
}
