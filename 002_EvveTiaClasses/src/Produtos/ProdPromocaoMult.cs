/*
 * Loads multi-unit promotion tiers and turns them into a price for a given quantity. Carregar
 * reads the tiers that are active today for one company from two tables. It then replaces the
 * shared static ListaGeral, which is keyed by product code. RetornaPrecoPromoMult reads that
 * dictionary, sorts one product's tiers by multiple and passes them to the recursive
 * RetoraPrecoProm, which prices the quantity group by group. Buscar and BuscarProdutoPromocao
 * query the tables directly and do not touch the dictionary. Carregar has to run before
 * RetornaPrecoPromoMult, or no tier is found and the product's own price record is used instead.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    public class ProdPromocaoMult
    {
        //produtos que possuem promoção multipla ficam cadastrados na tabela DETNEW..ProdPromocaoMult 
        public static Dictionary<long, List<ProdPromocaoMult>> ListaGeral = new Dictionary<long, List<ProdPromocaoMult>>();
        private int codEmpresa;
        private long codProduto;
        private float precoPromocao;
        private DateTime? dataValPromocao;
        /// <summary>
        /// Number of units covered by one PrecoPromocao, because RetoraPrecoProm charges
        /// PrecoPromocao once per full group of this many units.
        /// </summary>
        private int ppromMultiplo;
        private DateTime? dataInicioPromocao;

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get => codEmpresa; set => codEmpresa = value; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get => codProduto; set => codProduto = value; }
        public float PrecoPromocao { get => precoPromocao; set => precoPromocao = value; }
        public DateTime? DataValPromocao { get => dataValPromocao; set => dataValPromocao = value; }
        public int PPromMultiplo { get => ppromMultiplo; set => ppromMultiplo = value; }
        public DateTime? DataInicioPromocao { get => dataInicioPromocao; set => dataInicioPromocao = value; }
        /// <summary>
        /// Not mapped to a column; a multiple of 3 and a price of 10 give "3 por " followed by 10
        /// formatted as currency in the current culture.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoPromocao => string.Format("{0} por {1:C2}", this.PPromMultiplo, this.PrecoPromocao);


        /// <summary>
        /// Both dates start at 1900-01-01, which the queries' CASE expressions (any date on or
        /// before 2000-01-01) treat as having no limit.
        /// </summary>
        public ProdPromocaoMult()
        {
            this.DataValPromocao = new DateTime(1900, 1, 1);
            this.DataInicioPromocao = new DateTime(1900, 1, 1);
        }

        /// <summary>
        /// Replaces ListaGeral with every tier active today for the given company, grouped by
        /// product code.
        /// </summary>
        public static void Carregar(int CodEmpresa)
        {
            Dictionary<long, List<ProdPromocaoMult>> vResultado = new Dictionary<long, List<ProdPromocaoMult>>();
            List<ProdPromocaoMult> vPromocaoMult = new List<ProdPromocaoMult>();
            List<long> vCodigo = new List<long>();

            StringBuilder sql = new StringBuilder("SELECT CodEmpresa,CodProduto,PrecoPromocao,DataValPromocao,PPromMultiplo, DataInicioPromocao FROM DETNEW..ProdPromocaoMult ");
            // A validity date that is null or on or before 2000-01-01 becomes tomorrow, so it
            // always passes; such a start date becomes today. A row is kept when today lies
            // between its start and its validity date.
            sql.Append("WHere CodEmpresa = " + CodEmpresa + " and CAST(CASE WHEN COALESCE(datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE DataValPromocao END as Date) >= cast(getdate() as date) and CAST(CASE WHEN COALESCE(DataInicioPromocao,'01/01/1900')<='01/01/2000' THEN cast(GETDATE() as date) ELSE DataInicioPromocao END as Date) <= cast(getdate() as date) ");
            // UNION ALL keeps duplicates, so a product can get the same tier from both tables.
            sql.Append("UNION ALL ");
            sql.Append(" SELECT CodEmpresa,CodProduto,PrecoPromocao,DataValPromocao,");
            // The single promotion stored in ProdPreco is added as one more tier, and a null or 0
            // multiple becomes 1, so it acts as a one-unit tier.
            sql.Append("CASE WHEN COALESCE(PPromMultiplo,0) = 0 THEN 1 ELSE PPromMultiplo END as PPM, DataInicioPromocao from DETNEW..ProdPreco ");
            sql.Append("where CodEmpresa = " + CodEmpresa + " and PrecoPromocao >0 ");
            sql.Append("and CAST(CASE WHEN COALESCE(datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE DataValPromocao END as Date) >= cast(getdate() as date) ");
            sql.Append("and CAST(CASE WHEN COALESCE(DataInicioPromocao,'01/01/1900')<='01/01/2000' THEN cast(GETDATE() as date) ELSE DataInicioPromocao END as Date) <= cast(getdate() as date) ");

            using (IDataReader DtRd = DAL.GetDataReader(CommandSql.Select(sql.ToString())))
            while (DtRd.Read())
            {
                vPromocaoMult.Add(new ProdPromocaoMult()
                {
                    CodEmpresa = Convert.ToInt32(DtRd[0]),
                    CodProduto = Convert.ToInt64(DtRd[1]),
                    PrecoPromocao = Convert.ToSingle(DtRd[2]),
                    DataValPromocao = (DtRd[3] is DBNull) ? new DateTime(DateTime.Now.AddDays(1).Date.Year, DateTime.Now.AddDays(1).Date.Month, DateTime.Now.AddDays(1).Date.Day) : Convert.ToDateTime(DtRd[3]),
                    PPromMultiplo = Convert.ToInt32(DtRd[4]),
                    DataInicioPromocao = (DtRd["DataInicioPromocao"] is DBNull) ? DateTime.Now.Date : Convert.ToDateTime(DtRd["DataInicioPromocao"]),
                });
                // vCodigo keeps the distinct product codes in the order they were first read.
                if (!vCodigo.Contains(Convert.ToInt64(DtRd[1])))
                {
                    vCodigo.Add(Convert.ToInt64(DtRd[1]));
                }
            }
            foreach (long Codigo in vCodigo)
            {
                // Each code maps to all of its rows in query order, unsorted;
                // RetornaPrecoPromoMult sorts them.
                vResultado.Add(Codigo, vPromocaoMult.Where(i => i.CodProduto == Codigo).ToList());
            }
            // The whole dictionary is swapped at once, so tiers of a previously loaded company are
            // dropped.
            ListaGeral = vResultado;


        }

        /// <summary>
        /// Has no company or date filter, and DataInicioPromocao is not selected. PPromMultiplo
        /// from ProdPreco comes back as stored, without the 0-to-1 mapping. UNION removes identical
        /// rows.
        /// </summary>
        public static List<ProdPromocaoMult> Buscar(long CodProduto)
        {
            StringBuilder sql = new StringBuilder("SELECT CodEmpresa,CodProduto,PrecoPromocao,DataValPromocao,PPromMultiplo FROM DETNEW..ProdPromocaoMult WHere  CodProduto =" + CodProduto.ToString() + "  ");
            sql.Append(" UNION  ");
            sql.Append(" SELECT CodEmpresa,CodProduto,PrecoPromocao,DataValPromocao,PPromMultiplo FROM DETNEW..ProdPreco WHere  CodProduto =" + CodProduto.ToString() + " and PrecoPromocao >0 ");

            return Gerenciador.ListT<ProdPromocaoMult>(sql);
        }

        /// <summary>
        /// Uses the same active-date filter as Carregar, for one product of one company. A null or
        /// 1900-01-01 validity date is returned as today, and a null or 0 multiple as 1. Format
        /// arguments {0} and {2} are the product, {1} and {3} the company.
        /// </summary>
        public static List<ProdPromocaoMult> BuscarProdutoPromocao(long CodEmpresa, long CodProduto)
        {
            StringBuilder sql = new StringBuilder(string.Format(@"
SELECT CodEmpresa,
	   CodProduto,
	   PrecoPromocao,
	   (CASE WHEN DataValPromocao is null or cast(DataValPromocao as date) = '01/01/1900' then cast(getdate() as date) ELSE DataValPromocao END)  as DataValPromocao,
	   (CASE WHEN PPromMultiplo is null or PPromMultiplo = 0 THEN 1 ELSE PPromMultiplo END) as  PPromMultiplo

FROM DETNEW..ProdPromocaoMult 

WHere  CodProduto = {0} and ProdPromocaoMult.CodEmpresa = {1}   
and CAST(CASE WHEN COALESCE(datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE DataValPromocao END as Date) >= cast(getdate() as date) 
and CAST(CASE WHEN COALESCE(DataInicioPromocao,'01/01/1900')<='01/01/2000' THEN cast(GETDATE() as date) ELSE DataInicioPromocao END as Date) <= cast(getdate() as date)

UNION  

SELECT CodEmpresa,
	   CodProduto,
	   PrecoPromocao,
	   (CASE WHEN DataValPromocao is null or cast(DataValPromocao as date) = '01/01/1900' then cast(getdate() as date) ELSE DataValPromocao END)  as DataValPromocao,
	   (CASE WHEN PPromMultiplo is null or PPromMultiplo = 0 THEN 1 ELSE PPromMultiplo END) as  PPromMultiplo
	    
FROM DETNEW..ProdPreco 

WHere  CodProduto = {2} and PrecoPromocao >0 and CodEmpresa = {3}

and CAST(CASE WHEN COALESCE(datavalpromocao,'01/01/1900')<='01/01/2000' THEN DATEADD(day,1,getdate()) ELSE DataValPromocao END as Date) >= cast(getdate() as date)
 and CAST(CASE WHEN COALESCE(DataInicioPromocao,'01/01/1900')<='01/01/2000' THEN cast(GETDATE() as date) ELSE DataInicioPromocao END as Date) <= cast(getdate() as date)

 ", CodProduto, CodEmpresa, CodProduto, CodEmpresa));


            return Gerenciador.ListT<ProdPromocaoMult>(sql);
        }

        /// <summary>
        /// Returns the total price of Quant units and expects lst sorted by ascending multiple. An
        /// exact tier is used first. Otherwise the last tier below Quant is taken, which is the
        /// largest one after sorting. With no tier below, one unit is priced at the single
        /// promotion, or at the regular price when the product's own multiple is above 1. The
        /// remaining units are priced recursively. Example with tiers 2 and 3 and Quant 5: there is
        /// no exact match, tier 3 is taken, so 1 times the tier-3 price covers 3 units, and the 2
        /// units left recurse.
        /// </summary>
        public static decimal RetoraPrecoProm(ProdutoGeral Prd, int Quant, List<ProdPromocaoMult> lst)
        {
            int vPPromMultiplo = 0;
            decimal ValorProd = 0;
            decimal VlPedido = 0;
            int indLst = -1;
            int Res = 0;
            if (lst.Count > 0)
            {
                indLst = lst.FindIndex(i => i.PPromMultiplo == Quant);
                if (indLst < 0)
                {
                    indLst = lst.FindLastIndex(i => i.PPromMultiplo < Quant);
                    if (indLst >= 0)
                    {
                        vPPromMultiplo = lst[indLst].PPromMultiplo;
                        ValorProd = lst[indLst].PrecoPromocao.ToDecimal();
                    }
                    else
                    {
                        // The product's own promotion counts as a one-unit price only when its
                        // multiple is 1 or less.
                        if (Prd.BProdPreco.PrecoPromocao > 0)
                        {
                            if (Prd.BProdPreco.PPromMultiplo <= 1)
                            {
                                vPPromMultiplo = 1;
                                ValorProd = Prd.BProdPreco.PrecoPromocao.ToDecimal();
                            }
                            else
                            {
                                vPPromMultiplo = 1;
                                ValorProd = Prd.BProdPreco.PrecoVenda.ToDecimal();
                            }
                        }
                        else
                        {
                            vPPromMultiplo = 1;
                            ValorProd = Prd.BProdPreco.PrecoVenda.ToDecimal();
                        }
                    }
                }
                else
                {
                    vPPromMultiplo = lst[indLst].PPromMultiplo;
                    ValorProd = lst[indLst].PrecoPromocao.ToDecimal();
                }
            }
            else
            {
                if (Prd.BProdPreco.PrecoPromocao > 0)
                {
                    if (Prd.BProdPreco.PPromMultiplo <= 1)
                    {
                        vPPromMultiplo = 1;
                        ValorProd = Prd.BProdPreco.PrecoPromocao.ToDecimal();
                    }
                    else
                    {
                        vPPromMultiplo = 1;
                        ValorProd = Prd.BProdPreco.PrecoVenda.ToDecimal();
                    }
                }
                else
                {
                    vPPromMultiplo = 1;
                    ValorProd = Prd.BProdPreco.PrecoVenda.ToDecimal();
                }
            }

            // A tier stored with multiple 0 can still be picked by FindLastIndex, since 0 is below
            // any positive Quant. Setting it to 1 prevents a division by zero and prices each unit
            // at that tier.
            if (vPPromMultiplo == 0)
                vPPromMultiplo = 1;

            // Quant 5 with multiple 3 gives 1.666…, floor 1, so 3 units are covered and Res is 2.
            // Res stays below both Quant and the multiple, so the recursion ends.
            decimal Resultado = Convert.ToDecimal(Quant) / vPPromMultiplo;
            int inteiro = Convert.ToInt32(Math.Floor(Resultado));
            int Valorint = inteiro * vPPromMultiplo;
            // Rounds to two decimals through a string, so ToString("F") and Convert.ToDecimal both
            // rely on the current culture.
            VlPedido = Convert.ToDecimal((inteiro * ValorProd).ToString("F"));
            Res = Quant - Valorint;
            if (Res > 0)
            {
                // Continuing the example, with tiers 2 and 3, Res 2 matches tier 2 exactly. The
                // total is price(3) plus price(2).
                VlPedido = VlPedido + RetoraPrecoProm(Prd, Res, lst);
            }
            return VlPedido.ToString("F").ToDecimal();

        }

        /// <summary>
        /// Returns the average unit price for Qtd units from the cached tiers.
        /// </summary>
        public static decimal RetornaPrecoPromoMult(ProdutoGeral Prd, int Qtd)
        {
            int pQt = Qtd;

            List<ProdPromocaoMult> lstpromo = new List<ProdPromocaoMult>();


            // A product missing from ListaGeral keeps an empty list, so RetoraPrecoProm falls back
            // to the product's price record.
            if (ListaGeral.ContainsKey(Prd.BProduto.CodProduto))
                lstpromo = ListaGeral[Prd.BProduto.CodProduto].OrderBy(b => b.PPromMultiplo).ToList();

            // A quantity of 0 is priced as 1, which also keeps the division below from hitting
            // zero.
            if (pQt == 0)
                pQt = 1;
            decimal VlPedido = RetoraPrecoProm(Prd, pQt, lstpromo);

            // A total of 25.00 for 5 units gives 5.00. Rounding to two decimals means the unit
            // price times Qtd can differ from the total by cents.
            return Convert.ToDecimal((VlPedido / pQt).ToString("F"));
        }
    }
}
