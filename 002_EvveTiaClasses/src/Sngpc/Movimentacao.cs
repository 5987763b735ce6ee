/*
 * Reads controlled-product stock movements for a store from the SNGPC database.
 * GetMovimentacoesProduto returns typed Movimentacao objects for one product and date window.
 * BuscarPrimMov returns a DataTable of products whose entries fall after the last closed control
 * period and are not yet flagged. AtualizarPrimMov sets that flag on a product's entries, so once
 * it has run for a product, BuscarPrimMov stops listing it. Each query has its values concatenated
 * into the SQL text.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;

namespace EvveTia.Classes.Sngpc
{
    /// <summary>
    /// One stock movement of a product at a store, as filled by GetMovimentacoesProduto.
    /// </summary>
    public class Movimentacao
    {
        public DateTime Data { get; set; }
        public long CodProduto { get; set; }
        public int CodEmpresa { get; set; }
        /// <summary>
        /// Quantity of this single movement, taken from Quantidade_Mov.
        /// </summary>
        public int QtdeLote { get; set; }
        public int TotalLote { get; set; }
        public int TotalProduto { get; set; }
        /// <summary>
        /// Holds 'ENTRADA' when the source Tipo_Mov is 1 and 'SAIDA' for any other value.
        /// </summary>
        public string Tipo { get; set; } = string.Empty;
        public string Lote { get; set; } = string.Empty;
        public string NumRegistroMs { get; set; } = string.Empty;
        public string TipoMov { get; set; } = string.Empty;
        /// <summary>
        /// For entries this is the linked note's Chave_Not, and it becomes an empty string when the
        /// left join finds no note. For exits it is NumDocumento_Mov as text.
        /// </summary>
        public string Doc { get; set; } = string.Empty;

        /// <summary>
        /// Returns the store's movements of one product between the two dates, ordered by date,
        /// with both ends inclusive through SQL BETWEEN. The store filter runs inside the subquery,
        /// and the product and date filters run outside it. Because the bounds carry a time, a
        /// dataFinal of 00:00:00 leaves out movements later that same day.
        /// </summary>
        public static List<Movimentacao> GetMovimentacoesProduto(long codProduto, DateTime dataInicial, DateTime dataFinal, int codEmpresa)
        {
            // Dates are spliced into the SQL as invariant yyyyMMdd text, which the server reads
            // the same under any date format.
            // The inner query groups by every selected column, so identical movement rows collapse
            // into one.
            using (IDataReader dr = new DbHelper().GetDataReader(DbHelper.CriarComando($@"
                                        set dateformat dmy;
                                        select tb.CodProd_Mov,tb.tipo,tb.Data_Mov,tb.Quantidade_Mov,case when tb.tipo = 'ENTRADA' then tb.Chave_Not else cast(NumDocumento_Mov as varchar(50)) end as doc,tb.Lote_Mov,NumRegistroMs_Mov, TipoMov from (
                                        select case Tipo_Mov when 1 then 'ENTRADA' ELSE 'SAIDA' END tipo,
                                        Data_Mov,
                                        NumDocumento_Mov,
                                        nota.Chave_Not,
                                        Lote_Mov,
                                        Quantidade_Mov,
                                        CodProd_Mov, NumRegistroMs_Mov, CASE WHEN Tipo_Mov = 1 THEN 'NOTA ENTRADA' WHEN Tipo_Mov = 2 THEN 'RECEITA' WHEN Tipo_Mov = 3 THEN 'PERDA' ELSE 'NOTA SAÍDA' END as TipoMov
                                        from SNGPC..Movimentacoes mov 
                                        left join SNGPC..Notas nota on nota.Id_Not = mov.NumDocumento_Mov 
                                        and nota.Loja_Not = mov.Loja_Mov
                                        where mov.Loja_Mov = {codEmpresa}
                                        group by Tipo_Mov,
                                        Data_Mov,
                                        NumDocumento_Mov,
                                        nota.Chave_Not,
                                        Lote_Mov,
                                        Quantidade_Mov,
                                        CodProd_Mov,NumRegistroMs_Mov) as tb
                                        where tb.CodProd_Mov= {codProduto} and Data_Mov between '{dataInicial.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)}' and '{dataFinal.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)}'
                                        group by tb.tipo, tb.Data_Mov,tb.Lote_Mov,tb.Quantidade_Mov,tb.Chave_Not,tb.NumDocumento_Mov,tb.CodProd_Mov,NumRegistroMs_Mov, TipoMov
                                        order by Data_Mov ", 120, CommandType.Text), false))
            {

                List<Movimentacao> lstRetorno = new List<Movimentacao>();
                while (dr.Read())
                {
                    // CodEmpresa is copied from the argument rather than read from the row.
                    lstRetorno.Add(new Movimentacao
                    {
                        CodEmpresa = codEmpresa,
                        CodProduto = dr["CodProd_Mov"].ToInt64(),
                        Data = Convert.ToDateTime(dr["Data_Mov"]),
                        Doc = dr["doc"].ToString(),
                        Lote = dr["Lote_Mov"].ToString(),
                        QtdeLote = dr["Quantidade_Mov"].ToInt32(),
                        Tipo = dr["tipo"].ToString(),
                        NumRegistroMs = dr["NumRegistroMs_Mov"].ToString()
                    });
                }

                // The list is empty when no row matches.
                return lstRetorno;
            }

        }

        /// <summary>
        /// Lists the store's entry movements (Tipo_Mov 1) dated after the end of the last control
        /// period with status above zero that are not flagged with UsoProlo_mov 'S'. It skips
        /// products that already had an entry between the last status-1 inventory date and that
        /// period end, and products counted in the store's highest-numbered inventory. The
        /// manufacturer is null when ProdFabricante has no match.
        /// </summary>
        public static DataTable BuscarPrimMov(int loja)
        {
            // Highest inventory number for the store, or 0 when it has none; this value feeds
            // @NumInv below.
            int inventario = Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT coalesce(MAX(Numero_Inv),0) from sngpc..Inventario where Loja_inv = " + loja.ToString(), 120, CommandType.Text), false));
            DataTable tab = new DataTable();
            // If a MAX subquery finds no row, its variable is NULL. With no control row, Data_Mov
            // > @dataultmov is never true and the result is empty. With no status-1 inventory, the
            // BETWEEN excludes nothing.
            string sSql = @"use [sngpc] declare @DataUltInv as datetime   declare @loja int =" + loja.ToString() + @" declare @NumInv int =" + inventario.ToString() +
            @" declare @dataultmov datetime" +
           " set @DataUltInv = (select MAX(data_inv) from SNGPC..Inventario where Status_Inv = 1 and Loja_Inv = @loja )" +
          " set @dataultmov =( select MAX(DataFim_Ctr) from SNGPC..Controle where Status_Ctr >0 and Loja_Ctr =@loja)" +
          " select CodProd_Mov,Produto.DescricaoProduto,ProdFabricante.RazaoSocial as Fabricante,NumRegistroMs_Mov as NumRegistroMS,Lote_Mov,(case when ProdSngpc.ClasseTer =1 then 'ANTIMICROBIANO' else 'CONTROLE ESPECIAL' end) as  ClasseTer" +
          " from Movimentacoes" +
          " inner join DETNEW..Produto on Produto.CodProduto = CodProd_Mov" +
          " inner join DETNEW..ProdSngpc on ProdSngpc.CodProduto = CodProd_Mov" +
          " left join DETNEW..ProdFabricante on ProdFabricante.CodFabricante = Produto.CodFabricante" +
          " where Loja_Mov =@loja and Tipo_Mov = 1 and Data_Mov > @dataultmov and UsoProlo_mov <>'S' and CodProd_Mov not in(" +
          " select CodProd_Mov from Movimentacoes where Loja_Mov =@loja and Tipo_Mov = 1 and cast(Data_Mov as date) between @DataUltInv and @dataultmov )" +
          " and CodProd_Mov not in( select CodProduto_Inv from Inventario where Loja_Inv =@loja and Numero_Inv = @NumInv)";
            tab.Load(new DbHelper().GetDataReader(DbHelper.CriarComando(sSql, 120, CommandType.Text), false));
            return tab;

        }

        /// <summary>
        /// Marks every entry movement of the product at the store with UsoProlo_mov 'S', which
        /// removes it from later BuscarPrimMov results.
        /// </summary>
        public static void AtualizarPrimMov(int Loja, string CodProduto)
        {
            long codProduto;
            // A non-numeric code returns without touching the database, so only the parsed number
            // reaches the SQL text.
            if (!long.TryParse(CodProduto, out codProduto))
                return;

            DataBaseHelper oDb = new DataBaseHelper();
            oDb.LimparParametros();
            oDb.ExecuteNonQuery("SET DATEFORMAT DMY;Update SNGPC..movimentacoes set UsoProlo_mov = 'S' where Loja_Mov =" + Loja.ToString() + "  AND Tipo_Mov =1 AND CodProd_mov = " + codProduto.ToString(), eTipoReplicacao.None, null, true, CommandType.Text);
        }

    }
}
