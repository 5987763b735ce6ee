/*
 * Manages the registration of controlled products: a DETNEW..ProdSngpc row per product, plus the
 * NumRegistroMS and MedControlado columns of DETNEW..Produto. Gravar replaces a registration, and
 * Excluir removes it only when the product has no stock left in SNGPC..Prod_Estoque. GetAll and
 * GetById read registrations joined with product data. Buscar finds a product by code or barcode
 * through three lookups on the product tables, tried in order. Each method creates its own
 * DataBaseHelper and clears its parameters before running plain SQL text.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Produtos { 

    /// <summary>
    /// One product's controlled registration; objects from the three product-table lookups fill
    /// only code, description, barcode, Ms and MedControlado, with the rest zero or empty.
    /// </summary>
    public class ProdutoSngpc {
        public string Codigo { get; set; }
        public string Descricao { get; set; }
        public string Ms { get; set; }
        /// <summary>
        /// Un and ClasseTer read as 0 when the column is NULL.
        /// </summary>
        public byte Un { get; set; }
        public byte ClasseTer { get; set; }
        public string Ean { get; set; }
        public string Lista { get; set; }
        public int TipoRec { get; set; }
        public string CodDCB { get; set; }
        public string MedControlado { get; set; }
        /// <summary>
        /// Gravar writes this as the text True or False; only GetById reads it back.
        /// </summary>
        public bool IsBalancete { get; set; }
        /// <summary>
        /// Doubles single quotes for use inside a quoted SQL literal; null stays null.
        /// </summary>
        private static string Sql(string valor) {
            return valor?.Replace("'", "''");
        }
        /// <summary>
        /// Always deletes the existing row first, so saving replaces rather than edits. With an
        /// empty or null Ms nothing else happens: the registration is removed and Produto is left
        /// as it was. Otherwise the row is inserted and the product gets the registration number
        /// with its spaces removed and MedControlado 'S'.
        /// </summary>
        public static void Gravar(ProdutoSngpc Pr) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            dbHelper.ExecuteNonQuery("DELETE FROM DETNEW..ProdSngpc where CodProduto ='" + Sql(Pr.Codigo) + "'");
            if (!string.IsNullOrEmpty(Pr.Ms)) {
                dbHelper.ExecuteNonQuery("INSERT INTO DETNEW..ProdSngpc(CodProduto,Un,ClasseTer,Lista,tipoRec,CodDCB, IsBalancete) Values('" + Sql(Pr.Codigo) + "','" + Pr.Un.ToString() + "'," + Pr.ClasseTer.ToString() + ",'" + Sql(Pr.Lista) + "'," + Pr.TipoRec.ToString() + ",'" + Sql(Pr.CodDCB) + "', '" + Pr.IsBalancete.ToString() + "')");
                dbHelper.ExecuteNonQuery("UPDATE DETNEW..Produto Set NumRegistroMS ='" + Sql(Pr.Ms.Replace(" ", "")) + "',MedControlado='S' WHERE CodProduto ='" + Sql(Pr.Codigo) + "'");
            }
        }
        /// <summary>
        /// Sums the product's stock over every row of Prod_Estoque for that code. With a total of 0
        /// or less it deletes the registration and those stock rows, sets MedControlado to 'N' and
        /// returns 0. Otherwise it changes nothing and returns the total, e.g. 3 plus 2 returns 5,
        /// so any non-zero result means the removal was refused.
        /// </summary>
        public static int Excluir(ProdutoSngpc Pr, int Codempresa) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            int result = Extension.ToInt32(dbHelper.ExecuteScalar("SELECT COALESCE(SUM(QUANTIDADE_EST),0) FROM SNGPC..Prod_Estoque where CodProd_Est='" + Sql(Pr.Codigo) + "'"));
            if (result <= 0) {
                dbHelper.ExecuteNonQuery("DELETE FROM DETNEW..ProdSngpc where CodProduto ='" + Sql(Pr.Codigo) + "'");
                dbHelper.ExecuteNonQuery("DELETE FROM SNGPC..Prod_Estoque where CodProd_Est='" + Sql(Pr.Codigo) + "'");
                dbHelper.ExecuteNonQuery("UPDATE DETNEW..Produto set MedControlado='N' where CodProduto ='" + Sql(Pr.Codigo) + "'");
                return 0;
            }
            return result;
        }
        /// <summary>
        /// Returns only registrations whose product has MedControlado 'S'; that filter on the
        /// left-joined table also drops ProdSngpc rows with no product row. MedControlado and
        /// IsBalancete are not filled.
        /// </summary>
        public static List<ProdutoSngpc> GetAll() {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            DataTable dataTable = dbHelper.GetDataTable("select ps.CodProduto,p.DescricaoProduto,p.CodBarra,UN,ClasseTer,p.NumRegistroMS,Lista,TipoRec,CodDCB from DETNEW..ProdSngpc ps left join DETNEW..Produto p on p.CodProduto = ps.CodProduto where p.MedControlado='S'");
            return (from dataRow in dataTable.Rows.Cast<DataRow>()
                    select new ProdutoSngpc {
                        // NULL is checked first because Convert.ToByte cannot convert DBNull.
                        ClasseTer = Convert.ToByte(dataRow["ClasseTer"] is DBNull ? (byte)0 : dataRow["ClasseTer"]),
                        CodDCB = dataRow["CodDCB"]?.ToString() ?? "",
                        Codigo = dataRow["CodProduto"]?.ToString() ?? "",
                        Descricao = dataRow["DescricaoProduto"]?.ToString() ?? "",
                        Ean = dataRow["CodBarra"]?.ToString() ?? "",
                        Lista = dataRow["Lista"]?.ToString() ?? "",
                        Ms = dataRow["NumRegistroMS"]?.ToString() ?? "",
                        TipoRec = Convert.ToInt32("0" + dataRow["TipoRec"]?.ToString()),
                        Un = Convert.ToByte(dataRow["UN"] is DBNull ? (byte)0 : dataRow["UN"])
                    }).ToList();
        }
        /// <summary>
        /// GetById sets Codigo only when a row was found, so a code with no registration leaves it
        /// null and gives false.
        /// </summary>
        public static bool ProdSngpcValidar(string id) {
            ProdutoSngpc esteItem = GetById(id);
            return esteItem.Codigo != null;
        }
        /// <summary>
        /// Returns a new object with null Codigo when nothing matches. If several rows match, the
        /// last one read wins, since each row overwrites the same object.
        /// </summary>
        public static ProdutoSngpc GetById(string id) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            DataTable dataTable = dbHelper.GetDataTable("select ps.CodProduto,p.DescricaoProduto,p.CodBarra,UN,ClasseTer,p.NumRegistroMS,Lista,TipoRec,CodDCB,p.MedControlado, IsBalancete from DETNEW..ProdSngpc ps left join DETNEW..Produto p on p.CodProduto = ps.CodProduto where ps.CodProduto = '" + Sql(id) + "' ");
            ProdutoSngpc produtoSngpc = new ProdutoSngpc();
            foreach (DataRow dataRow in dataTable.Rows) {
                produtoSngpc.ClasseTer = Convert.ToByte(dataRow["ClasseTer"] is DBNull ? (byte)0 : dataRow["ClasseTer"]);
                produtoSngpc.CodDCB = dataRow["CodDCB"]?.ToString() ?? "";
                produtoSngpc.Codigo = dataRow["CodProduto"]?.ToString() ?? "";
                produtoSngpc.Descricao = dataRow["DescricaoProduto"]?.ToString() ?? "";
                produtoSngpc.Ean = dataRow["CodBarra"]?.ToString() ?? "";
                produtoSngpc.Lista = dataRow["Lista"]?.ToString() ?? "";
                produtoSngpc.Ms = dataRow["NumRegistroMS"]?.ToString() ?? "";
                produtoSngpc.TipoRec = Convert.ToInt32("0" + dataRow["TipoRec"]?.ToString());
                produtoSngpc.Un = Convert.ToByte(dataRow["UN"] is DBNull ? (byte)0 : dataRow["UN"]);
                produtoSngpc.MedControlado = dataRow["MedControlado"]?.ToString() ?? "N";
                // A NULL IsBalancete reads as false.
                produtoSngpc.IsBalancete = Convert.ToBoolean(dataRow["IsBalancete"] is DBNull ? false : dataRow["IsBalancete"]);
            }
            return produtoSngpc;
        }
        /// <summary>
        /// Tries the text as a product code first, then as an extra barcode in ProdCodBarra, then
        /// as the product's main barcode. It returns the first result with a non-empty Codigo; when
        /// all three miss, it returns the last lookup's empty object.
        /// </summary>
        public static ProdutoSngpc Buscar(string codigo) {
            ProdutoSngpc produtoSngpc = GetByIdTBProduto(Extension.ToInt64(codigo));
            if (produtoSngpc != null && !string.IsNullOrEmpty(produtoSngpc.Codigo)) {
                return produtoSngpc;
            }
            produtoSngpc = BuscarCodBarra(codigo);
            if (produtoSngpc != null && !string.IsNullOrEmpty(produtoSngpc.Codigo)) {
                return produtoSngpc;
            }
            produtoSngpc = BuscarProdCodBarra(codigo);
            return produtoSngpc;
        }
        public static ProdutoSngpc BuscarCodBarra(string codigo) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            // The product data comes from SoldarenNEW..Produto, not DETNEW. Ean is that product's
            // own CodBarra, not the barcode that was searched.
            DataTable dataTable = dbHelper.GetDataTable("select p.CodProduto,p.DescricaoProduto,p.CodBarra,p.NumRegistroMS,p.MedControlado From SoldarenNEW..Produto p INNER JOIN DETNEW..ProdCodBarra on p.CodProduto = ProdCodbarra.CodProduto Where ProdCodbarra.CodBarra = '" + Sql(codigo) + "' ");
            ProdutoSngpc produtoSngpc = new ProdutoSngpc();
            foreach (DataRow dataRow in dataTable.Rows) {
                produtoSngpc.ClasseTer = 0;
                produtoSngpc.CodDCB = "";
                produtoSngpc.Codigo = dataRow["CodProduto"]?.ToString() ?? "";
                produtoSngpc.Descricao = dataRow["DescricaoProduto"]?.ToString() ?? "";
                produtoSngpc.Ean = dataRow["CodBarra"]?.ToString() ?? "";
                produtoSngpc.Lista = "";
                produtoSngpc.Ms = dataRow["NumRegistroMS"]?.ToString() ?? "";
                produtoSngpc.TipoRec = 0;
                produtoSngpc.Un = 0;
                produtoSngpc.MedControlado = dataRow["MedControlado"]?.ToString() ?? "N";
            }
            return produtoSngpc;
        }
        public static ProdutoSngpc BuscarProdCodBarra(string codigo) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            // Matches only the main barcode column of DETNEW..Produto.
            DataTable dataTable = dbHelper.GetDataTable("select p.CodProduto,p.DescricaoProduto,p.CodBarra,p.NumRegistroMS,p.MedControlado from DETNEW..Produto p where p.CodBarra = '" + Sql(codigo) + "' ");
            ProdutoSngpc produtoSngpc = new ProdutoSngpc();
            foreach (DataRow dataRow in dataTable.Rows) {
                produtoSngpc.ClasseTer = 0;
                produtoSngpc.CodDCB = "";
                produtoSngpc.Codigo = dataRow["CodProduto"]?.ToString() ?? "";
                produtoSngpc.Descricao = dataRow["DescricaoProduto"]?.ToString() ?? "";
                produtoSngpc.Ean = dataRow["CodBarra"]?.ToString() ?? "";
                produtoSngpc.Lista = "";
                produtoSngpc.Ms = dataRow["NumRegistroMS"]?.ToString() ?? "";
                produtoSngpc.TipoRec = 0;
                produtoSngpc.Un = 0;
                produtoSngpc.MedControlado = dataRow["MedControlado"]?.ToString() ?? "N";
            }
            return produtoSngpc;
        }
        public static ProdutoSngpc GetByIdTBProduto(long id) {
            DataBaseHelper dbHelper = new DataBaseHelper();
            dbHelper.LimparParametros();
            // The id is interpolated as a number, so no quotes are needed around it.
            DataTable dataTable = dbHelper.GetDataTable($"select p.CodProduto,p.DescricaoProduto,p.CodBarra,p.NumRegistroMS,p.MedControlado from DETNEW..Produto p where p.CodProduto = {id} ");
            ProdutoSngpc produtoSngpc = new ProdutoSngpc();
            foreach (DataRow dataRow in dataTable.Rows) {
                produtoSngpc.ClasseTer = 0;
                produtoSngpc.CodDCB = "";
                produtoSngpc.Codigo = dataRow["CodProduto"]?.ToString() ?? "";
                produtoSngpc.Descricao = dataRow["DescricaoProduto"]?.ToString() ?? "";
                produtoSngpc.Ean = dataRow["CodBarra"]?.ToString() ?? "";
                produtoSngpc.Lista = "";
                produtoSngpc.Ms = dataRow["NumRegistroMS"]?.ToString() ?? "";
                produtoSngpc.TipoRec = 0;
                produtoSngpc.Un = 0;
                produtoSngpc.MedControlado = dataRow["MedControlado"]?.ToString() ?? "N";
            }
            return produtoSngpc;
        }
    }
}
