using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DalviZa.Db;

namespace EvveTia.Classes.Convenio
{
    /// <summary>A purchase (authorisation) of a convênio member, a row of Historico..ComprasConvenio.</summary>
    [DataBase(NOME = "Historico..", TABELA = "ComprasConvenio")]
    public class ComprasConvenio
    {
        private readonly DALConvenio dal;

        public ComprasConvenio() { }

        public ComprasConvenio(DALConvenio dal) { this.dal = dal; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long Autorizacao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public int CodPessoa { get; set; }
        public int Terminal { get; set; }
        public DateTime Data { get; set; }
        public DateTime DataVencimento { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Parcela { get; set; }
        public int TotParc { get; set; }
        public decimal Valor { get; set; }
        public string Status { get; set; }
        public int Loja { get; set; }

        /// <summary>The next authorisation number (highest so far plus one).</summary>
        public static int ProxAutorizacao()
        {
            return Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando(
                "SELECT COALESCE(MAX(Autorizacao),0)+1 FROM Historico..ComprasConvenio")));
        }

        /// <summary>Sets Conveniados.Compras of the member to the sum of their open purchases (status A or P).</summary>
        public static void AtualizaSaldoConveniado(int codPessoa)
        {
            var cmd = DbHelper.CriarComando("UPDATE DETNEW..Conveniados SET Compras = (SELECT COALESCE(SUM(Valor),0) " +
                "FROM Historico..ComprasConvenio WHERE CodPessoa = @cod AND Status IN ('A','P')) WHERE CodPessoa = @cod");
            cmd.AddParametros("@cod", codPessoa);
            new DbHelper().ExecuteNonQuery(cmd);
        }

        // Columns of a purchase as the convênio screens and reports read it (as FaturasConvenio lists them).
        private const string Colunas = "SELECT cc.CodPessoa,Pessoa.Nome,cc.CodEmpresa,cc.Terminal,cc.Registro,cc.Autorizacao,cc.Data,cc.DataVencimento," +
            "CAST(cc.Parcela as varchar) + ' de ' + CAST(cc.TotParc as varchar) as Parcela,cc.Valor,cc.Status " +
            "FROM Historico..ComprasConvenio cc INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = cc.CodPessoa ";

        private const string DoConvenio = "cc.CodPessoa IN (SELECT CodPessoa FROM DETNEW..Conveniados WHERE CodConvenio = @CodConvenio) ";

        /// <summary>Only the digits of each comma-separated code reach the IN list ("5,9").</summary>
        private static string ListaCodigos(string codigos) =>
            string.Join(",", (codigos ?? "").Split(',').Select(c => c.Trim()).Where(c => c.Length > 0 && c.All(char.IsDigit)));

        private static DataBaseHelper Periodo(DateTime de, DateTime ate, string status)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@De", de.Date);
            dd.AddParametros("@Ate", ate.Date.AddDays(1).AddSeconds(-1));
            dd.AddParametros("@Status", string.IsNullOrEmpty(status) ? "%" : status);
            return dd;
        }

        private const string FiltroPeriodo = "AND cc.Data BETWEEN @De AND @Ate AND cc.Status LIKE @Status ";

        /// <summary>The agreement (CodConvenio) a member belongs to, 0 when none.</summary>
        public static int BuscaCodigoConvenioDoConveniado(int codPessoa)
        {
            var cmd = DbHelper.CriarComando("SELECT CodConvenio FROM DETNEW..Conveniados WHERE CodPessoa = @CodPessoa");
            cmd.AddParametros("@CodPessoa", codPessoa);
            return Convert.ToInt32(new DbHelper().ExecuteScalar(cmd) ?? 0);
        }

        /// <summary>Purchases of the agreement's members in the period; status "%" is every status.</summary>
        public DataTable BuscaCompras(int codConvenio, DateTime de, DateTime ate, string status)
        {
            var dd = Periodo(de, ate, status);
            dd.AddParametros("@CodConvenio", codConvenio);
            return dd.GetDataTable(Colunas + "WHERE " + DoConvenio + FiltroPeriodo + "ORDER BY Pessoa.Nome,cc.Data");
        }

        public IDataReader BuscaCompras(string codConvenio, DateTime de, DateTime ate, string status)
        {
            var dd = Periodo(de, ate, status);
            dd.AddParametros("@CodConvenio", codConvenio);
            return dd.GetDataReader(Colunas + "WHERE " + DoConvenio + FiltroPeriodo + "ORDER BY Pessoa.Nome,cc.Data");
        }

        /// <summary>Purchases in the period of the members listed in codPessoas ("5,9").</summary>
        public IDataReader BuscaComprasCOnv(string codPessoas, DateTime de, DateTime ate, string status)
        {
            return Periodo(de, ate, status).GetDataReader(Colunas + "WHERE cc.CodPessoa IN (" + ListaCodigos(codPessoas) + ") " + FiltroPeriodo +
                                                          "ORDER BY Pessoa.Nome,cc.Data");
        }

        /// <summary>One line per member of the agreement: the period's total and latest due date (the slip).</summary>
        public IDataReader BuscaComprasBoleto(string codConvenio, DateTime de, DateTime ate, string status)
        {
            var dd = Periodo(de, ate, status);
            dd.AddParametros("@CodConvenio", codConvenio);
            return dd.GetDataReader("SELECT cc.CodPessoa,Pessoa.Nome,MAX(cc.DataVencimento) as DataVencimento,SUM(cc.Valor) as Valor " +
                                    "FROM Historico..ComprasConvenio cc INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = cc.CodPessoa " +
                                    "WHERE " + DoConvenio + FiltroPeriodo + "GROUP BY cc.CodPessoa,Pessoa.Nome ORDER BY Pessoa.Nome");
        }

        /// <summary>Products of the agreement's purchases in the period (read from each purchase's first installment).</summary>
        public IDataReader BuscaProdutos(string codConvenio, DateTime de, DateTime ate)
        {
            var dd = Periodo(de, ate, "%");
            dd.AddParametros("@CodConvenio", codConvenio);
            return dd.GetDataReader("SELECT p.Autorizacao,p.CodPessoa,p.CodProduto,p.Descricao,p.Quant,p.PrecoUnitario " +
                                    "FROM Historico..ProdComprasConv p INNER JOIN Historico..ComprasConvenio cc ON cc.Autorizacao = p.Autorizacao AND cc.CodPessoa = p.CodPessoa " +
                                    "WHERE cc.Parcela = 1 AND " + DoConvenio + FiltroPeriodo + "ORDER BY p.Autorizacao,p.Descricao");
        }

        /// <summary>The purchase (its first installment) with this authorisation number; null when none.</summary>
        public ComprasConvenio BuscarComp(string autorizacao)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@Autorizacao", Convert.ToInt64(autorizacao));
            return dd.GetObjeto<ComprasConvenio>("SELECT Autorizacao,CodEmpresa,CodPessoa,Terminal,Data,DataVencimento,Parcela,TotParc,Valor,Status,Loja " +
                                                 "FROM Historico..ComprasConvenio WHERE Autorizacao = @Autorizacao ORDER BY Parcela");
        }

        /// <summary>Every installment of the authorisation, the number first.</summary>
        public IDataReader BuscaAutorizacao(int autorizacao)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@Autorizacao", autorizacao);
            return dd.GetDataReader("SELECT cc.Autorizacao,cc.CodPessoa,Pessoa.Nome,cc.Data," +
                                    "CAST(cc.Parcela as varchar) + ' de ' + CAST(cc.TotParc as varchar) as Parcela,cc.Valor,cc.Status " +
                                    "FROM Historico..ComprasConvenio cc INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = cc.CodPessoa " +
                                    "WHERE cc.Autorizacao = @Autorizacao ORDER BY cc.Parcela");
        }

        /// <summary>
        /// A purchase typed in by hand: it gets the next authorisation number (returned in numauto)
        /// and one row per installment, due a month apart from DataVencimento; the value is split
        /// evenly and the last installment takes the cents left over.
        /// </summary>
        public void GravarCompraForc(ComprasConvenio compra, DateTime emissao, out string numauto)
        {
            compra.Autorizacao = ProxAutorizacao();
            int total = Math.Max(compra.TotParc, 1);
            decimal parcela = Math.Round(compra.Valor / total, 2);
            var parcelas = new List<ComprasConvenio>();
            for (int i = 1; i <= total; i++)
            {
                parcelas.Add(new ComprasConvenio
                {
                    Autorizacao = compra.Autorizacao, CodEmpresa = compra.CodEmpresa, CodPessoa = compra.CodPessoa,
                    Terminal = compra.Terminal, Data = emissao, DataVencimento = compra.DataVencimento.AddMonths(i - 1),
                    Parcela = i, TotParc = total, Valor = i < total ? parcela : compra.Valor - parcela * (total - 1),
                    Status = compra.Status, Loja = compra.Loja
                });
            }
            new DbHelper().ExecuteNonQueryLista(parcelas, eTipoPersistencia.INSERIR, eTipoReplicacao.REPLICAR, null, true);
            AtualizaSaldoConveniado(compra.CodPessoa);
            numauto = compra.Autorizacao.ToString();
        }

        /// <summary>Writes the installment back (by authorisation, store and installment) and recomputes the member's balance.</summary>
        public void AtualizaCompra(ComprasConvenio compra)
        {
            new DbHelper().ExecuteNonQueryObjeto(compra, eTipoPersistencia.ALTERAR, eTipoReplicacao.REPLICAR, null, true);
            AtualizaSaldoConveniado(compra.CodPessoa);
        }

        /// <summary>Deletes one installment of the member's authorisation and recomputes the member's balance.</summary>
        public void ExcluirAutorizacao(int codPessoa, int autorizacao, int parcela)
        {
            var cmd = DbHelper.CriarComando("DELETE FROM Historico..ComprasConvenio WHERE CodPessoa = @CodPessoa AND Autorizacao = @Autorizacao AND Parcela = @Parcela");
            cmd.AddParametros("@CodPessoa", codPessoa);
            cmd.AddParametros("@Autorizacao", autorizacao);
            cmd.AddParametros("@Parcela", parcela);
            new DbHelper().ExecuteNonQuery(cmd, eTipoReplicacao.REPLICAR, null, true);
            AtualizaSaldoConveniado(codPessoa);
        }

        /// <summary>
        /// The member's open purchases (status A) up to the agreement's next closing, the
        /// authorisation first, then date, installment and value.
        /// </summary>
        public IDataReader BuscaAutorizacoesAbertasPorConveniadoAntesDoFechamento(int codPessoa, int codConvenio)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@CodPessoa", codPessoa);
            dd.AddParametros("@Fechamento", Convenio.GetDataProximoFechamento(codConvenio).Date.AddDays(1).AddSeconds(-1));
            return dd.GetDataReader("SELECT Autorizacao,Data,CAST(Parcela as varchar) + '/' + CAST(TotParc as varchar) as Parcela,Valor " +
                                    "FROM Historico..ComprasConvenio WHERE CodPessoa = @CodPessoa AND Status = 'A' AND Data <= @Fechamento ORDER BY Autorizacao,Parcela");
        }

        /// <summary>The products of one of the member's purchases: code, description, quantity and unit price.</summary>
        public IDataReader BuscaProdutosPorAutorizacao(int codPessoa, long autorizacao)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@CodPessoa", codPessoa);
            dd.AddParametros("@Autorizacao", autorizacao);
            return dd.GetDataReader("SELECT CodProduto,Descricao,Quant,PrecoUnitario FROM Historico..ProdComprasConv " +
                                    "WHERE CodPessoa = @CodPessoa AND Autorizacao = @Autorizacao ORDER BY Descricao");
        }

        /// <summary>Each open or invoiced (pending) installment of the member, for payment.</summary>
        public IDataReader BuscaAutorizacoesFaturasAnaliticaAbertasEPendentes(string codPessoa)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@CodPessoa", Convert.ToInt32(codPessoa));
            return dd.GetDataReader("SELECT Autorizacao,Data,CAST(Parcela as varchar) + ' de ' + CAST(TotParc as varchar) as Parcela,Valor,Status " +
                                    "FROM Historico..ComprasConvenio WHERE CodPessoa = @CodPessoa AND Status IN ('A','P') ORDER BY Data,Autorizacao,Parcela");
        }

        /// <summary>The member's settled purchases (status B), one line per authorisation with its total.</summary>
        public IDataReader BuscarInformacaoAutorizacaoFaturaSintetica(string codPessoa)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@CodPessoa", Convert.ToInt32(codPessoa));
            return dd.GetDataReader("SELECT Autorizacao,MIN(Data) as Data,CAST(COUNT(*) as varchar) + ' de ' + CAST(MAX(TotParc) as varchar) as Parcela,SUM(Valor) as Valor,'B' as Status " +
                                    "FROM Historico..ComprasConvenio WHERE CodPessoa = @CodPessoa AND Status = 'B' GROUP BY Autorizacao ORDER BY MIN(Data)");
        }

        /// <summary>The open or pending purchases of the agreement's members on one invoice.</summary>
        public IDataReader BuscaFaturaAbertaOuPendente(int codConvenio, string codFatura)
        {
            var dd = new DataBaseHelper();
            dd.AddParametros("@CodConvenio", codConvenio);
            dd.AddParametros("@Fatura", codFatura);
            return dd.GetDataReader(Colunas + "WHERE " + DoConvenio + "AND cc.Fatura = @Fatura AND cc.Status IN ('A','P') ORDER BY Pessoa.Nome,cc.Data");
        }
    }
}
