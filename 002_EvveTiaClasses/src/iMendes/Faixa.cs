/*
 * One bracket row: an iMendes bracket code and its ICMS rate.
 */
namespace EvveTia.Classes.iMendes
{
    public class Faixa
    {
        public int codFaixa { get; set; }
        public float aliquotaIcms { get; set; }
        public int crt { get; set; }
    }
}
