/*
 * Models a bank-account transaction and loads lists of transactions for one company within a
 * compensation-date range, optionally limited to one bank account. Both query methods send the
 * same SELECT, with a LEFT JOIN to cost centres, through DbHelper. They pass the resulting
 * DataTable to CriarListaDeTransacoes, which turns each row into a Transacao with its CentroCusto.
 * Results come back ordered by DataCompensacao.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;

namespace EvveTia.Classes.Financeiro
{
    [DataBase(TABELA = "Transacao")]
    public class Transacao
    {
        #region Propriedades

        #region Identificação Conta Bancaria

        public long CodEmpresa { get; set; }
        public long IdContaBancaria { get; set; }

        #endregion

        public long NumeroLanc { get; set; }

        public DateTime DataCompensacao { get; set; }

        public DateTime DataLancamento { get; set; }

        public DateTime DataVencimento { get; set; }

        #region CentroCusto

        /// <summary>
        /// Built from the CentroCusto code together with the Descricao that the LEFT JOIN returns
        /// for that code.
        /// </summary>
        public CentroCusto CentroDeCusto { get; set; }

        #endregion

        public EnumTipoDeTransacao TipoDeTransacao { get; set; }

        public decimal Valor { get; set; }

        #endregion

        #region Métodos Públicos

        /// <summary>
        /// The dates are sent as dd/MM/yyyy text, and the SET DATEFORMAT DMY in the same batch
        /// makes the server read them day first. Without it, 03/04 could be read as the fourth of
        /// March. The start is pinned to 00:00:00 and the end to 23:59:59, so a range ending on day
        /// D includes every transaction on D up to 23:59:59.
        /// </summary>
        public static List<Transacao> BuscarTransacoesNoPeriodo(DateTime dataInicial, DateTime dataFinal, long codEmpresa)
        {
            IDbCommand cmd = DbHelper.CriarComando(@"SET DATEFORMAT DMY; 
	                                            SELECT CodEmpresa
                                                      ,NumeroLanc
                                                      ,DataCompensacao
                                                      ,DataLancamento
                                                      ,DataVencimento
                                                      ,Valor
                                                      ,CentroCusto
									                  ,CC.Descricao
                                                      ,TR.Tipo
                                                      ,IdContaBancaria
                                              FROM Detnew..Transacoes AS TR
                                              LEFT JOIN Detnew..CentroCusto AS CC ON CC.CodCusto = TR.CentroCusto
                                              WHERE CodEmpresa = @codEmpresa
                                                    AND DataCompensacao BETWEEN @dataInicial AND @dataFinal
                                              ORDER BY DataCompensacao");

            cmd.AddParametros("@codEmpresa", codEmpresa);
            cmd.AddParametros("@dataInicial", dataInicial.ToString("dd/MM/yyyy 00:00:00"));
            cmd.AddParametros("@dataFinal", dataFinal.ToString("dd/MM/yyyy 23:59:59"));

            DbHelper db = new DbHelper();

            DataTable dt = db.GetDataTable(cmd);
            return CriarListaDeTransacoes(dt);
        }

        /// <summary>
        /// Works like BuscarTransacoesNoPeriodo but adds an IdContaBancaria filter. The SELECT
        /// columns must match the names that CriarListaDeTransacoes reads.
        /// </summary>
        public static List<Transacao> BuscarTransacoesNoPeriodoPorContaBancaria(DateTime dataInicial, DateTime dataFinal, long codEmpresa, int idContaBancaria)
        {
            IDbCommand cmd = DbHelper.CriarComando(@"SET DATEFORMAT DMY; 
	                                            SELECT CodEmpresa
                                                      ,NumeroLanc
                                                      ,DataCompensacao
                                                      ,DataLancamento
                                                      ,DataVencimento
                                                      ,Valor
                                                      ,CentroCusto
									                  ,CC.Descricao
                                                      ,TR.Tipo
                                                      ,IdContaBancaria
                                              FROM Detnew..Transacoes AS TR
                                              LEFT JOIN Detnew..CentroCusto AS CC ON CC.CodCusto = TR.CentroCusto
                                              WHERE CodEmpresa = @codEmpresa
                                                    AND DataCompensacao BETWEEN @dataInicial AND @dataFinal
                                                    AND IdContaBancaria = @idContaBancaria
                                              ORDER BY DataCompensacao");

            cmd.AddParametros("@codEmpresa", codEmpresa);
            cmd.AddParametros("@dataInicial", dataInicial.ToString("dd/MM/yyyy 00:00:00"));
            cmd.AddParametros("@dataFinal", dataFinal.ToString("dd/MM/yyyy 23:59:59"));
            cmd.AddParametros("@idContaBancaria", idContaBancaria);

            DbHelper db = new DbHelper();

            DataTable dt = db.GetDataTable(cmd);
            return CriarListaDeTransacoes(dt);
        }

        #region Métodos Privados

        /// <summary>
        /// Reads each row by column name, so the column order in the queries does not matter. A
        /// missing cost-centre description from the LEFT JOIN becomes an empty string through
        /// Convert.ToString. Tipo is cast straight to EnumTipoDeTransacao, so a number outside the
        /// enum still produces a value. An empty table gives an empty list.
        /// </summary>
        private static List<Transacao> CriarListaDeTransacoes(DataTable dt)
        {
            List<Transacao> listaTransacao = new List<Transacao>();

            foreach (DataRow item in dt.Rows)
            {
                Transacao transacao = new Transacao()
                {
                    CodEmpresa = Convert.ToInt32(item["CodEmpresa"]),
                    CentroDeCusto = new CentroCusto() { CodCusto = Convert.ToInt32(item["CentroCusto"]), Descricao = Convert.ToString(item["Descricao"]) },
                    DataCompensacao = Convert.ToDateTime(item["DataCompensacao"]),
                    DataLancamento = Convert.ToDateTime(item["DataLancamento"]),
                    DataVencimento = Convert.ToDateTime(item["DataVencimento"]),
                    IdContaBancaria = Convert.ToInt64(item["IdContaBancaria"]),
                    NumeroLanc = Convert.ToInt64(item["NumeroLanc"]),
                    TipoDeTransacao = (EnumTipoDeTransacao)Convert.ToInt32(item["Tipo"]),
                    Valor = Convert.ToDecimal(item["Valor"])
                };

                listaTransacao.Add(transacao);
            }

            return listaTransacao;
        }

        #endregion

        #endregion
    }
}
