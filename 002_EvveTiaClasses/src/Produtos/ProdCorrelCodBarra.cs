/*
 * Keeps the links between a product, a supplier (CodPessoa), the supplier's product code and a
 * barcode, and rewrites those links when purchase invoice items are matched to products.
 * SetCorrelacionarProdNF walks the invoice items and queues updates for the item and lot tables,
 * which run together after the loop. For each item it also calls AlterarCorrelacao, which runs its
 * own statements at once on a separate helper, so every item's link and barcode changes are issued
 * before the queued invoice updates execute. The Busca* methods and SelectAll read links by
 * supplier or by product, with joined product and supplier names. AddNew, Delete, Update and
 * DeleteCorrelacoes edit links directly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// All four key columns together identify a link. NomeFornecedor and DescricaoProduto are
    /// marked not mapped and are filled only by the joined selects.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdCorrelCodBarra
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodBarra { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public Int64 CodPessoa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string CodProdForn { get; set; }
        /// <summary>
        /// The selects handle a null value differently: BuscaRelacoes and BuscaRelacoesCodFornec
        /// return 0, BuscaRelacoesCodProduto returns 1, and SelectAll does not replace it.
        /// </summary>
        public int QtdEmbCompra { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string NomeFornecedor { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        /// <summary>
        /// Updates each invoice item with its chosen product, points the matching lot rows at that
        /// product, and rebuilds the supplier link for the item; CodPessoa is the supplier used for
        /// every item.
        /// </summary>
        public static void SetCorrelacionarProdNF(List<Notas.NfEntradaItens> lstItensNF, int CodPessoa)
        {
            List<IDbCommand> listVarios = new List<IDbCommand>();

            // The product list is loaded once before the loop, so each item is looked up in memory
            // instead of by a query.
            List<Produto> lstProds = Produto.GetListProduto(true);

            foreach (Notas.NfEntradaItens itemNota in lstItensNF)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append("Update DETNEW..NfEntradaItens Set  ");
                sb.Append("CodProduto = " + itemNota.CodProduto.ToString());
                // FindIndex returns the first match, or -1 when the product is not in the list; in
                // that case only CodProduto is written.
                int existeCod = lstProds.FindIndex(b => b.CodProduto == itemNota.CodProduto);
                if (existeCod >= 0)
                {
                    // For a known product the quantity is converted to units. Example:
                    // EmbCompraQtd 12, QtdComer 3 and TotalItem 72 give Quantidade 36 and
                    // ValorUnitario 72 / 36 = 2.
                    sb.Append(",qtdembCompra = " + lstProds[existeCod].EmbCompraQtd.ToString());
                    sb.Append(",Quantidade = (" + Convert.ToInt32(lstProds[existeCod].EmbCompraQtd * itemNota.QtdComer).ToString() + ") ");
                    sb.Append(",ValorUnitario = " + Geral.Geral.FormatarPrecoSQL(itemNota.TotalItem / (lstProds[existeCod].EmbCompraQtd * itemNota.QtdComer)));
                }
                // The item row is found by SeqItem, NumLanc and ChaveNFE together. A null ChaveNFE
                // is sent as an empty string.
                sb.Append(" Where SeqItem = " + itemNota.SeqItem.ToString());
                sb.Append(" And NumLanc = " + itemNota.NumLanc.ToString());
                sb.Append(" And ChaveNfe = @ChaveNFE");

                IDbCommand cmdItemNf = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
                cmdItemNf.AddParametros("@ChaveNFE", itemNota.ChaveNFE ?? string.Empty);

                listVarios.Add(cmdItemNf);
                cmdItemNf.Dispose();

                // Lot rows are matched by the supplier's product code within the same invoice, so
                // every lot of that supplier code receives the item's product.
                sb = new StringBuilder();
                sb.Append("Update DETNEW..NfEntradaProdLotes Set  ");
                sb.Append("CodProduto = @CodProduto ");
                sb.Append("Where CodProdFornec = @CodProdFornec ");
                sb.Append("And NumLanc = @NumLanc ");
                sb.Append("And ChaveNfe = @ChaveNFE ");

                IDbCommand cmdLote = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
                cmdLote.AddParametros("@CodProduto", itemNota.CodProduto);
                cmdLote.AddParametros("@CodProdFornec", itemNota.CodProdFornec);
                cmdLote.AddParametros("@NumLanc", itemNota.NumLanc);
                cmdLote.AddParametros("@ChaveNFE", itemNota.ChaveNFE);

                listVarios.Add(cmdLote);

                // The optional arguments keep their defaults here, so the stock move in
                // AlterarCorrelacao is skipped for invoice items.
                AlterarCorrelacao(itemNota, CodPessoa);
            }

            // The queued item and lot updates go to the list helper in one call, with ADM
            // replication; an empty item list runs nothing.
            if (listVarios.Count > 0)
                new DbHelper().ExecuteNonQueryListaComandos(listVarios, eTipoReplicacao.ADM);
        }

        /// <summary>
        /// Returns one supplier's links, but only those whose barcode is longer than 5 characters.
        /// A null CodPessoa or QtdEmbCompra comes back as 0.
        /// </summary>
        public static List<ProdCorrelCodBarra> BuscaRelacoes(int CodPessoa)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT CodProduto,CodBarra,COALESCE(CodPessoa,0) as CodPessoa,");
            sb.Append("CodProdForn,COALESCE(QtdEmbCompra,0) as QtdEmbCompra ");
            sb.Append("FROM DETNEW..ProdCorrelCodBarra  ");
            sb.Append("Where Len(CodBarra) > 5 ");
            sb.Append("And CodPessoa = " + CodPessoa.ToString());

            IDbCommand cmd = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
            return new DbHelper().GetListaObjetos<ProdCorrelCodBarra>(cmd);
        }

        /// <summary>
        /// Same as BuscaRelacoes but without the barcode length filter, so it also returns links
        /// matched only by supplier code.
        /// </summary>
        public static List<ProdCorrelCodBarra> BuscaRelacoesCodFornec(int CodPessoa)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT CodProduto,CodBarra,COALESCE(CodPessoa,0) as CodPessoa,");
            sb.Append("CodProdForn,COALESCE(QtdEmbCompra,0) as QtdEmbCompra ");
            sb.Append("FROM DETNEW..ProdCorrelCodBarra  ");
            sb.Append("Where CodPessoa = " + CodPessoa.ToString());

            IDbCommand cmd = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
            return new DbHelper().GetListaObjetos<ProdCorrelCodBarra>(cmd);
        }


        /// <summary>
        /// Returns every supplier link of one product, with the product description and supplier
        /// name. The inner joins drop links whose product or person row is missing.
        /// </summary>
        public static List<ProdCorrelCodBarra> BuscaRelacoesCodProduto(long codProduto)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select ");
            sb.Append("PC.CodProduto,PC.CodBarra,PC.CodPessoa, ");
            sb.Append("PC.CodProdForn,COALESCE(PC.QtdEmbCompra,1)QtdEmbCompra,  ");
            sb.Append("PR.DescricaoProduto,PE.Nome NomeFornecedor ");
            sb.Append("From ProdCorrelCodBarra PC ");
            sb.Append("Inner Join Produto PR ");
            sb.Append("On PC.CodProduto = PR.CodProduto ");
            sb.Append("Inner Join Pessoa PE ");
            sb.Append("On PC.CodPessoa = PE.CodPessoa ");
            sb.Append("Where PC.CodProduto = " + codProduto.ToString());

            IDbCommand cmd = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
            return new DbHelper().GetListaObjetos<ProdCorrelCodBarra>(cmd);
        }

        /// <summary>
        /// Rebuilds the link for one invoice item and CodPessoa through these steps: count the
        /// existing link for (product, supplier code, person); delete the barcode row; update or
        /// replace the link; insert the barcode row again for the item's product; then, only on
        /// request, move stock.
        /// </summary>
        public static void AlterarCorrelacao(Notas.NfEntradaItens ItemNf, int CodPessoa, long codProdutoAntigo = -1, bool modEstoque = false)
        {
            DbHelper dbHelper = new DbHelper();
            IDbCommand dbCommand = DbHelper.CriarComando("");

            StringBuilder sb = new StringBuilder();
            sb.Append("Select Count(*) CountReg From SoldarenNEW..ProdCorrelCodBarra ");
            sb.Append("Where CodProduto = @1 ");
            sb.Append("And CodProdForn = @2 ");
            sb.Append("And CodPessoa = @3 ");

            dbCommand.AddParametros("@1", ItemNf.CodProduto);
            dbCommand.AddParametros("@2", ItemNf.CodProdFornec);
            dbCommand.AddParametros("@3", CodPessoa);
            dbCommand.CommandText = sb.ToString();
            // A null scalar counts as 0, which takes the replace branch.
            int regsCorrelacao = Convert.ToInt32(dbHelper.ExecuteScalar(dbCommand, false) ?? 0);

            // The barcode row is deleted here and inserted again after the branch. In either
            // branch the barcode ends up pointing only at the item's current product.
            IDbCommand cmdDelCodBarra = DbHelper.CriarComando("DELETE FROM soldarenNEW..ProdCodBarra WHERE CodBarra = @CodBarra");
            cmdDelCodBarra.AddParametros("@CodBarra", ItemNf.CodBarra ?? string.Empty);
            dbHelper.ExecuteNonQuery(cmdDelCodBarra);
            // When the link exists, only QtdEmbCompra changes; the stored CodBarra is kept.
            if (regsCorrelacao > 0)
            {
                sb = new StringBuilder();
                sb.Append("Update SoldarenNEW..ProdCorrelCodBarra Set  ");
                sb.Append("QtdEmbCompra =" + ItemNf.QtdEmbCompra.ToString());
                sb.Append(" Where CodProduto = " + ItemNf.CodProduto.ToString());
                sb.Append(" And CodProdForn = @CodProdForn");
                sb.Append(" And CodPessoa = " + CodPessoa.ToString());

                IDbCommand cmdUpdate = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
                cmdUpdate.AddParametros("@CodProdForn", ItemNf.CodProdFornec ?? string.Empty);
                dbHelper.ExecuteNonQuery(cmdUpdate);
            }
            else
            {
                // When no link exists, the old links of this person are removed first: those with
                // the same supplier code, and also those with the same product when the product
                // code is positive. The insert then leaves one link for that supplier code.
                sb = new StringBuilder();
                sb.Append("DELETE FROM SoldarenNEW..ProdCorrelCodBarra WHERE CodProdForn = @CodProdForn AND CodPessoa =" + CodPessoa.ToString() + ";");
                if (ItemNf.CodProduto > 0)
                    sb.Append("DELETE FROM SoldarenNEW..ProdCorrelCodBarra WHERE CodProduto ='" + ItemNf.CodProduto.ToString() + "' AND CodPessoa =" + CodPessoa.ToString() + ";");
                sb.Append("Insert Into SoldarenNEW..ProdCorrelCodBarra ");
                sb.Append("(CodProduto,CodBarra,CodPessoa,CodProdForn,QtdEmbCompra) ");
                sb.Append("Values(" + ItemNf.CodProduto.ToString() +
                           ",@CodBarra," + CodPessoa.ToString() +
                           ",@CodProdForn," + ItemNf.QtdEmbCompra.ToString() + ") ");
                IDbCommand cmdInsert = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);
                cmdInsert.AddParametros("@CodBarra", ItemNf.CodBarra ?? string.Empty);
                cmdInsert.AddParametros("@CodProdForn", ItemNf.CodProdFornec ?? string.Empty);
                dbHelper.ExecuteNonQuery(cmdInsert);
            }
            IDbCommand cmdInsCodBarra = DbHelper.CriarComando($"INSERT INTO soldarenNEW..ProdCodBarra VALUES({ItemNf.CodProduto}, @CodBarra)");
            cmdInsCodBarra.AddParametros("@CodBarra", ItemNf.CodBarra ?? string.Empty);
            dbHelper.ExecuteNonQuery(cmdInsCodBarra);
            // Stock moves only when modEstoque is true and codProdutoAntigo is positive; the
            // default -1 returns here.
            if (!modEstoque || !(codProdutoAntigo > 0))
                return;

            // Moves the item's quantity from the old product to the new one in the same company.
            // Example: Quantidade 10, old product 5, new product 7, company 1: stock of 5 drops by
            // 10 and stock of 7 rises by 10. A missing ProdEstoque row is not created.
            sb = new StringBuilder();
            sb.Append("Update SoldarenNEW..ProdEstoque Set  ");
            sb.Append("Quantidade = Quantidade - " + ItemNf.Quantidade.ToString());
            sb.Append(" Where CodProduto = " + codProdutoAntigo.ToString());
            sb.Append(" And CodEmpresa = '" + ItemNf.CodEmpresa.ToString() + "';");
            sb.Append("Update SoldarenNEW..ProdEstoque Set ");
            sb.Append("Quantidade = Quantidade + " + ItemNf.Quantidade.ToString());
            sb.Append(" Where CodProduto = " + ItemNf.CodProduto.ToString());
            sb.Append(" And CodEmpresa = '" + ItemNf.CodEmpresa.ToString() + "';");
            dbHelper.ExecuteNonQuery(DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text));
        }

        /// <summary>
        /// Lists every link with product and supplier names. Links whose product or person is
        /// missing are dropped by the inner joins.
        /// </summary>
        public static List<ProdCorrelCodBarra> SelectAll()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select ");
            sb.Append("PC.CodProduto,PC.CodBarra,PC.CodPessoa, ");
            sb.Append("PC.CodProdForn,PC.QtdEmbCompra,  ");
            sb.Append("PR.DescricaoProduto,PE.Nome NomeFornecedor ");
            sb.Append("From ProdCorrelCodBarra PC ");
            sb.Append("Inner Join Produto PR ");
            sb.Append("On PC.CodProduto = PR.CodProduto ");
            sb.Append("Inner Join Pessoa PE ");
            sb.Append("On PC.CodPessoa = PE.CodPessoa ");

            IDbCommand cmd = DbHelper.CriarComando(sb.ToString(), 120, CommandType.Text);

            return new DbHelper().GetListaObjetos<ProdCorrelCodBarra>(cmd);
        }

        /// <summary>
        /// Matches on product, barcode and person only, not on CodProdForn. A DBNull result or a
        /// count of "0" returns false.
        /// </summary>
        public static bool ExistCorrelacao(ProdCorrelCodBarra prodCorrelCodBarra)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("Select Count(*) ");
            sb.Append("From ProdCorrelCodBarra PC ");
            sb.Append("Where CodProduto = @CodProduto ");
            sb.Append("And CodBarra = @CodBarra ");
            sb.Append("And CodPessoa = @CodPessoa ");

            IDbCommand cmd = DbHelper.CriarComando("", 120, CommandType.Text);
            cmd.CommandText = sb.ToString();
            cmd.AddParametros("@CodProduto", prodCorrelCodBarra.CodProduto);
            cmd.AddParametros("@CodBarra", prodCorrelCodBarra.CodBarra);
            cmd.AddParametros("@CodPessoa", prodCorrelCodBarra.CodPessoa);

            object obj = new DbHelper().ExecuteScalar(cmd);
            return (obj != DBNull.Value && obj.ToString() != "0");
        }

        /// <summary>
        /// Deletes every link of the same product and person before inserting. After this call the
        /// product has one link for that supplier, whatever its barcode or supplier code.
        /// </summary>
        public static void AddNew(ProdCorrelCodBarra prodCorrelCodBarra)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM SoldarenNEW..ProdCorrelCodBarra WHERE CodProduto ='" + prodCorrelCodBarra.CodProduto.ToString() + "' AND CodPessoa =" + prodCorrelCodBarra.CodPessoa.ToString() + ";");
            sb.Append("Insert Into SoldarenNEW..ProdCorrelCodBarra ");
            sb.Append("(CodProduto,CodBarra,CodPessoa,CodProdForn,QtdEmbCompra) ");
            sb.Append("Values(" + prodCorrelCodBarra.CodProduto.ToString() +
                       ",@CodBarra," + prodCorrelCodBarra.CodPessoa.ToString() +
                       ",@CodProdForn,'" + prodCorrelCodBarra.QtdEmbCompra.ToString() + "') ");
            IDbCommand cmd = DbHelper.CriarComando("", 120, CommandType.Text);
            cmd.CommandText = sb.ToString();
            cmd.AddParametros("@CodBarra", prodCorrelCodBarra.CodBarra ?? string.Empty);
            cmd.AddParametros("@CodProdForn", prodCorrelCodBarra.CodProdForn ?? string.Empty);
            new DbHelper().ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// Deletes by product and person only, so all of that product's links for the supplier are
        /// removed, whatever their barcode or supplier code.
        /// </summary>
        public static void Delete(ProdCorrelCodBarra prodCorrelCodBarra)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM SoldarenNEW..ProdCorrelCodBarra WHERE CodProduto ='" + prodCorrelCodBarra.CodProduto.ToString() + "' AND CodPessoa =" + prodCorrelCodBarra.CodPessoa.ToString() + ";");
            IDbCommand cmd = DbHelper.CriarComando("", 120, CommandType.Text);
            cmd.CommandText = sb.ToString();
            new DbHelper().ExecuteNonQuery(cmd);
        }

        /// <summary>
        /// The generic mapper reads the table and keys from the attributes. Of the mapped columns,
        /// only QtdEmbCompra is outside the key.
        /// </summary>
        public static void Update(ProdCorrelCodBarra prodCorrelCodBarra)
        {
            new DbHelper().ExecuteNonQueryObjeto(prodCorrelCodBarra, eTipoPersistencia.UPDATE);
        }

        /// <summary>
        /// Each link in the list is deleted through the generic mapper, using its attribute keys.
        /// </summary>
        public static void DeleteCorrelacoes(List<ProdCorrelCodBarra> lstProdCorrelCodBarra)
        {
            new DbHelper().ExecuteNonQueryLista<ProdCorrelCodBarra>(lstProdCorrelCodBarra, eTipoPersistencia.DELETE);
        }
    }
}
