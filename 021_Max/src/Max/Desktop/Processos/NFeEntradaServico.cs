/*
 * Writes an incoming NF-e into the database. The public Gravar parses the XML through NfeImportXml
 * into an NfeBaseXml, then hands it to NfeGravarDb with the product and CFOP lists given to the
 * constructor. The private overload runs a list of commands inside a single transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Produtos;
using EvveTia.Classes.XmlNFe;
using Max.Desktop.Dados;
using Max.Desktop.Utils;

namespace Max.Desktop.Processos
{
    public class NFeEntradaServico
    {
        private readonly List<Produto> _lstProduto;
        private readonly List<CfopVinculoNF> _lstCfop;
        private readonly Parametrizacao _parametrizacao;
        private readonly int _numeroLoja;

        /// <summary>
        /// Sets only the two lists; _parametrizacao stays null and _numeroLoja stays 0.
        /// </summary>
        public NFeEntradaServico(List<Produto> lstProduto, List<CfopVinculoNF> lstCfop)
        {
            _lstProduto = lstProduto;
            _lstCfop = lstCfop;
        }

        public NFeEntradaServico(Parametrizacao parametrizacao, List<Produto> lstProduto, List<CfopVinculoNF> lstCfop, int numeroLoja)
        {
            _lstProduto = lstProduto;
            _lstCfop = lstCfop;
            _parametrizacao = parametrizacao;
            _numeroLoja = numeroLoja;
        }

        public void Gravar(XmlDocument xmlDoc)
        {
            NfeImportXml x = new NfeImportXml(xmlDoc);
            NfeBaseXml bNFe = x.NFBaseXml();
            NfeGravarDb gravarNf = new NfeGravarDb();
            // The lists supplied at construction are passed through unchanged.
            gravarNf.SetGravarNF(bNFe, _lstProduto, _lstCfop, true);
        }


        private void Gravar(List<IDbCommand> lstCmd)
        {
            // A lower-cased check for "data source" in the connection string; without it, the call
            // logs and returns before connecting.
            if (!EvveTia.Classes.AcessoDados.DAL.StringConnection.ToLower().Contains("data source"))
            {
                LogErros.GravarLogErros("GravarNotaEntrada", "String Conexão inválida");
                return;
            }

            IDbConnection conn;
            IDbTransaction dbTran;
            try
            {
                conn = Util.ConnectionEvveTia();
                conn.Open();
                dbTran = conn.BeginTransaction();
            }
            catch (Exception ex)
            {
                LogErros.GravarLogErros("GravarNota", ex.Message);
                return;
            }

            try
            {
                // Each command is bound to the same connection and transaction, so they are all
                // committed together at the end.
                foreach (IDbCommand cmd in lstCmd)
                {
                    cmd.Connection = conn;
                    cmd.Transaction = dbTran;
                    cmd.ExecuteNonQuery();
                    cmd.Dispose();
                }
                dbTran.Commit();
                conn.Close();
                conn.Dispose();

            }
            catch (Exception ex)
            {
                dbTran.Rollback();
                conn.Close();
                conn.Dispose();
                LogErros.GravarLogErros("GravarNota", ex.Message);
            }
        }
    }
}
