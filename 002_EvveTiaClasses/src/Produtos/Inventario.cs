/*
 * Keeps store inventories in SNGPC..Inventario, where each row is one product and lot counted
 * under an inventory number for a store. Novo and NovoComEst open a new number only when the store
 * has no row with Status_Inv 0. Novo stores a blank placeholder line; NovoComEst copies the
 * store's current positive stock. Gravar then adds counted lines or accumulates onto them, Excluir
 * removes single lines, and Listar, BuscarProdEstoque and ListarSite read them back. Every method
 * builds its own DbHelper and SQL text, so no state is shared between calls.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;

namespace EvveTia.Classes.Produtos { 
    /// <summary>
    /// One inventory line: the counted quantity of a product lot, under an inventory number.
    /// </summary>
    [DataBase(NOME= "SNGPC..")]
    public class Inventario {
        /// <summary>
        /// Only Numero carries the key mark, yet every query below picks a single line by store,
        /// number, product and lot together.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Numero { get; set; }
        public DateTime Data { get; set; }
        public Int64 CodProduto { get; set; }
        public string Descricao { get; set; }
        public string Lote { get; set; }
        public int Quantidade { get; set; }
        /// <summary>
        /// 0 marks an open inventory: Novo and NovoComEst refuse to open another while one exists,
        /// and ListarSite shows 0 as 'Aberto' and any other value as 'Fechado'.
        /// </summary>
        public byte Status { get; set; }
        /// <summary>
        /// Not a column of the inventory table: Gravar writes it to Detnew..Produto, and the
        /// readers fill it from there or from Prod_Estoque.
        /// </summary>
        public string NumRegistroMS { get; set; }
        /// <summary>
        /// Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. D'A becomes
        /// D''A; null stays null, which string concatenation then turns into an empty literal.
        /// </summary>
        private static string Sql(string valor)
        {
            return valor?.Replace("'", "''");
        }
        /// <summary>
        /// Next number is the highest Numero_Inv over all stores plus one, not per store; an empty
        /// table yields 1 through isnull.
        /// </summary>
        public static int NumeroLancamento()
        {
            return 1 + Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select isnull(Max(Numero_Inv),0) from SNGPC..Inventario ", 120,CommandType.Text), false));
        }
        /// <summary>
        /// A line that already exists for the same store, number, product and lot has Pr.Quantidade
        /// added to it (5 stored plus 3 gives 8, and a negative amount lowers it). Otherwise a new
        /// line is inserted with Pr's date, quantity and status.
        /// </summary>
        public static void Gravar(int Loja,Inventario Pr)
        {
            DbHelper db = new DbHelper();
            int Existe = Convert.ToInt32(db.ExecuteScalar(DbHelper.CriarComando("Select COUNT(*) from SNGPC..Inventario Where Loja_Inv = " + Loja.ToString() + " And Numero_Inv = " + Pr.Numero.ToString() + " And CodProduto_Inv ='" + Pr.CodProduto.ToString() + "' AND Lote_Inv='" + Sql(Pr.Lote) + "'", 120,CommandType.Text), false));
            if (Existe > 0)
            {
                db.ExecuteNonQuery(DbHelper.CriarComando("UPDATE SNGPC..Inventario Set Quantidade_Inv=(Quantidade_Inv + " + Pr.Quantidade.ToString() + ")  Where Loja_Inv = " + Loja.ToString() + " And Numero_Inv = " + Pr.Numero.ToString() + " And CodProduto_Inv ='" + Pr.CodProduto.ToString() + "' AND Lote_Inv='" + Sql(Pr.Lote) + "'", 120,CommandType.Text));
            }
            else
            {
                // The date is written day first to match set Dateformat dmy, so 05/04 is read as 5
                // April, not May 4.
                db.ExecuteNonQuery(DbHelper.CriarComando("set Dateformat dmy; INSERT INTO SNGPC..Inventario(Loja_Inv,Numero_Inv,Data_Inv,CodProduto_Inv,Lote_Inv,Quantidade_Inv,Status_Inv) Values(" + Loja.ToString() + "," + Pr.Numero.ToString() + ",'" + Pr.Data.ToString("dd/MM/yyyy") + "','" + Pr.CodProduto.ToString() + "','" + Sql(Pr.Lote) + "','" + Pr.Quantidade.ToString() + "','" + Pr.Status.ToString() + "')",120, CommandType.Text));
            }
           
            // Runs after either branch, so the product's registration number is overwritten on
            // every call; a null NumRegistroMS is written as an empty string.
            db.ExecuteNonQuery(DbHelper.CriarComando("UPDATE Detnew..Produto Set NumRegistroMS ='" + Sql(Pr.NumRegistroMS) + "'  Where CodProduto =" + Pr.CodProduto.ToString(), 120,CommandType.Text));
        }
        /// <summary>
        /// Returns 0 with a message when the store already has an open line. Otherwise it takes the
        /// global max plus one and inserts a placeholder line (product '0', empty lot, quantity 0,
        /// status 0, today's date), which records the number and marks the inventory as open.
        /// </summary>
        public static int Novo(int Loja, out string Mensagem)
        {
            Mensagem = "";
            DbHelper db = new DbHelper();
            int exitente = Convert.ToInt32(db.ExecuteScalar(DbHelper.CriarComando("SELECT COUNT(*) from SNGPC..Inventario where Loja_inv =" + Loja.ToString() + " AND Status_Inv =0", 120, CommandType.Text),false));
            if (exitente > 0)
            {
                Mensagem = "Ja existe um inventario em aberto, exclua para poder lançar outro";
                return 0;
            }
            else
            {
                // The "0" prefix turns a null scalar into 0 and leaves a number intact, e.g. "0" +
                // "7" is "07", which converts to 7.
                int Numero = Convert.ToInt32("0" + db.ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE(MAX(COALESCE(Numero_inv,0)),0)+1 from SNGPC..Inventario ", 120,CommandType.Text), false)?.ToString());
                db.ExecuteNonQuery(DbHelper.CriarComando("set Dateformat dmy; INSERT INTO SNGPC..Inventario(Loja_Inv,Numero_Inv,Data_Inv,CodProduto_Inv,Lote_Inv,Quantidade_Inv,Status_Inv) Values(" + Loja.ToString() + "," + Numero.ToString() + ",'" + DateTime.Now.ToString("dd/MM/yyyy") + "','0','','0','0')", 120,CommandType.Text));
                return Numero;
            }
        }
        /// <summary>
        /// Same open check as Novo, but the new inventory starts from the store's stock: one line
        /// per product and lot in Prod_Estoque with quantity above zero, carrying that quantity and
        /// status 0. If the store has no such stock, no row is inserted, so the number is not
        /// stored and the inventory does not show as open.
        /// </summary>
        public static int NovoComEst(int Loja, out string Mensagem)
        {
            Mensagem = "";
            DbHelper db = new DbHelper();
            int exitente = Convert.ToInt32(db.ExecuteScalar(DbHelper.CriarComando("SELECT COUNT(*) from SNGPC..Inventario where Loja_inv =" + Loja.ToString() + " AND Status_Inv =0", 120, CommandType.Text), false));
            if (exitente > 0)
            {
                Mensagem = "Ja existe um inventário em aberto, exclua para poder lançar outro";
                return 0;
            }
            else
            {
                int Numero = Convert.ToInt32(db.ExecuteScalar(DbHelper.CriarComando("SELECT COALESCE(MAX(COALESCE(Numero_inv,0)),0)+1 from SNGPC..Inventario ", 120, CommandType.Text), false));
                db.ExecuteNonQuery(DbHelper.CriarComando("set Dateformat dmy; INSERT INTO SNGPC..Inventario(Loja_Inv,Numero_Inv,Data_Inv,CodProduto_Inv,Lote_Inv,Quantidade_Inv,Status_Inv) select Loja_Est," + Numero.ToString() + ",'" + DateTime.Now.ToString("dd/MM/yyyy") + "',CodProd_Est,Lote_Est,Quantidade_Est,0 from SNGPC..Prod_Estoque where Quantidade_Est > 0 and Loja_Est = " + Loja.ToString(), 120, CommandType.Text));
                return Numero;
            }
        }
        /// <summary>
        /// Deletes the one line matching store, number, product and lot; deleting every line of an
        /// open inventory is what lets Novo or NovoComEst open another.
        /// </summary>
        public static void Excluir(int Loja,Inventario Pr)
        {
            DbHelper db = new DbHelper();
           
            db.ExecuteNonQuery(DbHelper.CriarComando("DELETE FROM SNGPC..Inventario Where Loja_Inv = " + Loja.ToString() + " And Numero_Inv = " + Pr.Numero.ToString() + " And CodProduto_Inv ='" + Pr.CodProduto.ToString() + "' AND Lote_Inv='" + Sql(Pr.Lote) + "'",120, CommandType.Text));
           

        }
        /// <summary>
        /// Returns the store's stock of one product, one entry per lot, with the description from
        /// the product table; Numero, Data and Status keep their defaults. A product without a
        /// matching Produto row gets an empty description, and product codes must fit in an int
        /// because CodProduto is read through Convert.ToInt32.
        /// </summary>
        public static List<Inventario> BuscarProdEstoque(int Loja, Int64 CodProduto)
        {
            List<Inventario> Lista = new List<Inventario>();
            Inventario Pr = new Inventario();
            // The using covers only the while loop, so the reader is disposed once every row is
            // read.
            using (IDataReader rs = new DbHelper().GetDataReader(DbHelper.CriarComando("Select CodProd_est,Lote_est,Quantidade_est,DescricaoProduto, NumRegistroMs_Est from SNGPC..Prod_Estoque LEFT JOIN DETNEW..Produto On Produto.CodProduto = CodProd_est  Where Loja_est = " + Loja.ToString() + " AND CodProd_Est = " + CodProduto.ToString(), 120,CommandType.Text), false))
            while (rs.Read())
            {
                Pr = new Inventario
                {
                    CodProduto = Convert.ToInt32(rs.GetValue(0)),
                    Descricao = Convert.ToString(rs.GetValue(3)),
                    Lote = Convert.ToString(rs.GetValue(1)),
                    Quantidade = Convert.ToInt32(rs.GetValue(2)),
                    NumRegistroMS = Convert.ToString(rs.GetValue(4))
                };
                Lista.Add(Pr);
            }
            return Lista;
        }
        /// <summary>
        /// Lists every line of one inventory of a store, sorted by product description. This
        /// includes the placeholder line that Novo inserts.
        /// </summary>
        public static List<Inventario> Listar(int Loja,int Numero)
        {
            List<Inventario> Lista = new List<Inventario>();
            Inventario Pr = new Inventario();
            using (IDataReader rs = new DbHelper().GetDataReader(DbHelper.CriarComando("Select Numero_Inv,Data_Inv,CodProduto_Inv,DescricaoProduto, Lote_Inv,Quantidade_Inv,Status_Inv,Produto.NumRegistroMs from SNGPC..inventario  left join DETNEW..Produto on CodProduto = Codproduto_Inv Where Loja_Inv = " + Loja.ToString() + " AND Numero_Inv = " + Numero.ToString()+ " order by descricaoproduto", 120,CommandType.Text), false))
            while (rs.Read())
            {
                Pr = new Inventario
                {
                    Numero = Convert.ToInt32(rs.GetValue(0)),
                    Data = rs.GetDateTime(1),
                    CodProduto = Convert.ToInt32(rs.GetValue(2)),
                    Descricao = Convert.ToString(rs.GetValue(3)),
                    Lote = Convert.ToString(rs.GetValue(4)),
                    Quantidade = Convert.ToInt32(rs.GetValue(5)),
                    Status = Convert.ToByte(rs.GetValue(6)),
                    NumRegistroMS = Convert.ToString(rs.GetValue(7))
                };
                Lista.Add(Pr);
            }
            return Lista;
        }
        /// <summary>
        /// Returns one row per distinct number, date and status of the store's inventories, with
        /// the status as text. An inventory whose lines differ in date or status appears once for
        /// each combination.
        /// </summary>
        public static DataTable ListarSite(int Loja)
        {
            DataTable dt = new DataTable();
            dt.Load(new DbHelper().GetDataReader(DbHelper.CriarComando("SELECT Distinct Numero_Inv,Data_Inv,CASE WHEN Status_Inv =0 THEN 'Aberto' ELSE 'Fechado' END AS Status From SNGPC..Inventario WHERE loja_inv =" + Loja.ToString(), 120,CommandType.Text),false));
            return dt;
        }
    }
}
