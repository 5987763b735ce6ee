/*
 * Reads and writes a history of product field changes, one row per change with its old and new
 * value, entry number, company, date and time. The Buscar overloads, BuscarComplenta and
 * BuscarPorProduto read the history table, some joining product, pricing and zone data and
 * filtering by date, company or product, and hand the command to Gerenciador.ListT to build the
 * objects. RetornaClasse builds a record with status "F", and RetornaValAnt fans each record out
 * into one copy per company that has a price for the product, filling the old value from the
 * current price. Gravar and GravarListaAlteracoes insert records, and DeleteAltPrecosAberto
 * removes a whole entry for a company.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// NumLanc, CodEmpresa, CodProduto and DataAlt form the key; properties marked NAO_MAPEADA are
    /// filled only by the selects that alias a matching column, such as DescricaoProduto, NumNF or
    /// Zona.
    /// </summary>
    [DataBase(NOME = "Historico..")]
    public class AlteracoesProd
    {
        public AlteracoesProd()
        {
            this.NumLanc = 0;
            this.CodEmpresa = 0;
            this.CodProduto = 0;
            // Today is formatted as dd/MM/yyyy and converted back with the ToDateTime extension,
            // so DataAlt is built from a string holding no time of day; the time is kept apart in
            // HoraAlt as HH:mm:ss text.
            this.DataAlt = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            this.HoraAlt = System.DateTime.Now.ToString("HH:mm:ss");
            this.UsuarioAlt = string.Empty;
            this.DescCampo = string.Empty;
            this.ValorAntigo = string.Empty;
            this.ValorNovo = string.Empty;
            // New records default to status "A", which is the only status the parameterless Buscar
            // returns; RetornaClasse sets "F" instead.
            this.Status = "A";

        }
        [Coluna(NAO_MAPEADA = true)]
        public string CodBarra { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        /// <summary>
        /// Filled in the selects with COALESCE, so rows with no zone come back as -1; RetornaClasse
        /// also defaults to -1.
        /// </summary>
        public int CodZona { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public System.DateTime DataAlt { get; set; }
        public string DescCampo { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }
        public string HoraAlt { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string NomePrecificacao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Zona { get; set; }
        /// <summary>
        /// Esta coluna será preenchida ao buscar os dados
        /// O Mapeamento é feito nos selects
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NumNF { get; set; }
        public string Status { get; set; }

        public string UsuarioAlt { get; set; }

        public string ValorAntigo { get; set; }

        public string ValorNovo { get; set; }

        /// <summary>
        /// Returns every company's "A" records, with product description and NumNF. Both joins are
        /// inner, so a record whose NumLanc has no row in the NfEntradaCab table, or whose product
        /// is missing, is left out; a NumLanc with several NfEntradaCab rows yields one result per
        /// row.
        /// </summary>
        public static System.Collections.Generic.List<AlteracoesProd> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select AP.NumLanc,AP.CodEmpresa,AP.CodProduto, ");
            sql.Append("AP.DataAlt, AP.HoraAlt, AP.UsuarioAlt,  ");
            sql.Append("AP.DescCampo,AP.ValorAntigo,AP.ValorNovo,AP.Status, ");
            sql.Append("PR.DescricaoProduto,NC.NumNF,COALESCE(AP.CodZona,-1) as CodZona ");
            sql.Append("From Historico..AlteracoesProd AP ");
            sql.Append("Inner Join SoldarenNEW..Produto PR ");
            sql.Append("On AP.CodProduto = PR.CodProduto ");
            sql.Append("Inner Join SoldarenNEW..NfEntradaCab NC ");
            sql.Append("On AP.NumLanc = NC.NumLanc  ");
            sql.Append("Where AP.Status = 'A' ");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            return Gerenciador.ListT<AlteracoesProd>(cmd);
        }

        /// <summary>
        /// The joins to ProdLoja and ProdPrecificacao can repeat a change once per store row. The
        /// GROUP BY over every selected column folds those repeats into one row per distinct
        /// pricing description, so a product in three stores sharing one pricing gives one row, and
        /// two pricings give two.
        /// </summary>
        public static System.Collections.Generic.List<AlteracoesProd> Buscar(System.DateTime DataIni, System.DateTime DataFim, int? codEmpresa = null)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select AP.NumLanc,AP.CodEmpresa,AP.CodProduto,AP.DataAlt,AP.HoraAlt, AP.UsuarioAlt,AP.DescCampo, AP.ValorAntigo,AP.ValorNovo, AP.Status,PR.DescricaoProduto,COALESCE(zp.CodZona,-1) as CodZona,pp.DescricaoPrecificacao as NomePrecificacao,pr.CodBarra , COALESCE( zp.descricao,'N/A') as Zona From Historico..AlteracoesProd AP Inner Join SoldarenNEW..Produto PR On AP.CodProduto = PR.CodProduto inner join DETNEW..ProdLoja pl on pl.CodProduto = pr.CodProduto inner join DETNEW..ProdPrecificacao pp on pp.CodPrecificacao = pl.CodPrecificacao left join detnew..zonapreco zp on zp.codzona = ap.codzona ");

            // With codEmpresa null, the company test and its parameter are both left out and all
            // companies are returned. The date test casts DataAlt to a date and BETWEEN includes
            // both ends, so DataIni = DataFim returns one full day.
            sql.Append("WHERE " + (codEmpresa != null ? " AP.CodEmpresa = @CodEmpresa AND " : " ") + "  CAST(AP.DataAlt as Date) between @DataIni AND @DataFim  ");

            sql.Append("group by zp.CodZona, AP.NumLanc,AP.CodEmpresa,AP.CodProduto, AP.DataAlt, AP.HoraAlt, AP.UsuarioAlt,  AP.DescCampo,AP.ValorAntigo,AP.ValorNovo,AP.Status,PR.DescricaoProduto,pp.DescricaoPrecificacao ,pr.CodBarra, zp.descricao ORDER By AP.DataAlt Desc");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            // Only the date part of each bound is sent; the time of day the caller passes is
            // dropped.
            cmd.Parameters.Add(DAL.ObjectParameter("@DataIni", DataIni.Date));
            cmd.Parameters.Add(DAL.ObjectParameter("@DataFim", DataFim.Date));
            if (codEmpresa != null)
                cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa.Value));
            return Gerenciador.ListT<AlteracoesProd>(cmd);
        }

        /// <summary>
        /// Reads only the history table, with no joins. DescricaoProduto, NumNF, Zona and the other
        /// unmapped fields stay unset on the results; CodZona is -1 where null.
        /// </summary>
        public static System.Collections.Generic.List<AlteracoesProd> Buscar(long CodProduto, System.DateTime DataIni, System.DateTime DataFim)
        {
            StringBuilder sql = new StringBuilder();

            // Runs in the same batch ahead of the select, setting the day-month-year date order on
            // the connection for the rest of it.
            sql.Append("SET DATEFORMAT DMY;");
            sql.Append("Select AP.NumLanc,AP.CodEmpresa,AP.CodProduto, ");
            sql.Append("AP.DataAlt, AP.HoraAlt, AP.UsuarioAlt,  ");
            sql.Append("AP.DescCampo,AP.ValorAntigo,AP.ValorNovo,AP.Status,COALESCE(AP.CodZona,-1) as CodZona ");
            sql.Append("From Historico..AlteracoesProd AP ");
            sql.Append("WHERE AP.CodProduto = @CodProduto AND CAST(AP.DataAlt as Date) between @DataIni AND @DataFim  ");
            sql.Append("ORDER By AP.DataAlt Desc");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@CodProduto", CodProduto));
            cmd.Parameters.Add(DAL.ObjectParameter("@DataIni", DataIni.Date));
            cmd.Parameters.Add(DAL.ObjectParameter("@DataFim", DataFim.Date));
            return Gerenciador.ListT<AlteracoesProd>(cmd);
        }

        /// <summary>
        /// Returns records in the date range for all companies and every status, joined to the
        /// product table for the description only, newest DataAlt first.
        /// </summary>
        public static System.Collections.Generic.List<AlteracoesProd> BuscarComplenta(System.DateTime DataIni, System.DateTime DataFim)
        {
            StringBuilder sql = new StringBuilder();

            sql.Append("SET DATEFORMAT DMY;");
            sql.Append("Select AP.NumLanc,AP.CodEmpresa,AP.CodProduto, ");
            sql.Append("AP.DataAlt, AP.HoraAlt, AP.UsuarioAlt,  ");
            sql.Append("AP.DescCampo,AP.ValorAntigo,AP.ValorNovo,AP.Status,PR.DescricaoProduto,COALESCE(AP.CodZona,-1) as CodZona ");
            sql.Append("From Historico..AlteracoesProd AP ");
            sql.Append("Inner Join SoldarenNEW..Produto PR ");
            sql.Append("On AP.CodProduto = PR.CodProduto ");
            sql.Append("WHERE CAST(AP.DataAlt as Date) between @DataIni AND @DataFim  ");
            sql.Append("ORDER By AP.DataAlt Desc");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@DataIni", DataIni.Date));
            cmd.Parameters.Add(DAL.ObjectParameter("@DataFim", DataFim.Date));
            return Gerenciador.ListT<AlteracoesProd>(cmd);
        }

        public static System.Collections.Generic.List<AlteracoesProd> BuscarPorProduto(System.DateTime DataIni, System.DateTime DataFim, long? codProduto = null, int? codEmpresa = null)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select AP.NumLanc,AP.CodEmpresa,AP.CodProduto,AP.DataAlt,AP.HoraAlt, AP.UsuarioAlt,AP.DescCampo, AP.ValorAntigo,AP.ValorNovo, AP.Status,PR.DescricaoProduto,COALESCE(zp.CodZona,-1) as CodZona,pp.DescricaoPrecificacao as NomePrecificacao,pr.CodBarra , COALESCE( zp.descricao,'N/A') as Zona From Historico..AlteracoesProd AP Inner Join SoldarenNEW..Produto PR On AP.CodProduto = PR.CodProduto inner join DETNEW..ProdLoja pl on pl.CodProduto = pr.CodProduto inner join DETNEW..ProdPrecificacao pp on pp.CodPrecificacao = pl.CodPrecificacao left join detnew..zonapreco zp on zp.codzona = ap.codzona ");

            sql.Append("WHERE " + (codEmpresa != null ? " AP.CodEmpresa = @CodEmpresa AND " : " ") + " CAST(AP.DataAlt as Date) between @DataIni AND @DataFim" + (codProduto != null ? " AND PR.CodProduto = @CodProduto  " : " "));

            sql.Append("group by zp.CodZona, AP.NumLanc,AP.CodEmpresa,AP.CodProduto, AP.DataAlt, AP.HoraAlt, AP.UsuarioAlt,  AP.DescCampo,AP.ValorAntigo,AP.ValorNovo,AP.Status,PR.DescricaoProduto,pp.DescricaoPrecificacao ,pr.CodBarra, zp.descricao ORDER By AP.DataAlt Desc");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@DataIni", DataIni.Date));
            cmd.Parameters.Add(DAL.ObjectParameter("@DataFim", DataFim.Date));
            // Each parameter is added under the same condition that put its placeholder into the
            // WHERE text, so the text and the parameter list always match.
            if (codEmpresa != null)
                cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa.Value));
            if (codProduto != null)
                cmd.Parameters.Add(DAL.ObjectParameter("@CodProduto", codProduto.Value));
            return Gerenciador.ListT<AlteracoesProd>(cmd);
        }

        /// <summary>
        /// Deletes every row for the entry number and company pair, whatever its product, status or
        /// date.
        /// </summary>
        public static void DeleteAltPrecosAberto(int codEmpresa, long numLanc)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Delete From Historico..AlteracoesProd ");
            sql.Append("Where NumLanc = @NumLanc ");
            sql.Append("And CodEmpresa = @CodEmpresa ");
            System.Data.IDbCommand cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@NumLanc", numLanc));
            cmd.Parameters.Add(DAL.ObjectParameter("@CodEmpresa", codEmpresa));
            DAL.ExecuteNonQuery(cmd);

        }

        public static void Gravar(AlteracoesProd Mov)
        {
            // Replaces any NumLanc the caller set with the value Gerenciador.MaxValue returns for
            // the NumLanc column, converted to int; ProxLanc adds 1 to that same value.
            Mov.NumLanc = Convert.ToInt32(Gerenciador.MaxValue(new AlteracoesProd(), "NumLanc"));

            DbHelper dataBase = new DbHelper();
            // Inserts the record through DbHelper with lReplicate set to true.
            dataBase.ExecuteNonQueryObjeto(Mov, eTipoPersistencia.PERSISTENCIA_INCLUIR, lReplicate: true);
        }

        /// <summary>
        /// Inserts each record as given, without assigning NumLanc, so callers set entry numbers
        /// beforehand, for example from ProdLoja or ProdLanc.
        /// </summary>
        public static void GravarListaAlteracoes(System.Collections.Generic.List<AlteracoesProd> lstAlteracoes)
        {
            DbHelper dataBase = new DbHelper();
            dataBase.ExecuteNonQueryLista(lstAlteracoes, eTipoPersistencia.PERSISTENCIA_INCLUIR, lReplicate: true);
        }

        /// <summary>
        /// Adds 1 to the result of Gerenciador.MaxValue for NumLanc; two calls made before any
        /// insert return the same number.
        /// </summary>
        public static int ProxLanc()
        {
            return Convert.ToInt32(Gerenciador.MaxValue(new AlteracoesProd(), "NumLanc")) + 1;
        }

        /// <summary>
        /// The int product code is widened to the long CodProduto. Date and time are taken from the
        /// clock at the call, as in the constructor. A null or empty user becomes "ADM". If
        /// building the object throws, null is returned instead of the exception.
        /// </summary>
        public static AlteracoesProd RetornaClasse(int CodEmp, int CodProd, string DescCamp, long NumL, string NNF, string ValorA, string ValorN, string UsrAlt = "", int codZona = -1)
        {
            try
            {
                AlteracoesProd Alt = new AlteracoesProd
                {
                    CodEmpresa = CodEmp,
                    CodProduto = CodProd,
                    DataAlt = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime(),
                    DescCampo = DescCamp,
                    HoraAlt = System.DateTime.Now.ToString("HH:mm:ss"),
                    NumLanc = NumL,
                    NumNF = NNF,
                    Status = "F",
                    UsuarioAlt = string.IsNullOrEmpty(UsrAlt) ? "ADM" : UsrAlt,
                    ValorAntigo = ValorA,
                    ValorNovo = ValorN,
                    CodZona = codZona
                };
                return Alt;
            }
            catch (System.Exception)
            {

                return null;
            }
        }

        /// <summary>
        /// Loads all companies and all prices once, then for each input change makes one copy per
        /// company that has a price for the product. The copy gets that company's code, and its
        /// ValorAntigo is read from the current price. With codZona at or below zero every company
        /// is used; otherwise only the companies in that zone are. Copies whose numeric new value
        /// equals the old one are dropped.
        /// </summary>
        public static System.Collections.Generic.List<AlteracoesProd> RetornaValAnt(System.Collections.Generic.List<AlteracoesProd> lstAlteracoes, int codZona = -1)
        {
            System.Collections.Generic.List<AlteracoesProd> lstAltNova = new System.Collections.Generic.List<AlteracoesProd>();

            try
            {
                System.Collections.Generic.List<Geral.EmpresaNf> empresas = EvveTia.Classes.Geral.EmpresaNf.Buscar();
                System.Collections.Generic.List<ProdPreco> lstPrecos = ProdPreco.Buscar();
                foreach (AlteracoesProd alt in lstAlteracoes)
                {

                    if (codZona <= 0)
                    {
                        //preenche o valor antigo das alteracoes, baseado nos precos atuais
                        foreach (EvveTia.Classes.Geral.EmpresaNf empresa in empresas)
                        {
                            // Find returns the first price for this product and company, or null,
                            // which skips the company.
                            ProdPreco prodPreco = lstPrecos.Find(i => i.CodProduto == alt.CodProduto && i.CodEmpresa == empresa.CodEmpresa);

                            if (prodPreco == null)
                                continue;

                            // The copy keeps the input's NumLanc, product, field name and new
                            // value; CodZona is set to the argument even when it is 0 or negative.
                            AlteracoesProd novaAlt = alt.Clone();
                            novaAlt.CodZona = codZona;
                            // This sets the zone on the ProdPreco held in lstPrecos itself, so the
                            // change stays on that object for later loop passes.
                            prodPreco.CodZonaPreco = codZona;                                
                            //busca a propriedade correspondente a descricao do campo
                            novaAlt.ValorAntigo = prodPreco.GetType().GetProperty(alt.DescCampo)?.GetValue(prodPreco, null).ToString();
                            novaAlt.CodEmpresa = empresa.CodEmpresa;
                            if (novaAlt.ValorNovo.IsNumeric())
                            {
                                // Only numeric new values are compared. For example, new "12"
                                // against old "10.5" differs by 1.5 and is kept, while "10.5"
                                // against "10.5" differs by 0 and is skipped. A null ValorAntigo
                                // converts to 0.
                                if (System.Math.Abs(Convert.ToDouble(novaAlt.ValorNovo) - Convert.ToDouble(novaAlt.ValorAntigo)) == 0)
                                    continue;
                            }

                            lstAltNova.Add(novaAlt);
                        }
                    }
                    else
                    {
                        //preenche o valor antigo das alteracoes, baseado nos precos atuais
                        foreach (Geral.EmpresaNf empresa in empresas.Where(o => o.CodZona == codZona))
                        {
                            ProdPreco prodPreco = lstPrecos.Find(i => i.CodProduto == alt.CodProduto && i.CodEmpresa == empresa.CodEmpresa);

                            if (prodPreco == null)
                                continue;

                            AlteracoesProd novaAlt = alt.Clone();
                            novaAlt.CodZona = codZona;
                            prodPreco.CodZonaPreco = codZona;
                            //busca a propriedade correspondente a descricao do campo
                            novaAlt.ValorAntigo = prodPreco.GetType().GetProperty(alt.DescCampo)?.GetValue(prodPreco, null).ToString();
                            novaAlt.CodEmpresa = empresa.CodEmpresa;
                            if (novaAlt.ValorNovo.IsNumeric())
                            {
                                if (System.Math.Abs(Convert.ToDouble(novaAlt.ValorNovo) - Convert.ToDouble(novaAlt.ValorAntigo)) == 0)
                                    continue;
                            }

                            lstAltNova.Add(novaAlt);
                        }
                    }
                }

                return lstAltNova;
            }
            catch (System.Exception)
            {
                // Any exception ends the whole pass, and the caller gets the partial list with no
                // sign that it stopped early.
                return lstAltNova;
            }

        }

    }
}
