/*
 * Maps the boleto installment rows of an entry invoice, keyed by launch, company, person,
 * installment number and barcode, with helpers to read, insert, edit and delete them. The
 * constructor fills defaults, and Convert builds a row from a payables record. Single-row insert,
 * edit and delete use automatic replication. The list insert and the invoice-wide delete use
 * mandatory replication to the current store. The status update and the invoice-wide delete select
 * rows through an NfEntradaCab's launch, company and person, so they reach every installment of
 * that invoice at once.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaBoletoItens
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPessoa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumParcela { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodBarra { get; set; }
        public string ChaveNfe { get; set; }

        public string NumDocumento { get; set; } = string.Empty;
        public DateTime DataEmissao { get; set; }
        public DateTime DataLancamento { get; set; }
        public string Status { get; set; }

        /// <summary>
        /// CAMPO_NFE ties this property to the NF-e duplicate field dVenc, and Valor to vDup.
        /// </summary>
        [Coluna(CAMPO_NFE = "dVenc")]
        public DateTime Vencimento { get; set; }
        [Coluna(CAMPO_NFE = "vDup")]
        public float Valor { get; set; }
        public float Desconto { get; set; }
        public float Multa { get; set; }
        public int CentroCusto { get; set; }
        public string Obs { get; set; }

        /// <summary>
        /// Defaults: installment 1, status "F", zero amounts, and empty key and barcode strings.
        /// </summary>
        public NfEntradaBoletoItens()
        {
            NumLanc = 0;
            CodEmpresa = 0;
            ChaveNfe = string.Empty;
            CodBarra = string.Empty;
            NumParcela = 1;
            // Formatting to dd/MM/yyyy and converting back leaves only today's date, unlike
            // DataLancamento, which keeps the current time.
            Vencimento = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            Valor = 0.0f;
            DataEmissao = DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            Status = "F";
            Desconto = 0.0f;
            Multa = 0.0f;
            DataLancamento = DateTime.Now;
        }

        /// <summary>
        /// Rows are filtered by NumLanc and CodEmpresa. The names in the field list pair by
        /// position with the values in the object list.
        /// </summary>
        public static List<NfEntradaBoletoItens> GetBoletosNF(long numLanc, int codEmpresa)
        {

            var sql = new StringBuilder();
            // The select text is built from the fields of a blank instance, so only its shape
            // matters, not its default values.
            sql = CommandSql.SelectObjectToFieldsSql(new NfEntradaBoletoItens());
            var cmd = DAL.ObjectCommand();
            return Gerenciador.ListT<NfEntradaBoletoItens>(sql, new StringBuilder("NumLanc,CodEmpresa"),
                new List<object>() { numLanc, codEmpresa });
        }

        public static void AddBoleto(NfEntradaBoletoItens boleto)
        {
            var sql = new DbHelper();
            sql.ExecuteNonQueryObjeto(boleto, eTipoPersistencia.Inserir, eTipoReplicacao.Automatico);
        }

        /// <summary>
        /// CodBarra is taken from the duplicate number and Multa from the surcharges. Both emission
        /// and launch dates come from the payable's launch date, and the money values pass through
        /// ToFloat.
        /// </summary>
        public static NfEntradaBoletoItens Convert(Financeiro.ContasAPagar Cont)
        {
            var newItem = new NfEntradaBoletoItens()
            {
                NumLanc = Cont.NumeroLanc,
                CodEmpresa = Cont.CodEmpresa,
                CodPessoa = Cont.CodFornecedor,
                DataEmissao = Cont.DataLancamento,
                CodBarra = Cont.NumeroDuplicata,
                ChaveNfe = Cont.ChaveNFE,
                NumParcela = Cont.NumParc,
                Status = Cont.Status,
                Valor = Cont.ValorTotal.ToFloat(),
                Vencimento = Cont.DataVencimento,
                Desconto = Cont.Desconto.ToFloat(),
                Multa = Cont.Acrescimos.ToFloat(),
                CentroCusto = Cont.CentroCusto,
                DataLancamento = Cont.DataLancamento,
                Obs = Cont.Obs,
                NumDocumento = Cont.NumDocumento
            };
            return newItem;
        }

        /// <summary>
        /// Same execute-or-return pattern as the header insert. With executeCommand false the
        /// caller gets the commands and nothing is written. With true they run and a fresh list is
        /// returned.
        /// </summary>
        public static List<IDbCommand> AddListBoleto(List<NfEntradaBoletoItens> lstBoleto,bool executeCommand = true)
        {
            if(executeCommand)
                new DbHelper().ExecuteNonQueryListaComandos(lstBoleto.GerarListaComandos(), eTipoReplicacao.Obrigatorio, new[] { GerenciadorStatico.NumeroLoja });
            return lstBoleto.GerarListaComandos();
        }

        public static void DeleteBoleto(NfEntradaBoletoItens boleto)
        {
            var sql = new DbHelper();
            sql.ExecuteNonQueryObjeto(boleto, eTipoPersistencia.Excluir, eTipoReplicacao.Automatico);
        }

        public static void UpdateBoleto(NfEntradaBoletoItens boleto)
        {
            var sql = new DbHelper();
            sql.ExecuteNonQueryObjeto(boleto, eTipoPersistencia.Editar, eTipoReplicacao.Automatico);
        }

        /// <summary>
        /// Sets every installment of the invoice's launch, company and person to the header's
        /// Status, whatever its installment or barcode. This runs through DAL with no replication
        /// arguments.
        /// </summary>
        public static void UpdateStatusBoleto(NfEntradaCab nfCab)
        {
            var sql = new StringBuilder();
            sql.Append("Update SoldarenNEW..NfEntradaBoletoItens Set ");
            sql.Append("Status = @1 ");
            sql.Append("Where NumLanc = @2 ");
            sql.Append("And CodEmpresa = @3 ");
            sql.Append("And CodPessoa = @4 ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", nfCab.Status));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", nfCab.NumLanc));
            cmd.Parameters.Add(DAL.ObjectParameter("@3", nfCab.CodEmpresa));
            cmd.Parameters.Add(DAL.ObjectParameter("@4", nfCab.CodPessoa));
            DAL.ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// ChaveNfe is not part of the filter, so all installments for that launch, company and
        /// person are removed.
        /// </summary>
        public static void DeleteBoletosNF(NfEntradaCab nfCab)
        {
            var sqlCmd = new StringBuilder();
            sqlCmd.Append("Delete From SoldarenNEW..NfEntradaBoletoItens ");
            sqlCmd.Append("Where NumLanc = @1 ");
            sqlCmd.Append("And CodEmpresa = @2 ");
            sqlCmd.Append("And CodPessoa = @3 ");
           var cmd = DbHelper.CriarComando(sqlCmd.ToString());
            cmd.AddParametros("@1", nfCab.NumLanc);
            cmd.AddParametros("@2", nfCab.CodEmpresa);
            cmd.AddParametros("@3", nfCab.CodPessoa);
            new DbHelper().ExecuteNonQuery(cmd, eTipoReplicacao.Obrigatorio, new[] { GerenciadorStatico.NumeroLoja });
        }


        public static bool ExistBoleto(NfEntradaBoletoItens boleto)
        {
            return AcessoDados.Gerenciador.ExistsForeignKey(boleto);
        }
    }
}
