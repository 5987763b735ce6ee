/*
 * Keeps per-customer records of continuous-use products in Historico..PesUsoContinuo, keyed by
 * customer and product. Each record holds the last purchase date, the quantity bought and the
 * boxes used per month. Gravar upserts a record, Excluir deletes one, and SetarNumPrevenda stamps
 * a pending prevenda number. BuscarLista projects each record's next purchase date and returns the
 * records due within a date range, along with customer, seller and PBM program details.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;


namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "Historico..")]
    public class PesUsoContinuo
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPessoa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }

        public DateTime DataUltCompra { get; set; }

        public int QtdUltCompra { get; set; }

        public double QtdCxMes { get; set; }

        /// <summary>
        /// Not a column of PesUsoContinuo; Buscar fills it from the join with DETNEW..Produto.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        public int CodEmpresa { get; set; }

        public long NumUltPrevenda { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public DateTime DataUltBaixa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string TelFixo { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string TelCelular { get; set; }

        public static List<PesUsoContinuo> Buscar(int CodPessoa)
        {
            // The inner join drops records whose product has no row in Produto. DescricaoProduto
            // comes from that join.
            StringBuilder sql = new StringBuilder("SELECT CodPessoa,PesUsoContinuo.CodProduto,DescricaoProduto," +
                "DataUltCompra,QtdUltCompra,QtdCxMes From Historico..PesUsoContinuo inner join DETNEW..Produto on" +
                " Produto.CodProduto =PesUsoContinuo.CodProduto  Where CodPessoa = "+ CodPessoa.ToString() +" ");

            return EvveTia.Classes.AcessoDados.Gerenciador.ListT<PesUsoContinuo>(sql);
        }

        public static void Excluir(int CodPessoa, long CodProduto)
        {

            StringBuilder sql = new StringBuilder("DELETE FROM Historico..PesUsoContinuo where CodPEssoa =" + CodPessoa.ToString() + " and CodProduto =" +
                "" + CodProduto.ToString() + "");

            DAL.ExecuteNonQuery(CommandSql.Select(sql.ToString()));


        }
        /// <summary>
        /// Only rows whose NumUltPrevenda is still 0 are updated, so a number already stored is
        /// never overwritten. The update matches customer and store only, so it stamps all of that
        /// customer's pending products at once.
        /// </summary>
        public static void SetarNumPrevenda(int CodEmpresa, int CodPessoa, long NumPrevenda)
        {

            StringBuilder sql = new StringBuilder("UPDATE Historico..PesUsoContinuo set NumUltPrevenda =" + NumPrevenda.ToString() + "" +
                " where CodPEssoa =" + CodPessoa.ToString() + " and CodEmpresa =" + CodEmpresa.ToString() + " AND NumUltPrevenda = 0");

            DAL.ExecuteNonQuery(CommandSql.Select(sql.ToString()));

        }

        public static void Gravar(PesUsoContinuo Med)
        {
            DbHelper dbHelper = new DbHelper();
            // Counts rows with the same customer and product to choose the operation: 0 inserts a
            // new row, and any other count updates the existing one.
            int qtd = Convert.ToInt32(dbHelper.ExecuteScalar(DbHelper.CriarComando("Select count(*) from Historico..PesUsoContinuo where CodPEssoa =" + Med.CodPessoa.ToString() + " and CodProduto =" +
                "" + Med.CodProduto.ToString(), 120, CommandType.Text), false));

            dbHelper.ExecuteNonQueryObjeto<PesUsoContinuo>(Med, qtd == 0 ? eTipoPersistencia.INSERT : eTipoPersistencia.UPDATE, eTipoReplicacao.NAO);
        }

        public static DataTable BuscarLista(DateTime DataIni,DateTime DataFim,out DataTable Cab)
        {
            // DataProxCompra adds (QtdUltCompra / QtdCxMes) * 30 days to DataUltCompra, with a
            // QtdCxMes of 0 treated as 1. For example, 3 boxes at 1 box per month gives 90 days
            // after the last purchase. The COALESCE in the WHERE clause keeps rows with a null
            // CodEmpresa along with this store's rows. The left joins keep records that have no
            // prevenda, seller or PBM entry.
            string sSql = "select PesUsoContinuo.CodPessoa,Pessoa.Nome,PesUsoContinuo.CodProduto,Produto.DescricaoProduto,PesUsoContinuo.DataUltCompra" +
                  ",PesUsoContinuo.QtdCxMes,PesUsoContinuo.QtdUltCompra" +
                  "," +
                " CASE WHEN COALESCE(PreVendaPBM.NumPrevenda, 0) > 0 THEN 1 ELSE 0 END As Pbm," +
                " COALESCE(PrevendaPBM.CodPrograma, 0) as CodPrograma," +
                " case COALESCE(PrevendaPBM.CodPrograma,0) WHEN 0 THEN 'Venda' WHEN 1 THEN 'Farm. Popular' WHEN 2 THEN 'Epharma' WHEN 3 THEN 'Orizon' WHEN 4" +
                " THEN 'PharmaSystem' WHEN 5 THEN 'Vidalink' WHEN 6 THEN 'TrnCentre' WHEN 8 THEN 'FuncionalCard' WHEN 8 THEN 'PEC Febrafar' ELSE 'VENDA' END as Programa " +
                " ,dateadd(day, (QtdUltCompra / (CASE WHEN QtdCxMes = 0 THEN 1 ELSE QtdCxMes END) )*30,DataUltCompra) as DataProxCompra,CAST(Vendedor.CodVendedor as varchar) +'-'+ Vendedor.NomeVendedor as Vendedor,PesUsoContinuo.NumUltPrevenda,Vendedor.CodVendedor,"+
                " coalesce(Pessoa.TelFixo, '') as TelFixo, coalesce(Pessoa.TelCelular, '') as TelCelular"+
                "  from Historico..PesUsoContinuo" +
                "  inner join DETNEW..Pessoa on Pessoa.CodPessoa = PesUsoContinuo.CodPessoa" +
                "  inner join DETNEW..Produto on Produto.CodProduto = PesUsoContinuo.CodProduto" +
                "  left join Detnew..Prevenda On Prevenda.NumPrevenda = PesUsoContinuo.NumUltPrevenda and Prevenda.CodEmpresa = PesUsoContinuo.CodEmpresa" +
                "  left join Detnew..Vendedor on Vendedor.CodVendedor = Prevenda.NumVendedor" +
                "  left  join DETNEW..PreVendaPBM on PreVendaPBM.NumPrevenda = PesUsoContinuo.NumUltPrevenda and PreVendaPBM.CodEmpresa = PesUsoContinuo.codEmpresa" +
                " WHERE COALESCE(PesUsoContinuo.CodEmpresa," + Geral.NumeroLoja+") =" + Geral.NumeroLoja;


            // Cab gets one distinct header row per customer, seller, prevenda and program. The
            // returned table holds every matching product row under the same filter. SET
            // DATEFORMAT DMY makes SQL Server read the dd/MM/yyyy literals day first, so 03/04
            // means 3 April.
            Cab = new DbHelper().GetDataTable(DbHelper.CriarComando("SET DATEFORMAT DMY; " +
                "SELECT Distinct CodPessoa,Nome,Vendedor,NumUltPrevenda,CodVendedor,CodPrograma,Programa, TelFixo, TelCelular FROM (" + sSql + " ) as Res Where CAST(DataProxCompra as Date) " +
                "BETWEEN '" + DataIni.ToString("dd/MM/yyyy")+"' and '"+DataFim.ToString("dd/MM/yyyy")+"'", 120, CommandType.Text), false);

            return new DbHelper().GetDataTable(DbHelper.CriarComando("SET DATEFORMAT DMY; " +
                "SELECT * FROM (" + sSql + " ) as Res Where CAST(DataProxCompra as Date) " +
                "BETWEEN '" + DataIni.ToString("dd/MM/yyyy") + "' and '" + DataFim.ToString("dd/MM/yyyy") + "'", 120, CommandType.Text), false);
        }
    }
}
