/*
 * Plain data holder of double values: VdaInividual, Premiacao, and eight LB columns numbered by
 * twos from 20 to 34. It has no behavior.
 */
namespace EvveTia.Classes.Gestao
{
    public class TabelaMargemContribuicao
    {
        public double VdaInividual { get; set; }
        public double Premiacao { get; set; }
        public double LB20 { get; set; }
        public double LB22 { get; set; }
        public double LB24 { get; set; }
        public double LB26 { get; set; }
        public double LB28 { get; set; }
        public double LB30 { get; set; }
        public double LB32 { get; set; }
        public double LB34 { get; set; }
    }
}
