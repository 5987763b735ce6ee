/*
 * Reads product data for one company from the database and turns each result row into an object.
 * ProdutoGeral2 is a flat record that combines catalog, store, price, tax and stock columns. Its
 * three static methods each build SQL text, bind the company code, and copy reader columns into
 * new instances by column position. Listar takes its stock from a dictionary loaded first or from
 * a joined column, depending on Geral.Geral.ContEstoqLote, which it reads several times and
 * expects not to change during the call. The TMP classes are attribute-marked row shapes keyed by
 * company and product.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;
using System.Diagnostics;
using System.Text;
using EvveTia.Classes.Geral;
using EvveTia.Classes.AcessoDados;


namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// Flat product record filled by the static methods below. Which members get values depends on
    /// the method: only Listar sets stock, IPI and store fields, only Buscar sets cost and factory
    /// price, and none of them sets CodBarras.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class ProdutoGeral2
    {
        public long CodProduto { get; set; }
        public int CodFabricante { get; set; }
        public string DescricaoProduto { get; set; }
        public string CodNCM { get; set; }
        public string CodCEST { get; set; }
        public string CodBarra { get; set; }
        public string PisCofins { get; set; }
        public long CodPrincipioAtivo { get; set; }
        public int CodTipoProduto { get; set; }
        public string MedAntibiotico { get; set; }
        public string MedControlado { get; set; }
        public int CodLinha { get; set; }
        public string NumRegistroMS { get; set; }
        public string Status { get; set; }
        public int CodGrupo { get; set; }
        public string MedFP { get; set; }
        public string MedPBM { get; set; }
        public int Quantidade { get; set; }
        public int QuantLocFisica { get; set; }
        public string NomeFantasia { get; set; }
        public int PPromMultiplo { get; set; }
        /// <summary>
        /// The backing fields start at zero and are hidden from the debugger, so each value shows
        /// only once, through its property.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pPrecoFabrica = 0M;

        public decimal PrecoFabrica
        {
            get { return pPrecoFabrica; }
            set { pPrecoFabrica = value; }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pPrecoCusto = 0M;

        public decimal PrecoCusto
        {
            get { return pPrecoCusto; }
            set { pPrecoCusto = value; }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pPrecoVenda = 0M;

        public decimal PrecoVenda
        {
            get { return pPrecoVenda; }
            set { pPrecoVenda = value; }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pPrecoMaximo = 0M;

        public decimal PrecoMaximo
        {
            get { return pPrecoMaximo; }
            set { pPrecoMaximo = value; }

        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pAliquotaIcms = 0;

        public decimal AliquotaIcms
        {
            get { return pAliquotaIcms; }
            set { pAliquotaIcms = value; }
        }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private decimal pPercRedBaseIcms = 0;

        public decimal PercRedBaseIcms
        {
            get { return pPercRedBaseIcms; }
            set { pPercRedBaseIcms = value; }
        }
        public decimal AliquotaIPI { get; set; }
        public int CodComissao { get; set; }
        public string Classe { get; set; }
        /// <summary>
        /// Listar leaves Demanda null when the store column is NULL.
        /// </summary>
        public decimal? Demanda { get; set; }
        public string CodSecao { get; set; }
        /// <summary>
        /// Nullable by type, but Listar stores 0 for a NULL column, so lists from Listar never hold
        /// null here.
        /// </summary>
        public int? CodPrecificacao { get; set; }
        public DateTime DataUltEntrada { get; set; }
        public DateTime DataUltSaida { get; set; }
        public string EmbVendaTipo { get; set; }
        /// <summary>
        /// Listar replaces a NULL tax type with "F". That happens when the left join finds no
        /// ProdTributacao row.
        /// </summary>
        public string Tributacao { get; set; } = string.Empty;
        public string CstIcms { get; set; } = string.Empty;
        public string CFOP { get; set; }
        public string NomeFabricante { get; set; }
        public decimal PercImposto { get; set; }
        public string UniComer { get; set; }
        /// <summary>
        /// Effective selling price. The SQL picks PrecoPromocao while it is above zero and still
        /// valid, otherwise PrecoVenda.
        /// </summary>
        public decimal Preco { get; set; }
        /// <summary>
        /// Listar copies Preco here. No discount is applied at load time.
        /// </summary>
        public decimal PrecoLiquido { get; set; }
        public decimal Desconto { get; set; }
        public decimal PrecoTotal { get; set; }
        /// <summary>
        /// In Listar, a price table of zero falls back to Preco. Example: PrecoVenda2 = 0 and Preco
        /// = 12.50 gives PrecoTabela2 = 12.50.
        /// </summary>
        public decimal PrecoTabela2 { get; set; }
        public decimal PrecoTabela3 { get; set; }
        public decimal PrecoTabela4 { get; set; }
        public int Sequencia { get; set; }
        public long NumPrevenda { get; set; }
        public int TipoPreco { get; set; }
        public decimal PrecoCad { get; set; }
        public string ListNegPos { get; set; }
        public string CstIPI { get; set; } = string.Empty;
        /// <summary>
        /// Set by Listar only, from the lot dictionary or from the joined ProdEstoque quantity.
        /// </summary>
        public int Estoque { get; set; } = 0;

        public string CstPisCofins { get; set; }
        public long CodVendedor { get; set; }

        /// <summary>
        /// Starts as an empty list, so callers can add to it without a null check.
        /// </summary>
        public List<ProdCodBarra> CodBarras { get; set; } = new List<ProdCodBarra>();


        /// <summary>
        /// Returns every product with status 'A' for the company. Each row is read by column
        /// position, so the SELECT order must match the mapping below.
        /// </summary>
        public static List<ProdutoGeral2> Listar(int codigoEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            // When lot control is on, stock for the company is loaded into this dictionary before
            // the query runs. It is applied to each product after the reader loop.
            Dictionary<long, ProdEstoque> lstEst = new Dictionary<long, ProdEstoque>();
            if (Geral.Geral.ContEstoqLote)
            {
                lstEst = ProdEstoque.BuscarDic(codigoEmpresa);
            }
            // Column positions matter. The literal 0 columns at positions 11, 17 and 18 keep the
            // later positions fixed, and position 17 is read into CodPrincipioAtivo, so that value
            // is always 0.
            sql.Append("Select PP.CodProduto,PP.DescricaoProduto, ");
            sql.Append("PP.CodFabricante,PP.CodGrupo, ");
            sql.Append("PP.CodLinha,PP.CodTipoProduto,PL.CodComissao, ");
            sql.Append("PL.Classe,PL.CodSecao, ");
            sql.Append("PL.CodPrecificacao,PL.Demanda,0,PF.NomeFantasia, ");
            sql.Append("PRe.PrecoFabrica,PRe.PrecoCusto,PRe.PrecoVenda,PRe.PrecoMaximo,0,0, ");
            sql.Append("PP.CodBarra,Tributacao, ");
            // ICMS rule: a product with Tributacao 'T' and a rate above 0 gets that rate, CST '00'
            // and CFOP '5102'. Any other case gets 0, '60' and '5405'. Example: 'T' with 18 gives
            // 18/'00'/'5102'. 'T' with 0, or no tax row at all, gives 0/'60'/'5405'.
            sql.Append("Case ");
            sql.Append("  When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then PT.AliquotaIcms ");
            sql.Append("  Else 0 ");
            sql.Append("End AliquotaIcms, ");
            sql.Append("Case ");
            sql.Append("  When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then '00' ");
            sql.Append("  Else '60' ");
            sql.Append("End CstIcms, ");
            sql.Append("PercRedBaseIcms, ");
            // Promotion rule: a promotion price above 0 wins while its end date is today or later.
            // A NULL date, or one on or before 01/01/2000, is replaced by tomorrow, so such a
            // promotion never expires. Example: PrecoPromocao 9.90 with a NULL date gives Preco
            // 9.90.
            sql.Append("CstIPI,AliquotaIPI,PP.MedControlado,(CASE WHEN COALESCE(PRe.PrecoPromocao,0)>0 AND CAST(CASE WHEN COALESCE(PRe.datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE PRe.DataValPromocao END as Date) >=cast(getdate() as date)  THEN PRe.PrecoPromocao ELSE PRe.PrecoVenda END) as Preco,PRe.PrecoVenda2,PRe.PrecoVenda3,PP.CODNCM,PP.PisCofins, ");
            sql.Append("Case ");
            sql.Append("  When PT.Tributacao = 'T' And PT.AliquotaIcms > 0 then '5102' ");
            sql.Append("  Else '5405' ");
            // PercImposto falls back to 32.06 when the NCM has no row. Without lot control, an
            // extra Estoque column lands at position 38. CstPis is read by name, so its position
            // can shift safely.
            sql.Append("End CFOP,coalesce(NCM.PercImposto,32.06),PP.EmbVendaTipo,PRe.PrecoVenda4,COALESCE(PP.CodCEST,''),COALESCE(PP.ListNegPos,'')" + (Geral.Geral.ContEstoqLote ? ", PT.CstPis " : " , COALESCE(PESTO.Quantidade,0) as Estoque, PT.CstPis "));
            sql.Append("From Produto PP ");
            sql.Append("Inner Join ProdLoja PL ");
            sql.Append("ON PP.CodProduto = PL.CodProduto ");
            sql.Append("Inner Join ProdPreco PRe ");
            sql.Append("ON PL.CodProduto = PRe.CodProduto ");
            sql.Append("And PL.CodEmpresa = PRe.CodEmpresa ");
            if (Geral.Geral.ContEstoqLote)
            {

            }
            else
            {
                // Stock is joined only when lot control is off. The left join keeps products that
                // have no stock row, and the COALESCE above turns them into 0.
                sql.Append("left Join ProdEstoque as PESTO ");
                sql.Append("ON PL.CodProduto = PESTO.CodProduto ");
                sql.Append("And PL.CodEmpresa = PESTO.CodEmpresa ");
            }
            sql.Append("left Join ProdFabricante PF ");
            sql.Append("ON PP.CodFabricante = PF.CodFabricante ");
            sql.Append("LEFT JOIN ProdTributacao PT ");
            sql.Append("ON PT.CodEmpresa = PL.CodEmpresa ");
            sql.Append("AND PT.CodProduto = PP.CodProduto ");
            // The tax-burden table is read from another database, Caixa. It is left-joined so that
            // an unknown NCM does not drop the product.
            sql.Append("Left Join Caixa..NcmTributoIncidente NCM ");
            sql.Append("On PP.CodNCM = NCM.CodNCM ");
            // Filters to active products and the company passed as @1. Stores without a ProdLoja
            // and ProdPreco row for the product are excluded by the inner joins.
            sql.Append("Where PP.Status = 'A' and PL.CodEmpresa = @1 ");


            DbHelper objBanco = new DbHelper();

            IDbCommand objCommand =
                DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);

            DataBaseExtensoes.AddParametros(objCommand, "@1", codigoEmpresa);

            IDataReader objDataReader = objBanco.GetDataReader(objCommand, false);

            List<ProdutoGeral2> lista = new List<ProdutoGeral2>();
            while (objDataReader.Read())
            {
                // Integer codes pass through Convert.ToInt32, so a code outside the Int32 range
                // throws OverflowException, even though CodProduto is a long.
                ProdutoGeral2 pg = new ProdutoGeral2()
                {
                    CodProduto = Convert.ToInt32(objDataReader[0]),
                    DescricaoProduto = objDataReader.GetString(1),
                    CodFabricante = Convert.ToInt32(objDataReader[2]),
                    CodGrupo = Convert.ToInt32(objDataReader[3]),
                    CodLinha = Convert.ToInt32(objDataReader[4]),
                    CodTipoProduto = Convert.ToInt32(objDataReader[5]),
                    CodBarra = Convert.ToString(objDataReader.GetValue(19)),
                    CodNCM = Convert.ToString(objDataReader.GetValue(30)),
                    CodComissao = Convert.ToInt32(objDataReader[6]),
                    Classe = Convert.ToString(objDataReader.GetValue(7)),
                    CodSecao = Convert.ToString(objDataReader.GetValue(8)),
                    CodPrecificacao = (objDataReader[9] != System.DBNull.Value ? objDataReader.GetInt32(9) : 0),
                    Demanda = (objDataReader[10] != System.DBNull.Value ? Convert.ToDecimal(objDataReader[10]) : (decimal?)null),
                    PrecoFabrica = Convert.ToDecimal(objDataReader[13]),
                    PrecoCusto = Convert.ToDecimal(objDataReader[14]),
                    PrecoVenda = Convert.ToDecimal(objDataReader[15]),
                    PrecoMaximo = Convert.ToDecimal(objDataReader[16]),
                    NomeFantasia = Convert.ToString(objDataReader.GetValue(12)),
                    CodPrincipioAtivo = Convert.ToInt64(objDataReader[17]),
                    UniComer = Convert.ToString(objDataReader.GetValue(34)),
                    Tributacao = objDataReader[20] != System.DBNull.Value ? Convert.ToString(objDataReader.GetValue(20)) : "F",
                    AliquotaIcms = objDataReader[21] != System.DBNull.Value ? Convert.ToDecimal(objDataReader[21]) : 0,
                    CstIcms = objDataReader[22] != System.DBNull.Value ? Convert.ToString(objDataReader.GetValue(22)) : "60",
                    PercRedBaseIcms = objDataReader[23] != System.DBNull.Value ? Convert.ToDecimal(objDataReader[23]) : 0,
                    CstIPI = objDataReader[24] != System.DBNull.Value ? Convert.ToString(objDataReader.GetValue(24)) : "52",
                    AliquotaIPI = objDataReader[25] != System.DBNull.Value ? Convert.ToDecimal(objDataReader[25]) : 0,
                    MedControlado = Convert.ToString(objDataReader[26]),
                    PisCofins = Convert.ToString(objDataReader.GetValue(31)),
                    CFOP = Convert.ToString(objDataReader.GetValue(32)),
                    PercImposto = Convert.ToDecimal(objDataReader.GetValue(33)),
                    Preco = Convert.ToDecimal(objDataReader.GetDecimal(27)),
                    CstPisCofins = objDataReader["CstPis"].ToString() ?? "",


                };
                // The net price starts equal to the effective price.
                pg.PrecoLiquido = pg.Preco;
                pg.PrecoTabela2 = Convert.ToDecimal(objDataReader.GetDecimal(28));
                pg.PrecoTabela3 = Convert.ToDecimal(objDataReader.GetDecimal(29));
                pg.PrecoTabela4 = Convert.ToDecimal(objDataReader.GetDecimal(35));
                // These columns are wrapped in COALESCE(...,''), so GetString never meets DBNull
                // here.
                pg.CodCEST = objDataReader.GetString(36);
                pg.ListNegPos = objDataReader.GetString(37);
                // Position 38 exists only when the stock join was added. Reading it must stay
                // under the same ContEstoqLote condition.
                if (!Geral.Geral.ContEstoqLote) pg.Estoque = Convert.ToInt32(objDataReader.GetValue(38));
                // A missing NCM is replaced by the fixed code 30049019.
                if (string.IsNullOrEmpty(pg.CodNCM)) pg.CodNCM = "30049019";
                if (pg.PrecoTabela2 == 0) pg.PrecoTabela2 = pg.Preco;
                if (pg.PrecoTabela3 == 0) pg.PrecoTabela3 = pg.Preco;
                if (pg.PrecoTabela4 == 0) pg.PrecoTabela4 = pg.Preco;
                lista.Add(pg);

            }
            // Looking up a product absent from the lot dictionary throws KeyNotFoundException, so
            // every listed product needs an entry there.
            if (Geral.Geral.ContEstoqLote) lista.ForEach(i => i.Estoque = lstEst[i.CodProduto].Quantidade);
            GC.Collect();
            return lista;
        }



        /// <summary>
        /// Finds one product of the company whose code equals codProduto or whose barcode equals
        /// its text. When nothing matches, it returns a new empty instance with CodProduto 0
        /// instead of null.
        /// </summary>
        public static ProdutoGeral2 Buscar(long codProduto, int codEmpresa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CP.CodProduto,CP.CodFabricante,CP.DescricaoProduto,");
            sql.Append("CP.CodNCM,CP.CodBarra,CP.PisCofins, ");
            sql.Append("PP.PrecoVenda,PF.NomeFantasia NomeFabricante, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then CT.AliquotaIcms ");
            sql.Append("  Else 0 ");
            sql.Append("End AliquotaIcms, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then '00' ");
            sql.Append("  Else '60' ");
            sql.Append("End CstIcms, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then '5102' ");
            sql.Append("  Else '5405' ");
            sql.Append("End CFOP,CP.MedControlado,PP.PrecoMaximo, ");
            sql.Append("CT.Tributacao,coalesce(NCM.PercImposto,32.06),CP.EmbVendaTipo,(CASE WHEN COALESCE(PP.PrecoPromocao,0)>0 AND CAST(CASE WHEN COALESCE(PP.datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE PP.DataValPromocao END as Date) >=cast(getdate() as date)  THEN PP.PrecoPromocao ELSE PP.PrecoVenda END) as Preco,PP.PrecoVenda2,PP.PrecoVenda3,PP.PrecoVenda4,COALESCE(CP.CodCEST,''),COALESCE(CP.ListNegPos,''),PP.PrecoCusto,PP.PrecoFabrica ");
            sql.Append("From Produto CP ");
            sql.Append("Inner Join ProdPreco PP ");
            sql.Append("On PP.CodProduto = CP.CodProduto ");
            // All joins are inner, so a product lacking a price, tax or manufacturer row for the
            // company is not found.
            sql.Append("And PP.CodEmpresa = @CodEmpresa ");
            sql.Append("Inner Join ProdTributacao CT ");
            sql.Append("ON CP.CodProduto = CT.CodProduto ");
            sql.Append("And CT.CodEmpresa = @CodEmpresa ");
            sql.Append("Inner Join ProdFabricante PF ");
            sql.Append("On CP.CodFabricante = PF.CodFabricante ");
            sql.Append("Left Join Caixa..NcmTributoIncidente NCM ");
            sql.Append("On CP.CodNCM = NCM.CodNCM ");
            sql.Append("Where CP.CodProduto = @CodProduto ");
            // The same number is tried as a barcode, so a scanned barcode also finds the product.
            sql.Append("or CP.CodBarra = @CodBarra ");


            IDbCommand cm = DAL.ObjectCommand();
            cm.CommandText = sql.ToString();
            cm.Parameters.Add(DAL.ObjectParameter("@CodProduto", codProduto));
            // The barcode is compared as the decimal text of the long. Example: a barcode stored
            // as "0789" is never matched, because 789 becomes "789".
            cm.Parameters.Add(DAL.ObjectParameter("@CodBarra", codProduto.ToString()));
            cm.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));

            ProdutoGeral2 prodGeral = new ProdutoGeral2();

            // The reader is disposed by the using block even if mapping throws. A null reader
            // leaves the empty instance in place.
            using (IDataReader dr = DAL.GetDataReader(cm))
            {
                if (dr != null)
                {
                    // Each row replaces the previous one. If the code matches one product and the
                    // barcode another, the last row read is returned.
                    while (dr.Read())
                    {
                        // GetString and GetDecimal need non-NULL values. A NULL in a column not
                        // wrapped in COALESCE, such as NomeFantasia or CodNCM, makes the call
                        // throw.
                        prodGeral = new ProdutoGeral2
                        {
                            CodProduto = dr.GetInt32(0),
                            CodFabricante =  dr.GetInt32(1),
                            DescricaoProduto =  dr.GetString(2),
                            CodNCM =  dr.GetString(3),
                            CodBarra =  dr.GetString(4),
                            PisCofins = dr.GetString(5),
                            PrecoVenda = Convert.ToDecimal(dr.GetDecimal(6)),
                            NomeFabricante = dr.GetString(7),
                            AliquotaIcms =  Convert.ToDecimal(dr.GetDecimal(8)),
                            CstIcms =  dr.GetString((9)),
                            CFOP =  dr.GetString((10)),
                            MedControlado =  dr.GetString(11),
                            PrecoMaximo = Convert.ToDecimal(dr.GetValue(12)),
                            Tributacao = dr.GetString(13),
                            PercImposto = dr.GetDecimal(14),
                            UniComer = dr.GetString(15),
                            Preco = Convert.ToDecimal(dr.GetDecimal(16)),
                            PrecoTabela2 = Convert.ToDecimal(dr.GetDecimal(17)),
                            PrecoTabela3 = Convert.ToDecimal(dr.GetDecimal(18)),
                            PrecoTabela4 = Convert.ToDecimal(dr.GetDecimal(19)),
                            CodCEST = dr.GetString(20),
                            ListNegPos =  dr.GetString(21),
                            PrecoCusto = Convert.ToDecimal(dr.GetDecimal(22)),
                            PrecoFabrica = Convert.ToDecimal(dr.GetDecimal(23))
                        };
                    }
                }
            }
            return prodGeral;
        }

        /// <summary>
        /// Lists every product that has a price and a tax row for the company, ordered by
        /// description. It fills only identity, selling price, tax and NCM fields, leaving Preco,
        /// stock and the price tables at their defaults.
        /// </summary>
        public static List<ProdutoGeral2> ConsultaProdutos(int codEmpresa)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select CP.CodProduto,CP.CodFabricante,CP.DescricaoProduto,");
            sql.Append("CP.CodNCM,CP.CodBarra,CP.PisCofins, ");
            sql.Append("PP.PrecoVenda,PF.NomeFantasia NomeFabricante, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then CT.AliquotaIcms ");
            // Same ICMS, CST and CFOP rule as in Listar and Buscar, so an untaxed product reads
            // 0.00, '60' and '5405'.
            sql.Append("  Else 0.00 ");
            sql.Append("End AliquotaIcms, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then '00' ");
            sql.Append("  Else '60' ");
            sql.Append("End CstIcms, ");
            sql.Append("Case ");
            sql.Append("  When CT.Tributacao = 'T' And CT.AliquotaIcms > 0 then '5102' ");
            sql.Append("  Else '5405' ");
            sql.Append("End CFOP,CT.Tributacao,coalesce(NCM.PercImposto,32.06),CP.EmbVendaTipo,COALESCE(CP.CodCEST,''),COALESCE(CP.ListNegPos,'') ");
            sql.Append("From Produto CP ");
            sql.Append("Inner Join ProdPreco PP ");
            sql.Append("On PP.CodProduto = CP.CodProduto ");
            sql.Append("And PP.CodEmpresa = @CodEmpresa ");
            sql.Append("Inner Join ProdTributacao CT ");
            sql.Append("ON CP.CodProduto = CT.CodProduto ");
            sql.Append("And CT.CodEmpresa = @CodEmpresa ");
            sql.Append("Inner Join ProdFabricante PF ");
            sql.Append("On CP.CodFabricante = PF.CodFabricante ");
            sql.Append("Left Join Caixa..NcmTributoIncidente NCM ");
            sql.Append("On CP.CodNCM = NCM.CodNCM ");
            sql.Append("Where PP.CodEmpresa  = @CodEmpresa ");
            // Sorting is done by the database, so the returned list keeps description order.
            sql.Append("Order by CP.DescricaoProduto ");


            IDbCommand cTributacao = DAL.ObjectCommand();
            cTributacao.CommandText = sql.ToString();
            cTributacao.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));


            List<ProdutoGeral2> lista = new List<ProdutoGeral2>();

            using (IDataReader dr = DAL.GetDataReader(cTributacao))
            {
                if (dr != null)
                {
                    while (dr.Read())
                    {
                        // Positions 0 to 15 follow the SELECT above. CFOP is at 10 and Tributacao
                        // at 11, which differs from Buscar's layout.
                        lista.Add(new ProdutoGeral2
                        {
                            CodProduto = dr.GetInt32(0),
                            CodFabricante = dr.GetInt32(1),
                            DescricaoProduto = dr.GetString(2),
                            CodNCM = dr.GetString(3),
                            CodBarra = dr.GetString(4),
                            PisCofins = dr.GetString(5),
                            PrecoVenda = Convert.ToDecimal(dr.GetDecimal(6)),
                            NomeFabricante = dr.GetString(7),
                            AliquotaIcms = Convert.ToDecimal(dr.GetDecimal(8)),
                            CstIcms = dr.GetString((9)),
                            CFOP = dr.GetString((10)),
                            Tributacao = dr.GetString(11),
                            PercImposto = dr.GetDecimal(12),
                            UniComer = dr.GetString(13),
                            CodCEST = dr.GetString(14),
                            ListNegPos = dr.GetString(15)
                        });
                    }
                }
            }

            return lista;
        }
    }

    /// <summary>
    /// Stock row shape. The key attributes mark CodEmpresa and CodProduto together as the primary
    /// key, and Lote is not part of it.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class TMPProdEstoque
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }

        public string Lote { get; set; }

        public int Quantidade { get; set; }

        public int QuantLocFisica { get; set; }
    }

    
    /// <summary>
    /// Store-level product row keyed by company and product. Demanda is a nullable float here,
    /// unlike the decimal used in ProdutoGeral2.
    /// </summary>
    public class TMPProdLoja
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }

        public int CodComissao { get; set; }

        public string Classe { get; set; }

        public float? Demanda { get; set; }

        public string CodSecao { get; set; }

        public int? CodPrecificacao { get; set; }

        public string Status { get; set; }

        public DateTime DataUltEntrada { get; set; }

        public DateTime DataUltSaida { get; set; }
        /// <summary>
        /// Produto and Texto carry the NAO_MAPEADA flag, unlike the other properties.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public Produto Produto { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Texto { get; set; }

        /// <summary>
        /// Sets non-null defaults. Status "A" is the value Listar filters on, and both dates take
        /// the local time at construction.
        /// </summary>
        public TMPProdLoja()
        {
            CodEmpresa = 0;
            CodProduto = 0;
            CodComissao = 0;
            Classe = string.Empty;
            Demanda = 0;
            CodSecao = string.Empty;
            CodPrecificacao = 0;
            Status = "A";
            DataUltEntrada = DateTime.Now;
            DataUltSaida = DateTime.Now;
            Texto = string.Empty;
        }
    }

    /// <summary>
    /// Price row keyed by company and product. Prices are float, so values such as 9.90 are
    /// approximate, unlike the decimal prices in ProdutoGeral2. It has no PrecoVenda4 or promotion
    /// date.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class TMPProdPreco
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }

        public float PrecoFabrica { get; set; }

        public float PrecoCusto { get; set; }

        public float PrecoVenda { get; set; }

        public float PrecoMaximo { get; set; }

        public float PrecoVenda2 { get; set; }

        public float PrecoVenda3 { get; set; }

        public float PrecoPromocao { get; set; }

        /// <summary>
        /// PercDesconto and DescricaoProduto carry the NAO_MAPEADA flag, unlike the price columns.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float PercDesconto { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

    }
}
