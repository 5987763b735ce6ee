/*
 * Declares a public class with no members, so it provides nothing callable.
 */
using DevExpress.XtraReports.Parameters;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;

namespace EvveTia.Classes.SpedFiscal.Blocos
{
    public class Bloco1DadosBd
    {
    }
}
