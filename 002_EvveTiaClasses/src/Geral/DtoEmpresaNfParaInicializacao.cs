/*
 * Fetches a company's corporate name and state code by joining the EmpresaNF table with the
 * Cidades table of another database on the city code. Gerenciador.Find maps the resulting row onto
 * this DTO.
 */
using System.Text;
using EvveTia.Classes.AcessoDados;

namespace EvveTia.Classes.Geral
{
    public class DtoEmpresaNfParaInicializacao
    {
        public static DtoEmpresaNfParaInicializacao GetInformacoes(int codEmpresa)
        {
            StringBuilder SQL = new StringBuilder();
            SQL.Append("Select EP.RazaoSocial, CI.UF FROM SoldarenNEW..EmpresaNF EP " +
                       "INNER JOIN DETNEW..Cidades CI On EP.CodCidade = CI.CodMunicipio " +
                       "WHERE EP.CodEmpresa = @1");

            var cmd = DAL.ObjectCommand();
            // The company code is bound as parameter @1 rather than concatenated into the SQL
            // text.
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));
            cmd.CommandText = SQL.ToString();

            return Gerenciador.Find<DtoEmpresaNfParaInicializacao>(cmd);
        }

        public string RazaoSocial { get; set; }
        public string UF { get; set; }
    }
}
