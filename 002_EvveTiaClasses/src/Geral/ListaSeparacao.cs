/*
 * Reads and writes the rows of a separation list: each row is one product and lot of a separation
 * identified by NumLanc and CodEmpresa, and each method builds its own SQL text and runs it
 * through DAL. Whole-separation updates and queries key on the NumLanc and CodEmpresa pair, while
 * per-item updates key on IdItem. UpdateQuantidadeLote is the only method that touches two tables:
 * it queues item changes and ProdEstoque stock adjustments and runs them all in one
 * ExecuteListCommand call. MontarItensNota and MontarItensNotaLotes return DataTables with one row
 * per product, or per product and lot, with computed tax columns. No method keeps state between
 * calls.
 */
using System;
using System.Linq;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using DalviZa.Db;
using EvveTia.Classes.Config;
using EvveTia.Classes.AcessoDados;
using System.Collections.Generic;


namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class ListaSeparacao
    {
        /// <summary>
        /// IdItem is marked NAO_MAPEADA, yet ConsultaLista selects it and UpdateQuantidadeConf and
        /// UpdateQuantidadeLote filter on it, so it is what addresses a single item row.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public long IdItem { get; set; }
        /// <summary>
        /// NumLanc, CodEmpresa, CodProduto and Lote are the four properties marked CHAVE_PRIMARIA.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }
        public DateTime DataLanc { get; set; }
        public int CodPessoa { get; set; }
        public int CodVendedor { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public long NumPrevenda { get; set; }
        public long NumLancNFe { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string Lote { get; set; }
        public int Quantidade { get; set; }
        public int QuantidadeConf { get; set; }
        public float Preco { get; set; }
        public string UsuarioConf { get; set; }
        public string EstacaoConf { get; set; }
        public string HoraConf { get; set; }
        public string Status { get; set; }
        /// <summary>
        /// NomePessoa is filled only by ConsultaCabSeparacao, from Pessoa.Nome; DescricaoProduto
        /// and CodBarra only by ConsultaLista, from Produto.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomePessoa { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string CodBarra { get; set; }
        /// <summary>
        /// ConsultaLista sets TotalItem as Quantidade * Preco for one item; ConsultaCabSeparacao
        /// sets it as the sum of that product over a whole separation.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float TotalItem { get; set; }

        /// <summary>
        /// Sets QuantidadeConf on the single row whose IdItem matches; the other properties of
        /// listaSep are ignored.
        /// </summary>
        public static void UpdateQuantidadeConf(ListaSeparacao listaSep)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Update DETNEW..ListaSeparacao Set ");
            sql.Append("QuantidadeConf = " + listaSep.QuantidadeConf);
            sql.Append(" Where IdItem = " + listaSep.IdItem);

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());

            DAL.ExecuteNonQuery(oCmd);

        }

        /// <summary>
        /// Sets Status 'F' on every row of the separation, so all of its items change together.
        /// </summary>
        public static void UpdateStatusFaturado(ListaSeparacao listaSep)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Update DETNEW..ListaSeparacao Set ");
            sql.Append("Status = 'F' ");
            sql.Append("Where NumLanc = " + listaSep.NumLanc);
            sql.Append(" And CodEmpresa = " + listaSep.CodEmpresa);

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            DAL.ExecuteNonQuery(oCmd);
        }

        /// <summary>
        /// lstLotesAlterados carries the new quantity and lot for each item, addressed by IdItem,
        /// and lstItensSeparacao the current items. Each item update sets QuantidadeConf back to 0,
        /// so items must be confirmed again after a lot change. The differences in quantity per lot
        /// are then applied to ProdEstoque.QuantLocFisica in the same command batch.
        /// </summary>
        public static void UpdateQuantidadeLote(List<ListaSeparacao> lstLotesAlterados, List<ListaSeparacao> lstItensSeparacao)
        {
            // ATUALIZAR  A QUANTIDADE DOS ITENS DE SEPARACAO
            var sql = new StringBuilder();
            sql.Append("Update DETNEW..ListaSeparacao Set ");
            sql.Append("Quantidade = @Quantidade, ");
            sql.Append("QuantidadeConf = 0, ");
            sql.Append("Lote = @Lote ");
            sql.Append("Where IdItem = @IdItem ");

            // Item updates and stock updates are collected here and sent together at the end,
            // never one by one.
            var lstCommands = new List<IDbCommand>();

            IDbCommand oCmd;
            foreach (var loteItem in lstLotesAlterados)
            {
                // A new command is built for each item, since every item needs its own parameter
                // values; the SQL text is the same.
                oCmd = DAL.ObjectCommand(sql.ToString());
                oCmd.Parameters.Add(DAL.ObjectParameter("@Quantidade", loteItem.Quantidade));
                oCmd.Parameters.Add(DAL.ObjectParameter("@Lote", loteItem.Lote));
                oCmd.Parameters.Add(DAL.ObjectParameter("@IdItem", loteItem.IdItem));
                lstCommands.Add(oCmd);
            }

            // REMOVER/ADICIONAR QUANTIDADE DO LOTE

            // Altera reserva/desreserva do lote no estoque   
            var modeloVarLote = new
            {
                CodEmpresa = default(int),
                CodProduto = default(int),
                Lote = default(string),
                QuantLocFisica = default(int)
            };
            // The anonymous template fixes the element type of the list; the later Adds use
            // objects with the same property names, types and order, which C# treats as that same
            // anonymous type.
            var lstLocaDesalocaLotes = Function.CreateListT(modeloVarLote);
            // For each lot among the current items the queued change is the new total minus the
            // old total. Example: lot A with current items 5 and 3 (total 8) and altered entries
            // for A totalling 6 gives QuantLocFisica -2. If no altered entry names A, the new
            // total is 0 and the change is -8. CodEmpresa and CodProduto come from the group's
            // first item.
            lstItensSeparacao.GroupBy(x => x.Lote).ToList().ForEach(grupoLote =>
            {
                var itemSeparacao = grupoLote.First();
                var quantItensSeparacao = grupoLote.Sum(x => x.Quantidade);
                var quantLotesAlterados = lstLotesAlterados
                .Where(x => x.Lote == itemSeparacao.Lote)
                .Sum(x => x.Quantidade); // total de algum lote com esse nr

                // Equal totals leave the lot's stock untouched and queue no command.
                if (quantLotesAlterados != quantItensSeparacao)
                    lstLocaDesalocaLotes.Add(new
                    {
                        CodEmpresa = itemSeparacao.CodEmpresa,
                        CodProduto = itemSeparacao.CodProduto,
                        Lote = itemSeparacao.Lote,
                        QuantLocFisica = quantLotesAlterados - quantItensSeparacao
                    });
            });

            // A lot that none of the current items has gets each altered entry's full quantity as
            // a positive change; two entries for such a lot queue two commands.
            lstLotesAlterados.ForEach(loteAlt =>
            {
                if (!lstItensSeparacao.Exists(x => x.Lote == loteAlt.Lote))
                    lstLocaDesalocaLotes.Add(new
                    {
                        CodEmpresa = loteAlt.CodEmpresa,
                        CodProduto = loteAlt.CodProduto,
                        Lote = loteAlt.Lote,
                        QuantLocFisica = loteAlt.Quantidade
                    });
            });

            // When no lot changed its total, only the item updates run.
            if (lstLocaDesalocaLotes.Count > 0)
            {
                sql = new StringBuilder();
                sql.Append("Update DETNEW..ProdEstoque Set ");
                // The change is added to the value already in the row, so a negative value lowers
                // QuantLocFisica and a positive value raises it.
                sql.Append("QuantLocFisica = (QuantLocFisica + @QuantLocFisica) ");
                sql.Append("Where CodEmpresa = @CodEmpresa ");
                sql.Append("And CodProduto = @CodProduto ");
                sql.Append("And Lote = @Lote ");

                foreach (var loteAlt in lstLocaDesalocaLotes)
                {
                    oCmd = DAL.ObjectCommand(sql.ToString());
                    oCmd.Parameters.Add(DAL.ObjectParameter("@QuantLocFisica", loteAlt.QuantLocFisica));
                    oCmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", loteAlt.CodEmpresa));
                    oCmd.Parameters.Add(DAL.ObjectParameter("@CodProduto", loteAlt.CodProduto));
                    oCmd.Parameters.Add(DAL.ObjectParameter("@Lote", loteAlt.Lote));
                    lstCommands.Add(oCmd);
                }
            }
            DAL.ExecuteListCommand(lstCommands, false);
        }

        /// <summary>
        /// Sets NumLancNFe on every row of the separation.
        /// </summary>
        public static void UpdateNumLancNFe(int codEmpresa,long numLanc,long numLancNFe)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Update DETNEW..ListaSeparacao Set ");
            sql.Append("NumLancNFe = " + numLancNFe.ToString());
            sql.Append(" Where NumLanc = " + numLanc.ToString());
            sql.Append(" And CodEmpresa = " + codEmpresa.ToString());

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());

            DAL.ExecuteNonQuery(oCmd);

        }

        /// <summary>
        /// Sets Status 'G' on all rows of the separation. It also clears UsuarioConf and stamps the
        /// machine name in EstacaoConf, with null replaced by an empty string, and the time in
        /// HoraConf.
        /// </summary>
        public static void GravarListaSeparacao(int codEmpresa,long numLanc)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Update DETNEW..ListaSeparacao Set ");
            sql.Append(" UsuarioConf = '', ");
            sql.Append(" EstacaoConf = @EstacaoConf, ");
            // The time comes from the local clock and holds only hours, minutes and seconds, with
            // no date.
            sql.Append(" HoraConf = '" + DateTime.Now.ToString("HH:mm:ss") + "', ");
            sql.Append(" Status = 'G' ");
            sql.Append(" Where NumLanc = " + numLanc.ToString());
            sql.Append(" And CodEmpresa = " + codEmpresa.ToString());

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            oCmd.Parameters.Add(DAL.ObjectParameter("@EstacaoConf", Function.ComputerName ?? string.Empty));

            DAL.ExecuteNonQuery(oCmd);
        }

        /// <summary>
        /// Returns the items of one separation. Because of the inner join, an item whose CodProduto
        /// has no Produto row is not returned.
        /// </summary>
        public static List<ListaSeparacao> ConsultaLista(int codEmpresa,long numLanc)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select ");
            sql.Append("LS.IdItem,LS.NumLanc,LS.DataLanc,");
            sql.Append("LS.CodPessoa,LS.CodVendedor,LS.CodEmpresa,");
            // NumPrevenda is cast to bigint, the SQL type matching the long property.
            sql.Append("Cast(LS.NumPrevenda as bigint)NumPrevenda,LS.CodProduto,");
            sql.Append("LS.Lote,LS.Quantidade,LS.QuantidadeConf,");
            // TotalItem per item, e.g. Quantidade 3 and Preco 2.50 give 7.50.
            sql.Append("CP.DescricaoProduto,CP.CodBarra,LS.Preco,(LS.Quantidade * LS.Preco) as   TotalItem ");
            sql.Append("From DETNEW..ListaSeparacao LS ");
            sql.Append("Inner Join Produto CP ");
            sql.Append("On LS.CodProduto = CP.CodProduto ");
            sql.Append("Where CodEmpresa = @codEmpresa ");
            sql.Append("And NumLanc = @numLanc ");

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            oCmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            oCmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));

            return Gerenciador.ListT<ListaSeparacao>(oCmd);
        }

        /// <summary>
        /// Builds the invoice item table: one row per product of the separation, with CEST, NCM,
        /// PIS, COFINS, CFOP, ICMS and IPI columns derived from Produto, ProdTributacao, EmpresaNf
        /// and Pessoa.
        /// </summary>
        public static DataTable MontarItensNota(int codEmpresa,long numLanc)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("LS.CodEmpresa,LS.CodPessoa, ");
            sql.Append("LS.CodProduto,LS.Quantidade, ");
            sql.Append("LS.Preco,LS.TotalItem as TotalItem,  ");
            sql.Append("CP.CodBarra,CP.DescricaoProduto, ");
            // A CodCest that is not numeric is replaced by a fixed code chosen by ListNegPos ('N',
            // '-', or any other value); a numeric one is returned as is.
            sql.Append("Case ");
            sql.Append("  When Isnumeric(CP.CodCest) = 0 Then ");
            sql.Append("    Case ");
            sql.Append("        When CP.ListNegPos = 'N' Then  ");
            sql.Append("	        '1300102' ");
            sql.Append("        When CP.ListNegPos = '-' Then  ");
            sql.Append("	        '1300101' ");
            sql.Append("        else ");
            sql.Append("	        '1300100'	 ");
            sql.Append("    End ");
            sql.Append("  else ");
            sql.Append("    CP.CodCest ");
            sql.Append("End CodCest, ");
            sql.Append("CP.CodNCM,  ");
            // When PisCofins is 'S', PIS is 1.65% and COFINS 7.60% of TotalItem, rounded to two
            // decimals. Example: TotalItem 200 gives PisValor 3.30 and CofinsValor 15.20.
            // Otherwise both are 0 and PisCST is '04' instead of '01'.
            sql.Append("Case  ");
            sql.Append("    When CP.PisCofins = 'S' Then  ");
            sql.Append("        cast((LS.TotalItem * 0.0165) as decimal(18,2))  ");
            sql.Append("    else  ");
            sql.Append("        0.00  ");
            sql.Append("End PisValor,  ");
            sql.Append("Case  ");
            sql.Append("    When CP.PisCofins = 'S' Then  ");
            sql.Append("        '01' ");
            sql.Append("    else  ");
            sql.Append("        '04'  ");
            sql.Append("End PisCST,  ");
            sql.Append("Case  ");
            sql.Append("    When CP.PisCofins = 'S' Then  ");
            sql.Append("        1.65 ");
            sql.Append("    else  ");
            sql.Append("        0.00  ");
            sql.Append("End as PisAliquota,  ");
            sql.Append("Case  ");
            sql.Append("    When CP.PisCofins = 'S' Then  ");
            sql.Append("        cast((LS.TotalItem * 0.0760) as decimal(18,2))  ");
            sql.Append("    else  ");
            sql.Append("        0.00  ");
            sql.Append("End CofinsValor, ");
            sql.Append("Case  ");
            sql.Append("    When CP.PisCofins = 'S' Then  ");
            sql.Append("        7.60 ");
            sql.Append("    else  ");
            sql.Append("        0.00  ");
            sql.Append("End as CofinsAliquota, ");
            // The CFOP group depends on whether the first two characters of the company's and the
            // person's CodCidade are equal. Within each group, the code depends on whether
            // Tributacao is 'T' and AliquotaIcms is above 0.
            sql.Append("Case  ");
            sql.Append("    When Left(Cast(EM.CodCidade as varchar(20)),2) = Left(Cast(PE.CodCidade as varchar(20)),2) then  ");
            sql.Append("       Case ");
            sql.Append("            When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then  ");
            sql.Append("                '5102' ");
            sql.Append("			else ");
            sql.Append("				'5405' ");
            sql.Append("		End ");
            sql.Append("	Else ");
            sql.Append("		Case ");
            sql.Append("			When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then ");
            sql.Append("				'6102' ");
            sql.Append("			else ");
            sql.Append("				'6405' ");
            sql.Append("		End ");
            sql.Append("End as Cfop, ");
            // When RegimeTrib is not 3, only Tributacao = 'T' decides between '102' and '500'.
            // When RegimeTrib is 3, AliquotaIcms must also be above 0 for '00'; otherwise the
            // result is '60'.
            sql.Append("Case  ");
            sql.Append("    When EM.RegimeTrib <> 3 then  ");
            sql.Append("        Case ");
            sql.Append("            When PT.Tributacao = 'T' then  ");
            sql.Append("                '102' ");
            sql.Append("			else ");
            sql.Append("				'500' ");
            sql.Append("		End ");
            sql.Append("	Else ");
            sql.Append("		Case ");
            sql.Append("            When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then  ");
            sql.Append("                '00' ");
            sql.Append("			else ");
            sql.Append("				'60' ");
            sql.Append("		End ");
            sql.Append("End as CstIcms, ");
            // Both values come from the CROSS APPLY blocks below, so they are computed once per
            // row and reused in ValorIcms.
            sql.Append("ImpostoAliquotaIcms.AliquotaIcms as AliquotaIcms, ");
            sql.Append("ImpostoBaseCalculoIcms.BaseCalculoIcms as BaseCalculoIcms, ");
            sql.Append("PT.PercRedBaseIcms,");
            // ValorIcms is the base times the rate divided by 100, e.g. base 90.00 and rate 18
            // give 16.20; a zero rate gives 0.00.
            sql.Append("Case ");
            sql.Append("	When ImpostoAliquotaIcms.AliquotaIcms = 0 then ");
            sql.Append("		0.00 ");
            sql.Append("	else ");
            sql.Append("		cast((ImpostoBaseCalculoIcms.BaseCalculoIcms * (ImpostoAliquotaIcms.AliquotaIcms / 100))as decimal(18,2))  ");
            sql.Append("End as ValorIcms, ");
            sql.Append("PT.AliquotaIpi, ");
            // ValorIpi is TotalItem times AliquotaIPI divided by 100, e.g. 80 at 5 gives 4.00.
            sql.Append("Case ");
            sql.Append("	When PT.AliquotaIPI > 0 then ");
            sql.Append("		cast((LS.TotalItem * (PT.AliquotaIPI / 100))as decimal(18,2)) ");
            sql.Append("	else ");
            sql.Append("		0.00 ");
            sql.Append("End as ValorIpi, ");
            sql.Append("LS.TotalItem as TotalItem,CP.EmbVendaTipo UniComer ");
            sql.Append("From  ");
            // The items are first collapsed per product and person. Preco becomes the weighted
            // mean: 2 at 10 and 3 at 20 give Quantidade 5, TotalItem 80 and Preco 16.
            sql.Append("(	Select  ");
            sql.Append("    CodEmpresa,CodPessoa,CodProduto, ");
            sql.Append("    Sum(Quantidade)Quantidade, ");
            sql.Append("     Sum((Quantidade * Preco)) TotalItem, ");
            sql.Append("     (Sum((Quantidade * Preco)) / Sum(Quantidade) ) Preco ");
            sql.Append("     From ListaSeparacao  ");
            sql.Append("     Where CodEmpresa = @codEmpresa  ");
            sql.Append("     And NumLanc = @numLanc  ");
            sql.Append("     Group By ");
            sql.Append("     CodEmpresa,CodProduto,CodPessoa ");
            sql.Append(" )as LS ");
            // All joins are inner, so a product with no ProdTributacao row for the company, or a
            // missing company or person row, removes that product from the result.
            sql.Append("Inner Join Produto CP  ");
            sql.Append("On LS.CodProduto = CP.CodProduto  ");
            sql.Append("Inner Join ProdTributacao PT  ");
            sql.Append("On LS.CodProduto = PT.CodProduto  ");
            sql.Append("And LS.CodEmpresa = PT.CodEmpresa  ");
            sql.Append("Inner Join EmpresaNf EM  ");
            sql.Append("On LS.CodEmpresa = EM.CodEmpresa  ");
            sql.Append("Inner Join Pessoa PE  ");
            sql.Append("On LS.CodPessoa = PE.CodPessoa  ");
            // A CROSS APPLY over a SELECT with no FROM yields exactly one row for each outer row,
            // so it acts as a named computed value.
            sql.Append("CROSS APPLY ");
            sql.Append("( ");
            sql.Append("	Select ");
            sql.Append("	Case  ");
            sql.Append("		When EM.RegimeTrib <> 3 then ");
            sql.Append("			0.00 ");
            sql.Append("		Else ");
            sql.Append("			Case ");
            sql.Append("				When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then  ");
            sql.Append("					PT.AliquotaIcms ");
            sql.Append("				else ");
            sql.Append("					0.00 ");
            sql.Append("			End ");
            sql.Append("	End AliquotaIcms ");
            sql.Append(") as ImpostoAliquotaIcms ");
            // The ICMS base is Quantidade * Preco, reduced by PercRedBaseIcms percent when that is
            // not zero. Example: 100 with a 10% reduction gives 90.00. It is 0 for regimes other
            // than 3, and for untaxed items or items with a zero rate.
            sql.Append("CROSS APPLY ");
            sql.Append("( ");
            sql.Append("	Select ");
            sql.Append("	Case  ");
            sql.Append("		When EM.RegimeTrib <> 3 then  ");
            sql.Append("			0.00 ");
            sql.Append("		Else ");
            sql.Append("			Case ");
            sql.Append("				When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then  ");
            sql.Append("					Case ");
            sql.Append("						When PT.PercRedBaseIcms = 0 then ");
            sql.Append("							(LS.Quantidade * LS.Preco) ");
            sql.Append("						else ");
            sql.Append("							cast(((LS.Quantidade * LS.Preco) - ((LS.Quantidade * LS.Preco) * (PT.PercRedBaseIcms / 100))) as decimal(18,2)) ");
            sql.Append("					End ");
            sql.Append("				else ");
            sql.Append("					0.00 ");
            sql.Append("			End ");
            sql.Append("	End BaseCalculoIcms ");
            sql.Append(") as ImpostoBaseCalculoIcms ");

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            oCmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            oCmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));

            return DAL.GetDataTable(oCmd);

        }

        /// <summary>
        /// Returns quantity per product and lot, with the lot's DataFabricacao and DataValidade
        /// from ProdEstoque and PrecoMaximo from ProdPreco. Items sharing a lot are summed into one
        /// row, and the inner joins drop lots without a stock or price row.
        /// </summary>
        public static DataTable MontarItensNotaLotes(int codEmpresa, long numLanc)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("LS.CodProduto,Sum(LS.Quantidade)Quantidade,");
            sql.Append("LS.Lote,ES.DataFabricacao,");
            sql.Append("ES.DataValidade,PR.PrecoMaximo ");
            sql.Append("From ListaSeparacao LS  ");
            sql.Append("Inner Join ProdEstoque ES  ");
            sql.Append("On LS.CodEmpresa = ES.CodEmpresa  ");
            sql.Append("And LS.CodProduto = ES.CodProduto  ");
            sql.Append("And LS.Lote = ES.Lote  ");
            sql.Append("Inner Join ProdPreco PR  ");
            sql.Append("On LS.CodEmpresa = PR.CodEmpresa  ");
            sql.Append("And LS.CodProduto = PR.CodProduto  ");
            sql.Append("Where LS.CodEmpresa = @codEmpresa  ");
            sql.Append("And LS.NumLanc = @numLanc  ");
            sql.Append("Group By ");
            sql.Append("LS.CodProduto,LS.Lote,ES.DataFabricacao,");
            sql.Append("ES.DataValidade,PR.PrecoMaximo ");

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            oCmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            oCmd.Parameters.Add(DAL.ObjectParameter("@numLanc", numLanc));

            return DAL.GetDataTable(oCmd);
        }

        /// <summary>
        /// Returns one header row per separation, with TotalItem summed over its items and
        /// Pessoa.Nome as NomePessoa. Rows are filtered by company, date range and a list of status
        /// values.
        /// </summary>
        public static List<ListaSeparacao> ConsultaCabSeparacao(int codEmpresa,DateTime dataInicial,DateTime dataFinal,string status)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select  ");
            sql.Append("LS.NumLanc,LS.DataLanc,");
            sql.Append("LS.CodPessoa,LS.CodEmpresa,");
            sql.Append("Cast(LS.NumPrevenda as bigint)NumPrevenda,PE.Nome NomePessoa,");
            sql.Append("Sum(Quantidade * Preco)TotalItem,LS.NumLancNFe,LS.Status ");
            sql.Append("From ListaSeparacao LS ");
            sql.Append("Inner Join Pessoa PE ");
            sql.Append("On LS.CodPessoa = PE.CodPessoa ");
            sql.Append("Where LS.CodEmpresa = @codEmpresa ");
            // The time of day in DataLanc is dropped before comparing, so rows on dataFinal's date
            // are included when dataFinal is at midnight.
            sql.Append("And CAST(LS.DataLanc as date) between @dataInicial And @dataFinal ");
            List<string> valoresStatus = ValoresStatus(status);
            // Each status value gets its own parameter. Example: status "'G','F'" gives
            // "in(@status0,@status1 )", with @status0 = G and @status1 = F.
            sql.Append("And LS.Status in(" + string.Join(",", valoresStatus.Select((v, i) => "@status" + i)) + " ) ");
            sql.Append("Group By ");
            sql.Append("LS.NumLanc,LS.DataLanc,");
            sql.Append("LS.CodPessoa,LS.CodEmpresa,");
            sql.Append("Cast(LS.NumPrevenda as bigint),");
            sql.Append("PE.Nome, LS.NumLancNFe,LS.Status  ");

            IDbCommand oCmd = DAL.ObjectCommand(sql.ToString());
            oCmd.Parameters.Add(DAL.ObjectParameter("@codEmpresa", codEmpresa));
            oCmd.Parameters.Add(DAL.ObjectParameter("@dataInicial", dataInicial));
            oCmd.Parameters.Add(DAL.ObjectParameter("@dataFinal", dataFinal));
            for (int i = 0; i < valoresStatus.Count; i++)
                oCmd.Parameters.Add(DAL.ObjectParameter("@status" + i, valoresStatus[i]));

            return Gerenciador.ListT<ListaSeparacao>(oCmd);
        }

        /// <summary>
        /// Splits status at every comma, even one inside quotes, and trims each part. A part
        /// wrapped in single quotes loses them and has doubled quotes inside turned into single
        /// ones. A null or empty status yields one empty string, so the query then filters on
        /// Status = ''.
        /// </summary>
        private static List<string> ValoresStatus(string status)
        {
            var valores = new List<string>();
            foreach (var item in (status ?? string.Empty).Split(','))
            {
                var valor = item.Trim();
                // The length check keeps a lone "'" as it is instead of stripping it.
                if (valor.Length >= 2 && valor.StartsWith("'") && valor.EndsWith("'"))
                    valor = valor.Substring(1, valor.Length - 2).Replace("''", "'");
                valores.Add(valor);
            }
            return valores;
        }


    }
}
