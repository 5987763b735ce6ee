/*
 * Represents one product line of a stock transfer from an origin company to a destination company,
 * with the queries and writes for these rows. Each query method appends filters to the same
 * select. That select reads SoldarenNEW..Transferencia joined to the product, product line and
 * manufacturer tables, which is what fills DescricaoProduto, Linha, Fabricante and CodBarra. Lists
 * come back through Gerenciador.ListTServ, and single rows through Gerenciador.Find or a DataTable
 * read by position. Local writes go through DbHelper and server writes through Gerenciador. A
 * status change is a delete followed by an insert of the same key.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// CodOrigem, CodDestino, CodProduto and Id are all marked CHAVE_PRIMARIA, so only the four
    /// together identify a row.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class Transferencia
    {
        public Transferencia()
        {
            Pvenda = 0;
            Pcusto = 0;
        }

        /// <summary>
        /// IdOrigem/IdDestino/IdTransferencia(SEQUENCIAL POR LOJA)/IdProduto
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodOrigem { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodDestino { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        public int Quantidade { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Id { get; set; }
        public DateTime Data { get; set; }
        public decimal Pvenda { get; set; }
        public decimal Pcusto { get; set; }
        public int Status { get; set; }
        public decimal Remessa { get; set; }
        public int Estoque { get; set; }
        public int Demanda { get; set; }
        public DateTime DataUltMov { get; set; }
        /// <summary>
        /// None of the queries in this class select Historico, so it stays null unless a caller
        /// sets it.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public List<HistTransf> Historico { get; set; }
        public int ProdVenc { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Linha { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Fabricante { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Lote { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string CodBarra { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public int Conferencia { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public bool Transferir { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public long CodProdTransferencia { get; set; }


        #region METODOS
        /// <summary>
        /// Builds the filter one clause at a time. CodOrigem and CodDestino are only filtered when
        /// positive. Status filters exactly when it is zero or more, and otherwise keeps rows below
        /// 3. Tipo 0 selects rows with zero demand, and any other value selects rows with positive
        /// demand. For example, Buscar(0, 5, -1, 1) appends WHERE CodDestino = 5 AND
        /// Transferencia.Status &lt; 3 AND Transferencia.Demanda &gt; 0.
        /// </summary>
        public static List<Transferencia> Buscar(int CodOrigem, int CodDestino, int Status, int Tipo)
        {
            StringBuilder comando = new StringBuilder();
            comando.Append(@"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,pf.NomeFantasia as Fabricante,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,Produto.CodBarra FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante");

            if (CodOrigem > 0)
                comando.Append(" WHERE CodOrigem = " + CodOrigem.ToString());
            if (CodDestino > 0)
                comando.Append((CodOrigem > 0 ? " AND " : " WHERE ") + "CodDestino = " + CodDestino.ToString());
            // The single | evaluates both comparisons. If either filter is present, WHERE has
            // already been written, so AND is used instead.
            if (Status >= 0)
                comando.Append((CodOrigem > 0 | CodDestino > 0 ? " AND " : " WHERE ") + "Transferencia.Status = " + Status.ToString());
            else
                comando.Append((CodOrigem > 0 | CodDestino > 0 ? " AND " : " WHERE ") + "Transferencia.Status < 3");
            // This clause always follows the status clause, which already opened the WHERE, so it
            // is always joined with AND.
            comando.Append(" AND " + "Transferencia.Demanda " + (Tipo == 0 ? "=" : ">") + " 0");
            return Gerenciador.ListTServ<Transferencia>(comando);
        }

        /// <summary>
        /// Returns every line of one shipment number, across all origins and destinations.
        /// </summary>
        public static List<Transferencia> BuscarRemessa(int Remessa)
        {
            StringBuilder comando = new StringBuilder();
            comando.Append(@"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,pf.NomeFantasia as Fabricante,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,Produto.CodBarra FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante WHERE Remessa =" + Remessa.ToString());
            return Gerenciador.ListTServ<Transferencia>(comando);
        }
        /// <summary>
        /// Two selects joined by UNION ALL. The first returns lines this company sent with Status
        /// below 2; the second returns lines sent to it with Status 2. Both are limited to dates
        /// before today. Casting both sides to date drops the time of day, so a line dated today is
        /// never returned, whatever its hour.
        /// </summary>
        public static List<Transferencia> BuscarPendencias(int CodEmpresa)
        {
            StringBuilder comando = new StringBuilder();
            comando.Append(@"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,pf.NomeFantasia as Fabricante,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,Produto.CodBarra FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante WHERE CodOrigem = " + CodEmpresa.ToString() + @" AND cast( Data as date) < cast(getdate() as date) AND Transferencia.Status <2 " +
                              @" UNION ALL " +
                              @"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,pf.NomeFantasia as Fabricante,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,Produto.CodBarra FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante WHERE CodDestino =" + CodEmpresa.ToString() + @" AND cast( Data as date) < cast(getdate() as date) AND Transferencia.Status =2 ");
            return Gerenciador.ListTServ<Transferencia>(comando);
        }

        /// <summary>
        /// Returns the highest Remessa in DETNEW..Transferencia plus one, over the whole table.
        /// COALESCE makes the result 1 when no row has a Remessa.
        /// </summary>
        public static int ProxRemessa(int CodOrigem, int CodDestino)
        {
            return Convert.ToInt32(EvveTia.Classes.AcessoDados.DAL.ExecuteScalarServ(EvveTia.Classes.AcessoDados.CommandSql.Select("SELECT COALESCE(MAX(Remessa),0)+1 from DETNEW..Transferencia ")));
        }

        /// <summary>
        /// Unlike Buscar, the destination is always filtered, even when CodDestino is 0, and no
        /// Demanda clause is added. A negative Status keeps rows with Status below 3.
        /// </summary>
        public static List<Transferencia> BuscarDestino(int CodDestino, int Status)
        {
            StringBuilder comando = new StringBuilder();
            comando.Append(@"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,pf.NomeFantasia as Fabricante,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,Produto.CodBarra FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante  ");

            comando.Append(" WHERE CodDestino = " + CodDestino.ToString());
            if (Status >= 0)
                comando.Append(" AND Transferencia.Status =" + Status.ToString());
            else
                comando.Append(" AND Transferencia.Status <3");
            return Gerenciador.ListTServ<Transferencia>(comando);
        }

        /// <summary>
        /// Replaces the local row by deleting and then inserting the same object, so every column
        /// is written from Trans, not only Status. Deleting first keeps the insert from colliding
        /// with the existing row that has the same primary key.
        /// </summary>
        public static void AlterarStatusLocal(Transferencia Trans)
        {
            DalviZa.Db.DbHelper dbHelper = new DalviZa.Db.DbHelper();
            dbHelper.ExecuteNonQueryObjeto<Transferencia>(Trans, eTipoPersistencia.Delete, eTipoReplicacao.Nenhuma, null, true);
            dbHelper.ExecuteNonQueryObjeto<Transferencia>(Trans, eTipoPersistencia.Insert, eTipoReplicacao.Nenhuma, null, true);
        }

        /// <summary>
        /// Same delete-then-insert replacement, done on the server through Gerenciador.
        /// </summary>
        public static void AlterarStatusServ(Transferencia Trans)
        {
            Gerenciador.DeleteSERV(Trans);
            Gerenciador.InsertSERV(Trans);
        }

        /// <summary>
        /// Assigns the next Id, then writes the row locally and afterwards to the server. Both
        /// copies carry the same Id.
        /// </summary>
        public static void Inserir(Transferencia Trans)
        {
            DalviZa.Db.DbHelper dbHelper = new DalviZa.Db.DbHelper();
            // Whatever MaxValue returns is turned into text after a leading 0. A result of 7 gives
            // "07", which parses as 7, so Id becomes 8. A null or empty result gives "0", so the
            // first Id is 1.
            Trans.Id = Convert.ToInt32("0" + Gerenciador.MaxValue(Trans, "Id") + "") + 1;
            dbHelper.ExecuteNonQueryObjeto<Transferencia>(Trans, eTipoPersistencia.Insert, eTipoReplicacao.Nenhuma, null, true);
            Gerenciador.InsertSERV(Trans);
        }

        /// <summary>
        /// Looks up one line by its full key. The product table is aliased pt, but the selected
        /// columns match those of the list queries. Any exception, including a failed query, yields
        /// null.
        /// </summary>
        public static Transferencia Buscar(int CodOrigem, int CodDestino, int Id, long CodProduto)
        {
            try
            {
                StringBuilder comando = new StringBuilder();
                comando.Append(@"SELECT  CodOrigem,CodDestino,Id,pt.CodProduto,
                                pf.NomeFantasia as Fabricante,pt.DescricaoProduto,Quantidade,Data,Pvenda,Pcusto,
                                Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,pt.CodBarra 
                                FROM SoldarenNEW..Transferencia 
                                INNER JOIN detnew..Produto pt On pt.CodProduto = Transferencia.CodProduto 
                                LEFT JOIN DETNEW..PRodLinha on pt.CodLinha = ProdLinha.CodLinha 
                                left join detnew..ProdFabricante pf on pf.CodFabricante = pt.CodFabricante ");

                comando.Append(" WHERE CodOrigem = " + CodOrigem.ToString() + " AND CodDestino = " + CodDestino.ToString() + " AND Id = " + Id.ToString() + " AND pt.CodProduto =" + CodProduto.ToString());


                return EvveTia.Classes.AcessoDados.Gerenciador.Find<Transferencia>(comando);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Reads one line by its full key into a DataTable and copies the first row column by
        /// column. When no row matches, the result is a new Transferencia with default values
        /// rather than null. Any error also yields a new, empty instance.
        /// </summary>
        public static Transferencia BuscarSERV(int CodOrigem, int CodDestino, int Id, long CodProduto)
        {
            try
            {
                Transferencia trans = new Transferencia();
                StringBuilder comando = new StringBuilder();
                // The column order here differs from the other queries, and the assignments below
                // depend on it: Fabricante sits at index 15 and Pcusto last at index 17.
                comando.Append(@"SELECT  CodOrigem,CodDestino,Id,Produto.CodProduto,Produto.DescricaoProduto,Quantidade,Data,Pvenda,Transferencia.Status,Remessa,Prodlinha.Descricao as Linha,Estoque,Demanda,DataUltMov,ProdVenc,pf.NomeFantasia as Fabricante,Produto.CodBarra,Pcusto FROM SoldarenNEW..Transferencia 
                              INNER JOIN detnew..Produto On Produto.CodProduto = Transferencia.CodProduto LEFT JOIN DETNEW..PRodLinha on Produto.CodLinha = ProdLinha.CodLinha left join detnew..ProdFabricante pf on pf.CodFabricante = Produto.CodFabricante ");

                comando.Append(" WHERE CodOrigem = " + CodOrigem.ToString() + " AND CodDestino = " + CodDestino.ToString() + " AND Id = " + Id.ToString() + " AND Produto.CodProduto =" + CodProduto.ToString());
                
                DataTable tabel = DAL.GetDataReaderServ(EvveTia.Classes.AcessoDados.CommandSql.Select(comando.ToString()));
                if (tabel.Rows.Count > 0)
                {
                    // Convert.ToInt32 and Convert.ToDateTime throw on a database NULL. A null
                    // number or date in any of these columns therefore sends the whole read to the
                    // catch, which returns an empty object.
                    trans.CodOrigem = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(0));
                    trans.CodDestino = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(1));
                    trans.Id = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(2));
                    trans.CodProduto = Convert.ToInt64(tabel.Rows[0].ItemArray.GetValue(3));
                    trans.DescricaoProduto = Convert.ToString(tabel.Rows[0].ItemArray.GetValue(4));
                    trans.Quantidade = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(5));
                    trans.Data = Convert.ToDateTime(tabel.Rows[0].ItemArray.GetValue(6));
                    trans.Pvenda = Convert.ToDecimal(tabel.Rows[0].ItemArray.GetValue(7));
                    trans.Status = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(8));
                    trans.Remessa = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(9));
                    // Index 10 is the Linha column, which is not copied, so Linha stays null in
                    // this result.
                    trans.Estoque = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(11));
                    trans.Demanda = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(12));
                    trans.DataUltMov = Convert.ToDateTime(tabel.Rows[0].ItemArray.GetValue(13));
                    trans.ProdVenc = Convert.ToInt32(tabel.Rows[0].ItemArray.GetValue(14));
                    trans.Fabricante = Convert.ToString(tabel.Rows[0].ItemArray.GetValue(15));
                    trans.CodBarra = Convert.ToString(tabel.Rows[0].ItemArray.GetValue(16));
                    trans.Pcusto = Convert.ToDecimal(tabel.Rows[0].ItemArray.GetValue(17));

                }
                return trans;
            }
            catch
            {
                return new Transferencia();
            }
        }
        #endregion
    }
}
