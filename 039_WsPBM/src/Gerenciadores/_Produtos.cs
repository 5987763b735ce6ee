/*
 * Keeps a per-instance list of products read from DETNEW..Produto with price, barcode and
 * prodfpopular data, and looks entries up by code or EAN. It also reads and rewrites the
 * PreVendaProd rows of the current company (Statica.CodEmpresa), and edits prodfpopular entries
 * while keeping the cached list in step. The list is filled lazily: BuscaProduto and ListaProdutos
 * call CarregaProdutos whenever it is empty.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using PBM;

namespace WsPBM.Gerenciadores
{
    public class _Produtos
    {
        private Statica _statica;
        private _Persistencia _persistencia;

       /// <summary>
       /// Replaced as a whole by CarregaProdutos; GravaProdFp and DeletaProdFp overwrite single
       /// entries in place.
       /// </summary>
       public List<ProdAutorizacao> Produtos = new List<ProdAutorizacao>();

        public _Produtos()
        {
            _statica = new Gerenciadores.Statica();
             _persistencia = new Gerenciadores._Persistencia();

        }

        /// <summary>
        /// Returns the first cached match, or default when nothing matches.
        /// </summary>
        public ProdAutorizacao BuscaProduto(string Codigo)
        {
            ProdAutorizacao pr = default;
            // An empty list always triggers a reload, so with no products in the database each
            // call queries again.
            if (Produtos.Count <= 0)
                CarregaProdutos();

           Codigo= _Geral.LimparCaracteres(Codigo);

            // The length test applies to the cleaned code: a 13-character value such as
            // "7891234567890" is matched against Ean, while "12345" is matched against Codigo.
            if (Codigo.Length > 12)
            {
                pr = Produtos.Find(i => i.Ean == Codigo);
            }
            else
            {

                pr = Produtos.Find(i => i.Codigo == Codigo);

            }

            return pr;

        }

        public void CarregaProdutos()
        {

            var pr = new PBM.ProdAutorizacao(); 
 
            List<PBM.ProdAutorizacao> Prods = new List<PBM.ProdAutorizacao>();

            // The left joins can return several rows per product, for example one per barcode, so
            // a code may appear more than once in the list and Find returns the first. ProdPreco
            // is joined only for CodEmpresa 1.
            OleDbDataReader dr1 = _persistencia.ExeculteReader(@"select Produto.CodProduto,DescricaoProduto,PrecoMaximo,prodpreco.PrecoVenda,ProdCodBarra.CodBarra,prodfpopular.Un,prodfpopular.QuantEmb,prodfpopular.Preco,Produto.MedControlado from DETNEW..Produto 
                left join DETNEW..ProdPreco  on ProdPreco.CodProduto = Produto.CodProduto  and ProdPreco.CodEmpresa = 1
                left join DETNEW..ProdCodBarra  on ProdCodBarra.CodProduto = Produto.CodProduto
                left join DETNEW..prodfpopular  on prodfpopular.codproduto = Produto.CodProduto");

            try
            {
            while (dr1.Read())
            {
                pr= new PBM.ProdAutorizacao();
                pr.Codigo = Convert.ToString(dr1.GetValue(0));
                pr.Descricao = Convert.ToString(dr1.GetValue(1));
                // For a NULL column, GetValue returns DBNull, whose text is empty, so "0" + ""
                // parses as 0. A value such as "12.5" becomes "012.5", which is still 12.5.
                pr.PMaximo = Convert.ToDecimal("0" + dr1.GetValue(2)?.ToString());
                pr.ValorBase = Convert.ToDecimal("0" + dr1.GetValue(3)?.ToString());
                pr.Ean = Convert.ToString(dr1.GetValue(4));
                pr.UN = Convert.ToString(dr1.GetValue(5));
                pr.QuantEmb = Convert.ToInt32("0" + dr1.GetValue(6)?.ToString());
                pr.PrecoFP = Convert.ToDecimal("0" + dr1.GetValue(7)?.ToString());
                // Any value other than "N", including NULL, counts as controlled.
                pr.Controlado = Convert.ToString(dr1.GetValue(8)) != "N";

                Prods.Add(pr);

            }
            }
            finally
            {
                // The reader is closed even when a conversion throws; Produtos is assigned only
                // after every row has loaded, so a failed load keeps the previous list.
                dr1.Close();
            }

            Produtos = Prods;


        }

        /// <summary>
        /// Takes a comma-separated list of pre-sale numbers and returns their items ordered by
        /// NumPrevenda.
        /// </summary>
        public List<ProdAutorizacao> BuscaProdPreVenda(string numeros)
        {

            var pr = new PBM.ProdAutorizacao(); 

            List<PBM.ProdAutorizacao> Prods = new List<PBM.ProdAutorizacao>();

            // Keeps only digits and commas before the value goes into the IN clause, so "12, 15a"
            // becomes "12,15".
            numeros = new string((numeros ?? "").Where(c => char.IsDigit(c) || c == ',').ToArray());

            OleDbDataReader dr1 = _persistencia.ExeculteReader($@"Select distinct Produto.CodProduto,DescricaoProduto,QuantSol,QuantAut,Ean,PrevendaProd.Preco,ValorSub,Pliquido,Lote,QuantEmb,ProdFPopular.Preco,PrevendaProd.TipoPreco,PrevendaProd.PrecoCad,COALESCE(PrevendaProd.CodPrecificacao,0),PreVendaProd.NumPrevenda,CodVendedor
                FROM DETNEW..PreVendaProd 
                INNER JOIN DETNEW..Produto ON Produto.CodProduto = PrevendaProd.CodProduto
                left join DETNEW..ProdPreco  on ProdPreco.CodProduto = Produto.CodProduto  and PrevendaProd.CodEmpresa  = {Statica.CodEmpresa}
                LEFT JOIN DETNEW..ProdFPopular On ProdFPopular.codproduto = Produto.CodProduto Where PrevendaProd.CodEmpresa = {Statica.CodEmpresa}  AND PreVendaProd.NumPrevenda in ({numeros})  Order BY PreVendaProd.NumPrevenda");

            try
            {
            while (dr1.Read())
            {

                pr = new PBM.ProdAutorizacao();
                pr.Codigo = Convert.ToString(dr1.GetValue(0));
                pr.Descricao = Convert.ToString(dr1.GetValue(1));
                // These columns are converted without the "0" prefix, so a NULL in any of them
                // makes Convert throw.
                pr.Quantidade = Convert.ToInt32(dr1.GetValue(2));
                pr.QuantAut = Convert.ToInt32(dr1.GetValue(3));
                pr.Ean = Convert.ToString(dr1.GetValue(4));
                pr.ValorBase = Convert.ToDecimal(dr1.GetValue(5));
                pr.ValorSubs = Convert.ToDecimal(dr1.GetValue(6));
                pr.ValorLiq = Convert.ToDecimal(dr1.GetValue(7));
                pr.Lote = Convert.ToString(dr1.GetValue(8));
                pr.QuantEmb= Convert.ToInt32("0" + dr1.GetValue(9)?.ToString());
                pr.PrecoFP = Convert.ToDecimal("0" + dr1.GetValue(10)?.ToString());

                pr.TipoPreco = Convert.ToInt32("0" + dr1.GetValue(11)?.ToString());
                pr.PrecoCad = Convert.ToDecimal("0" + dr1.GetValue(12)?.ToString());
                // COALESCE in the query turns a NULL here into 0, so a direct conversion is
                // enough.
                pr.CodPrecificacao = Convert.ToInt32(dr1.GetValue(13));

                pr.NumPrevenda= Convert.ToInt64(dr1.GetValue(14));

                pr.CodVendedor = Convert.ToInt32(dr1.GetValue(15));

                Prods.Add(pr);

            }
            }
            finally
            {
                dr1.Close();
            }

            return Prods;


        }

        /// <summary>
        /// Single-number variant ordered by description. Its query has no NumPrevenda column, so
        /// CodVendedor sits at index 14 and NumPrevenda is left unset.
        /// </summary>
        public List<ProdAutorizacao> BuscaProdPreVenda(long NumeroPv)
        {

            var pr = new PBM.ProdAutorizacao();

            List<PBM.ProdAutorizacao> Prods = new List<PBM.ProdAutorizacao>();

            OleDbDataReader dr1 = _persistencia.ExeculteReader($@"Select distinct Produto.CodProduto,DescricaoProduto,QuantSol,QuantAut,Ean,PrevendaProd.Preco,ValorSub,Pliquido,Lote,QuantEmb,ProdFPopular.Preco,PrevendaProd.TipoPreco,PrevendaProd.PrecoCad,COALESCE(PrevendaProd.CodPrecificacao,0),CodVendedor
                    FROM DETNEW..PreVendaProd INNER JOIN DETNEW..Produto ON Produto.CodProduto = PrevendaProd.CodProduto 
                    left join DETNEW..ProdPreco  on ProdPreco.CodProduto = Produto.CodProduto  and PrevendaProd.CodEmpresa  = {Statica.CodEmpresa}
                    LEFT JOIN DETNEW..ProdFPopular On ProdFPopular.codproduto = Produto.CodProduto Where PrevendaProd.CodEmpresa = {Statica.CodEmpresa}  AND PreVendaProd.NumPrevenda = {NumeroPv}  Order BY DescricaoProduto");

            try
            {
            while (dr1.Read())
            {

                pr = new PBM.ProdAutorizacao();
                pr.Codigo = Convert.ToString(dr1.GetValue(0));
                pr.Descricao = Convert.ToString(dr1.GetValue(1));
                pr.Quantidade = Convert.ToInt32(dr1.GetValue(2));
                pr.QuantAut = Convert.ToInt32(dr1.GetValue(3));
                pr.Ean = Convert.ToString(dr1.GetValue(4));
                pr.ValorBase = Convert.ToDecimal(dr1.GetValue(5));
                pr.ValorSubs = Convert.ToDecimal(dr1.GetValue(6));
                pr.ValorLiq = Convert.ToDecimal(dr1.GetValue(7));
                pr.Lote = Convert.ToString(dr1.GetValue(8));
                pr.QuantEmb = Convert.ToInt32("0" + dr1.GetValue(9)?.ToString());
                pr.PrecoFP = Convert.ToDecimal("0" + dr1.GetValue(10)?.ToString());

                pr.TipoPreco = Convert.ToInt32("0" + dr1.GetValue(11)?.ToString());
                pr.PrecoCad = Convert.ToDecimal("0" + dr1.GetValue(12)?.ToString());
                pr.CodPrecificacao = Convert.ToInt32(dr1.GetValue(13));
                pr.CodVendedor = Convert.ToInt32(dr1.GetValue(14));

                Prods.Add(pr);

            }
            }
            finally
            {
                dr1.Close();
            }

            return Prods;


        }


        /// <summary>
        /// Replaces all items of one pre-sale. It deletes the existing rows for the number and
        /// company, then runs every insert as one semicolon-joined batch. The number comes from the
        /// parameter, not from pr.NumPrevenda.
        /// </summary>
        public void GravaProdPreVenda(long Numero, List<ProdAutorizacao> Prods)
        {

            string SQL = "";
            _persistencia.ExeculteNoQuery("DELETE FROM DETNEW..PreVendaProd Where NumPrevenda =" + Numero.ToString() + " AND CodEmpresa = " + Statica.CodEmpresa.ToString());
            foreach (ProdAutorizacao pr in Prods)
            {
                // Decimals are formatted with "F" and passed through Statica.LimpaPrecoSql;
                // quantities are written as quoted text.
                SQL = SQL + "INSERT INTO DETNEW..PreVendaProd(CodEmpresa,NumPrevenda,CodProduto,QuantSol,QuantAut,Ean,Preco,ValorSub,Pliquido,Lote,CodVendedor,TipoPreco,PrecoCad,CodPrecificacao) " +
                    " VALUES(" + Statica.CodEmpresa.ToString() + "," + Numero.ToString() + ",'" + pr.Codigo?.Replace("'", "''") + "','" +
                    pr.Quantidade.ToString() + "','" + pr.QuantAut.ToString() + "','" + pr.Ean?.Replace("'", "''") + "','" + Statica.LimpaPrecoSql(pr.ValorBase.ToString("F")) + "','" +
                    Statica.LimpaPrecoSql(pr.ValorSubs.ToString("F")) + "','" + Statica.LimpaPrecoSql(pr.ValorLiq.ToString("F")) + "','" + pr.Lote?.Replace("'", "''") + "'," + pr.CodVendedor.ToString() + "," +
                    pr.TipoPreco.ToString() + "," + Statica.LimpaPrecoSql(pr.PrecoCad.ToString("F")) + "," + pr.CodPrecificacao.ToString() + ");";

            }

            // An empty list leaves only the delete done, which clears the pre-sale.
            if (SQL.Length <= 0) return;

            _persistencia.ExeculteNoQuery(SQL);

        }

        
        /// <summary>
        /// Returns the cached list itself, so callers that change it change the cache.
        /// </summary>
        public List<PBM.ProdAutorizacao> ListaProdutos()
        {
            if (Produtos.Count <= 0)
                CarregaProdutos();

            return Produtos;

        }

        public void GravaProdFp(PBM.ProdAutorizacao Prd)
        {
            // Updates the cache only if the code is already there; the database row is written
            // either way.
            int idx = Produtos.FindIndex(i => i.Codigo == Prd.Codigo);
            if (idx >=0)
            {
                Produtos[idx] = Prd;
            }

            // Delete-then-insert means only one prodfpopular row per product remains.
            _persistencia.ExeculteNoQuery("DELETE FROM DETNEW..ProdFpopular Where codProduto ='" + Prd.Codigo?.Replace("'", "''") + "'");

            string SQL = "INSERT INTO DETNEW..ProdFpopular(CodProduto,Un,QuantEmb,Preco) " +
                    " VALUES('" + Prd.Codigo?.Replace("'", "''") + "','" + Prd.UN?.Replace("'", "''") + "','" +
                    Prd.QuantEmb.ToString() + "','" + Statica.LimpaPrecoSql(Prd.PrecoFP.ToString("F")) +  "');";
            _persistencia.ExeculteNoQuery(SQL);

        }

        /// <summary>
        /// Clears UN, QuantEmb and PrecoFP on the caller's own object, then stores that object in
        /// the cache before deleting the database row.
        /// </summary>
        public void DeletaProdFp(PBM.ProdAutorizacao Prd)
        {
            Prd.UN = "";
            Prd.QuantEmb = 0;
            Prd.PrecoFP = decimal.Zero;
            int idx = Produtos.FindIndex(i => i.Codigo == Prd.Codigo);
            if (idx >= 0)
            {
                Produtos[idx] = Prd;
            }


            _persistencia.ExeculteNoQuery("DELETE FROM DETNEW..ProdFpopular Where codProduto ='" + Prd.Codigo?.Replace("'", "''") + "'");

        }

    }
}
