/*
 * Reads the payable entries that the F100 register needs. It joins each entry to the supplier's
 * Pessoa row to get the document number, and keeps entries with status 'B' for one company, within
 * a date range, on the cost center held in the CENTROCUSTOALUGUEL setting. The setting becomes an
 * integer parameter, the company code and dates go in as command parameters, and Gerenciador.ListT
 * turns the command into a ContasAPagar list.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Financeiro;
using System;
using System.Collections.Generic;
using System.Text;

namespace EvveTia.Classes.SpedContrib.Blocos
{
    /// <summary>
    /// Classe para atribuir os dados referente a estrutura do Bloco F
    /// </summary>
    public class BlocoFDadosBb
    {
        /// <summary>
        /// Registro F100, informar os dados do NFSE 
        /// </summary>
        /// <param name="codEmpresa">Codigo da Empresa</param>
        /// <param name="dataInicial">Data de Inicio da compensacao</param>
        /// <param name="dataFinal">Data da Fim da Compensacao</param>
        public static List<ContasAPagar> SpedRegF100(int codEmpresa, DateTime dataInicial,
            DateTime dataFinal, decimal aliquotaPis, decimal aliquotaCofins)
        {
            string configCentroCusto = DalviZa.Util.ConfiguracaoGeral.CENTROCUSTOALUGUEL;
            // An empty setting becomes cost center 0, so only rows whose CentroCusto is 0 match. A
            // null setting also yields 0 through Convert.ToInt32, and a non-numeric one throws
            // FormatException.
            int centroCustoAluguel = configCentroCusto != string.Empty ? Convert.ToInt32(configCentroCusto) : 0;

            StringBuilder sql = new StringBuilder();
            sql.Append("Select  ");
            sql.Append("PE.Cpf CnpjCpf, ");
            sql.Append("CP.DataLancamento, ");
            sql.Append("CP.NumeroLanc, ");
            sql.Append("CP.ValorTotal ");
            sql.Append("From ContasAPagar CP ");
            sql.Append("Inner Join Pessoa PE ");
            sql.Append("On CP.CodFornecedor = PE.CodPessoa ");
            sql.Append("Where CP.Status = 'B' ");
            sql.Append("And CP.CentroCusto = @centroCustoAluguel ");
            sql.Append("And CP.CodEmpresa = @codEmpresa ");
            // BETWEEN includes both bounds, so entries dated exactly dataInicial or dataFinal are
            // returned.
            sql.Append("And CP.DataLancamento between @dataInicial And @dataFinal ");

            // Values travel as parameters rather than being spliced into the SQL text, so quotes
            // in them cannot alter the statement.
            using (var cm = DAL.ObjectCommand())
            {
                cm.CommandText = sql.ToString();
                cm.Parameters.Add(DAL.ObjectParameter("@centroCustoAluguel", centroCustoAluguel));
                cm.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
                cm.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
                cm.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));

                // The command is disposed when the using block ends, after ListT has built the
                // list from it.
                return Gerenciador.ListT<ContasAPagar>(cm);
            } //Fim do UsingDAL
        }


    }
}
