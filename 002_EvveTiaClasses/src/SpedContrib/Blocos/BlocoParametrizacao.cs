/*
 * Holds process-wide PIS and COFINS rates in static properties and reads a company's balances for
 * a period. ConfigurarPisCofins must run first, because SpedAliquotaSaldoPisCofins copies whatever
 * rates are set at that moment into its result.
 */
using EvveTia.Classes.AcessoDados;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    public class BlocoParametrizacao
    {
        public static decimal AliquotaPis { get; set; }
        public static decimal AliquotaCofins { get; set; }
        public static TipoEmpresaSpedContrib TipoEmpresaSpedContrib { get; set; }

        /// <summary>
        /// LucroReal sets 1.65 and 7.6, LucroPresumido sets 0.65 and 3, and any other value sets
        /// both rates to 0. The chosen type is stored as well.
        /// </summary>
        public static void ConfigurarPisCofins(TipoEmpresaSpedContrib tipoEmpresaSpedContrib)
        {
            TipoEmpresaSpedContrib = tipoEmpresaSpedContrib;
            if (tipoEmpresaSpedContrib == TipoEmpresaSpedContrib.LucroReal)
            {
                AliquotaPis = 1.65m;
                AliquotaCofins = 7.6m;
            }
            else if (tipoEmpresaSpedContrib == TipoEmpresaSpedContrib.LucroPresumido)
            {
                AliquotaPis = 0.65m;
                AliquotaCofins = 3;
            }
            else
            {
                AliquotaPis = 0;
                AliquotaCofins = 0;
            }
        }

        /// <summary>
        /// Always returns PisAliquota and CofinsAliquota. It adds SaldoPis and SaldoCofins for
        /// codEmpresa and periodo when SaldosPisCofinsPeriodo has a matching row. With no row, only
        /// the two rate keys exist; a second row makes Add throw on the duplicate key.
        /// </summary>
        public static Dictionary<string, decimal> SpedAliquotaSaldoPisCofins(int codEmpresa, int periodo)
        {
           
            StringBuilder st = new StringBuilder();
            Dictionary<string, decimal> dic = new Dictionary<string, decimal>();

           
            // Until ConfigurarPisCofins has run, both static rates are still the decimal default
            // of 0.
            dic.Add("PisAliquota", BlocoParametrizacao.AliquotaPis);
            dic.Add("CofinsAliquota", BlocoParametrizacao.AliquotaCofins);

            StringBuilder temp = new StringBuilder();
            temp.Append("Select SaldoPis,SaldoCofins  ");
            temp.Append("From SaldosPisCofinsPeriodo  ");
            temp.Append("Where CodEmpresa = @CodEmpresa ");
            temp.Append("And Periodo = @periodo ");

            using (var command = DAL.ObjectCommand())
            {
                command.CommandText = temp.ToString();
                command.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
                command.Parameters.Add(DAL.ObjectParameter("@periodo", periodo));

                using (var reader = DAL.GetDataReader(command))
                {
                    while (reader.Read())
                    {
                       dic.Add("SaldoPisPeriodoAnterior", reader.GetDecimal(0));
                       dic.Add("SaldoCofinsPeriodoAnterior", reader.GetDecimal(1));
                    }
                }
            }
            return dic;
        }
    }
}
