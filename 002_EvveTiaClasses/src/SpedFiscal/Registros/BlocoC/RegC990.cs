/*
 * Data holder for record "C990", whose QTD_LIN_C count is set as a string.
 */
namespace EvveTia.Classes.SpedFiscal.Registros.BlocoC
{
    public class RegC990
    {
        public string REG { get; } = "C990";
        public string QTD_LIN_C { get; set; }
    }
}
