/*
 * Handles per-company tax settings for products in the ProdTributacao table, keyed by company code
 * and product code. Reads go through DAL.ObjectCommand with numbered parameters, and Gerenciador
 * maps the results to instances: a list for one product, or a single result for a company and
 * product pair. UpdateProdutoSubstTrib only builds a command and does not run it. GravarCadastro
 * runs a list of commands through DAL.ExecuteListCommand. Delete runs its statement at once.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdTributacao
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }

        public string Tributacao { get; set; }

        public float AliquotaIcms { get; set; }

        public string CstIcms { get; set; }

        public float PercRedBaseIcms { get; set; }

        public string CstIPI { get; set; }

        public float AliquotaIPI { get; set; }

        public string CstPis { get; set; }

        /// <summary>
        /// inicializa uma nova instancia da classe ProdTributacao.
        /// </summary>
        public ProdTributacao()
        {
            this.CodEmpresa = 0;
            this.CodProduto = 0;
            this.Tributacao = "F";
            this.AliquotaIcms = 0;
            this.CstIcms = "000";
            this.PercRedBaseIcms = 0;
            this.CstIPI = string.Empty;
            this.AliquotaIPI = 0;
            this.CstPis = string.Empty;
        }

        public static void GravarCadastro(List<IDbCommand> lstCmd)
        {
            DAL.ExecuteListCommand(lstCmd, false);
        }

        public static IDbCommand UpdateProdutoSubstTrib(List<Int64> lstCodProduto)
        {
            StringBuilder stb = new StringBuilder();

            // Each product code adds one full UPDATE statement ending in a semicolon, so codes 5
            // and 9 give two statements in one command text, and an empty list gives an empty
            // text. The statements match on CodProduto alone, so the rows of that product for
            // every company are changed.
            foreach (var CodProduto in lstCodProduto)
            {
                stb.Append("Update SoldarenNew..ProdTributacao Set ");
                stb.Append("Tributacao = 'F', ");
                stb.Append("AliquotaIcms = 0, ");
                stb.Append("CstIcms = '60' ");
                stb.Append("Where CodProduto = " + CodProduto.ToString() + "; ");
            }

            return DbHelper.CriarComando(stb.ToString(), 120, CommandType.Text);
        }

        public static List<ProdTributacao> Buscar(int codProduto)
        {
            StringBuilder stb = new StringBuilder();

            stb.Append("Select CodEmpresa,CodProduto,Tributacao, ");
            stb.Append("AliquotaIcms,CstIcms,PercRedBaseIcms, ");
            stb.Append("CstIPI,AliquotaIPI,CstPis  ");
            stb.Append("From ProdTributacao ");
            // There is no company filter, so the list holds one entry for each company that has
            // settings for the product.
            stb.Append("Where CodProduto = @1 ");

            IDbCommand cmd = DAL.ObjectCommand();

            cmd.CommandText = stb.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));

            return Gerenciador.ListT<ProdTributacao>(cmd);
        }

        public static ProdTributacao Buscar(int codEmpresa, Int64 CodProduto)
        {
            StringBuilder stb = new StringBuilder();

            stb.Append("Select CodEmpresa,CodProduto,Tributacao, ");
            stb.Append("AliquotaIcms,CstIcms,PercRedBaseIcms, ");
            stb.Append("CstIPI,AliquotaIPI,CstPis  ");
            stb.Append("From ProdTributacao ");
            stb.Append("Where CodEmpresa = @2 and CodProduto = @1 ");

            IDbCommand cmd = DAL.ObjectCommand();

            cmd.CommandText = stb.ToString();
            // The parameter names do not follow the clause order: @1 carries the product code and
            // @2 the company code.
            cmd.Parameters.Add(DAL.ObjectParameter("@1", CodProduto));
            cmd.Parameters.Add(DAL.ObjectParameter("@2", codEmpresa));

            return Gerenciador.Find<ProdTributacao>(cmd);
        }

        public static void Delete(Int64 codProduto)
        {
            StringBuilder stb = new StringBuilder();

            stb.Append("Delete From ProdTributacao ");
            // Only CodProduto is matched, so the product's settings are removed for every company.
            stb.Append("where CodProduto = @1 ");

            IDbCommand cmd = DAL.ObjectCommand();

            cmd.CommandText = stb.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codProduto));

            DAL.ExecuteNonQuery(cmd);
        }
    }
}
