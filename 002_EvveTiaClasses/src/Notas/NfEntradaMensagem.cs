/*
 * Reads product messages recorded for incoming invoices from DETNEW..NFEntradaMensagem. Two
 * queries return full records, one by a list of product codes and one by invoice key. Both share
 * the SELECT text from RetornarCamposDaTabela and the row mapping in
 * CriarListaDeMensagensPeloDataTable. A third query returns only product code and quantity for a
 * key. VerificarSeHaMensagensGravadas only reports whether any row exists for a key.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Validacoes;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    public class NfEntradaMensagem
    {
        public int CodEmpresa { get; set; }
        public string ChaveNfe { get; set; }
        public string NumNf { get; set; }
        public Int64 CodProduto { get; set; }
        public string Mensagem { get; set; }
        public Int32 Quantidade { get; set; }
        public String DescricaoProduto { get; set; }
        public bool Devolucao { get; set; }

        /// <summary>
        /// An empty list returns an empty result without querying, since "IN ()" would be invalid
        /// SQL. A null list throws at Count. The codes are ints joined by ListarCodigos, so only
        /// digits and commas enter the SQL.
        /// </summary>
        public static List<NfEntradaMensagem> ConsultarListaDeMensagensAPartirDosProdutos(List<int> listaCodProdutos)
        {
            if (listaCodProdutos.Count == 0)
                return new List<NfEntradaMensagem>();
            
            var cmm = DAL.ObjectCommand();
            var sb = new StringBuilder();

            sb.Append(RetornarCamposDaTabela());
            sb.AppendLine(" WHERE CodProduto IN (" + ListarCodigos(listaCodProdutos) + ")");

            cmm.CommandText = sb.ToString();
            var dt = DAL.GetDataTable(cmm);
            return CriarListaDeMensagensPeloDataTable(dt);
        }

        /// <summary>
        /// Unlike the other queries, this returns null, not an empty list, when nothing matches, so
        /// callers must check for null. LIKE gets the key with no wildcards added, so it acts as an
        /// exact match unless the key itself holds % or _.
        /// </summary>
        public static List<NfEntradaMensagem> ConsultarListaParcialProdutos(string chaveNfe)
        {
            IDbCommand cmm = DAL.ObjectCommand();
            cmm.CommandText = "SELECT NEM.CodProduto AS CodProduto, NEM.Qtdade AS Quantidade FROM DETNEW..NFEntradaMensagem AS NEM WHERE ChaveNfe LIKE @chaveNfe";
            cmm.Parameters.Add(DAL.ObjectParameter("@chaveNfe", chaveNfe ?? string.Empty));

            var dt = DAL.GetDataTable(cmm);

            List<NfEntradaMensagem> lista = null;

            if (dt != null && dt.Rows.Count > 0)
            {
                lista = new List<NfEntradaMensagem>();
                for (var i = 0; i < dt.Rows.Count; i++)
                    lista.Add(new NfEntradaMensagem
                    {
                        CodProduto = dt.Rows[i]["CodProduto"].ToInt32(),
                        Quantidade = dt.Rows[i]["Quantidade"].ToInt32()
                    });
            }

            return lista;
        }

        /// <summary>
        /// Returns an empty list when no row matches, because the mapping helper always creates the
        /// list.
        /// </summary>
        public static List<NfEntradaMensagem> ConsultarListaDeMensagensPelaChaveNfe(string chaveNfe)
        {

            var cmm = DAL.ObjectCommand();
            var sb = new StringBuilder();

            sb.Append(RetornarCamposDaTabela());
            sb.AppendLine(" WHERE ChaveNfe LIKE @chaveNfe");
            cmm.CommandText = sb.ToString();
            cmm.Parameters.Add(DAL.ObjectParameter("@chaveNfe", chaveNfe ?? string.Empty));
            var dt = DAL.GetDataTable(cmm);
            return CriarListaDeMensagensPeloDataTable(dt);
        }

        /// <summary>
        /// Prefixing "0" turns a null scalar into "0" and a count of 5 into "05". Both parse, as 0
        /// and 5.
        /// </summary>
        public static bool VerificarSeHaMensagensGravadas(string chaveNfe)
        {
            var cmm = DAL.ObjectCommand();
            cmm.CommandText = "SELECT COUNT(CodProduto) FROM DETNEW..NFEntradaMensagem WHERE ChaveNfe LIKE @chaveNfe";
            cmm.Parameters.Add(DAL.ObjectParameter("@chaveNfe", chaveNfe ?? string.Empty));
            return (Convert.ToInt32("0" + DAL.ExecuteScalar(cmm)?.ToString()) > 0);
        }

        private static string RetornarCamposDaTabela()
        {
            const string strSql = @"SELECT NFM.ChaveNfe
                                    ,NFM.NumNf
                                    ,NFM.CodEmpresa
                                    ,NFM.CodProduto
                                    ,NFM.DescricaoProduto
                                    ,NFM.Qtdade
                                    ,NFM.Mensagem
                                    ,NFM.Devolucao
                                    FROM DETNEW..NFEntradaMensagem AS NFM";
            return strSql;
        }

        /// <summary>
        /// Joins the codes with commas and trims the trailing one: [1, 2, 3] gives "1,2,3", and an
        /// empty list gives "".
        /// </summary>
        private static string ListarCodigos(List<int> lista)
        {
            var listStr = "";
            foreach (var item in lista)
                listStr += item + ",";

            return listStr.TrimEnd(',');
        }

        /// <summary>
        /// The key "Codproduto" differs in case from the selected CodProduto. DataTable column
        /// lookup by name falls back to a case-insensitive match, so it still resolves. The Qtdade
        /// column is read into Quantidade.
        /// </summary>
        private static List<NfEntradaMensagem> CriarListaDeMensagensPeloDataTable(DataTable dt)
        {
            var nfeEntradaMensagens = new List<NfEntradaMensagem>();
            if (dt != null && dt.Rows.Count > 0)
            {
                foreach (DataRow r in dt.Rows)
                {
                    var mensagens = new NfEntradaMensagem();
                    mensagens.ChaveNfe = r["ChaveNfe"].ToString();
                    mensagens.NumNf = r["NumNf"].ToString();
                    mensagens.CodEmpresa = r["CodEmpresa"].ToInt32();
                    mensagens.CodProduto = r["Codproduto"].ToInt64();
                    mensagens.DescricaoProduto = r["DescricaoProduto"].ToString();
                    mensagens.Quantidade = r["Qtdade"].ToInt32();
                    mensagens.Mensagem = r["Mensagem"].ToString();
                    mensagens.Devolucao = r["Devolucao"].ToBool();
                    nfeEntradaMensagens.Add(mensagens);
                }
            }

            return nfeEntradaMensagens;
        }
    }
}
