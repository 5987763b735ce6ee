/*
 * Holds one product's store-level pricing, tax and grouping data as a mutable row, and loads all
 * active products of one company as a list of these rows with a single SQL query.
 * GetListaProdutoAlteraPrecos builds the query text, passes it to DbHelper to map result rows onto
 * ProdutoAlteraPreco objects, and returns that list, or an empty list if anything throws. Each
 * current price, the fixed markup and the promotion end date are selected twice, once under the
 * editable property's name and once under its "Ant"/"Antigo" name. Callers can then compare edited
 * values with the values as loaded. Three date setters replace years before 1900 with 1 January
 * 1900.
 */
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Produtos
{
    public class ProdutoAlteraPreco
    {

        public long CodProduto { get; set; }
        public long CodFabricante { get; set; }
        public long CodGrupo { get; set; }
        public int CodLinha { get; set; }
        public int CodTipoProduto { get; set; }
        public int CodComissao { get; set; }
        public int CodPrecificacao { get; set; }
        public decimal Demanda { get; set; }
        /// <summary>
        /// IsSelected and Alterado start false and have no column of the same name in the query
        /// below.
        /// </summary>
        bool _isSelected = false;
        public bool IsSelected { get { return _isSelected; } set { _isSelected = value; } }

        bool _alterado = false;
        public bool Alterado { get { return _alterado; } set { _alterado = value; } }

        DateTime _dataRecontagem;
        public DateTime DataRecontagem
        {
            get { return _dataRecontagem; }
            set
            {
                // Clamps any year below 1900, so DateTime.MinValue (year 1) is stored as
                // 1900-01-01; if the setter is never called, the getter still returns the field's
                // default DateTime.MinValue.
                if (value.Year < 1900)
                {
                    value = new DateTime(1900, 1, 1);
                }
                _dataRecontagem = value
                    ;
            }
        }
        /// <summary>
        /// String properties start as empty strings rather than null.
        /// </summary>
        public string DescricaoProduto { get; set; } = string.Empty;
        public string CodBarra { get; set; } = string.Empty;
        public string Classe { get; set; } = string.Empty;
        public string CodSecao { get; set; } = string.Empty;
        public string NomeFantasia { get; set; } = string.Empty;
        public string Status { get; set; } = string.Empty;
        public string StatusGeral { get; set; } = string.Empty;
        public string DescricaoPrecificacao { get; set; } = string.Empty;
        public string MedControlado { get; set; } = string.Empty;
        public string Tributacao { get; set; } = string.Empty;
        public string PisCofins { get; set; } = string.Empty;
        public string CstPis { get; set; } = string.Empty;
        public string CodNCM { get; set; } = string.Empty;
        public string NomePAtivo { get; set; } = string.Empty;
        public string Grupo { get; set; } = string.Empty;
        public string Linha { get; set; } = string.Empty;
        /// <summary>
        /// These price properties are the editable values; the query loads the same database
        /// columns into the matching Ant/Antigo properties further down.
        /// </summary>
        public decimal PrecoFabrica { get; set; }
        public decimal PrecoCusto { get; set; }
        public decimal PrecoVenda { get; set; }
        public decimal PrecoMaximo { get; set; }
        public decimal PrecoVenda2 { get; set; }
        public decimal PrecoVenda3 { get; set; }
        public decimal PrecoVenda4 { get; set; }
        public decimal PrecoPromocao { get; set; }
        public decimal PrecoDelimitador { get; set; }
        public int CodGrupoPreco { get; set; }
        string _nomeGrupoPreco = string.Empty;
        /// <summary>
        /// Trims on both set and get; the null-conditional keeps a null name null instead of
        /// throwing, which can occur because the group-price table is LEFT joined.
        /// </summary>
        public string NomeGrupoPreco { get { return _nomeGrupoPreco?.Trim(); } set { _nomeGrupoPreco = value?.Trim(); } }
        public decimal AliquotaICMS { get; set; }
        DateTime _dataValPromocao;
        public DateTime DataValPromocao
        {
            get { return _dataValPromocao; }
            set
            {
                // Same pre-1900 clamp as DataRecontagem.
                if (value.Year < 1900)
                {
                    value = new DateTime(1900, 1, 1);
                }
                _dataValPromocao = value;
            }
        }

        /// <summary>
        /// Receives the same PE.DataValPromocao column as DataValPromocao, so both hold the same
        /// date right after loading.
        /// </summary>
        DateTime _dataValPromocaoAnt;
        public DateTime DataValPromocaoAnt
        {
            get { return _dataValPromocaoAnt; }
            set
            {
                if (value.Year < 1900)
                {
                    value = new DateTime(1900, 1, 1);
                }
                _dataValPromocaoAnt = value;
            }
        }
        public int DemandaFixa { get; set; }
        public decimal PerCom { get; set; }
        public long CodPrincipioAtivo { get; set; }
        /// <summary>
        /// Markup is computed by the query as (PrecoVenda - PrecoCusto) / PrecoCusto * 100, with a
        /// cost of 0 replaced by 0.01; e.g. sale 15 and cost 10 give 50, while sale 5 and cost 0
        /// give 50000.
        /// </summary>
        public decimal Markup { get; set; }
        public decimal MarkupFixo { get; set; }
        public decimal MarkupFixoAntigo { get; set; }
        /// <summary>
        /// Computed as (PrecoMaximo - PrecoVenda) / PrecoMaximo * 100, with a maximum of 0 replaced
        /// by 0.01; e.g. maximum 20 and sale 15 give 25.
        /// </summary>
        public decimal DescontoPrecoMaximo { get; set; }
        /// <summary>
        /// Only selected when ultCustoNF is true; otherwise the query has no such column.
        /// </summary>
        public decimal UltPrecoCustoNf { get; set; }
        /// <summary>
        /// The Ant/Antigo properties hold the prices as read from ProdPreco at load time.
        /// </summary>
        public decimal PrecoMaximoAnt { get; set; }
        public decimal PrecoCustoAnt { get; set; }
        public decimal PrecoFabricaAnt { get; set; }
        public decimal PrecoVendaAnt { get; set; }
        public decimal PrecoVenda2Ant { get; set; }
        public decimal PrecoVenda3Ant { get; set; }
        public decimal PrecoVenda4Ant { get; set; }
        public decimal PrecoDelimitadorAntigo { get; set; }
        public decimal PrecoPromocaoAntigo { get; set; }

        /// <summary>
        /// codigoEmpresa filters ProdLoja rows; apenasComEstoque restricts to products with
        /// positive stock; ultCustoNF adds the last invoice unit cost column.
        /// </summary>
        public static List<ProdutoAlteraPreco> GetListaProdutoAlteraPrecos(int codigoEmpresa, bool apenasComEstoque = false, bool ultCustoNF = false)
        {
            try
            {
                // The fragment starts with a comma because it is appended after the Markup column.
                // It takes the most recent finalised (Status 'F') entry invoice line for the same
                // company and product, ordered by DataLanc descending. It divides TotalItem by
                // Quantidade (0 replaced by 0.01) and casts to decimal(18,2): TotalItem 30 and
                // Quantidade 4 give 7.50. With no such invoice, coalesce yields 0.
                StringBuilder strUltCustoNf = new StringBuilder();
                strUltCustoNf.Append($", coalesce( (select top 1 cast((TotalItem / (CASE WHEN Quantidade = 0 THEN 0.01 ELSE Quantidade END))as decimal(18,2)) as CustoNF from detnew..NfEntradaItens ni inner join detnew..NfEntradaCab nc on nc.NumLanc = ni.NumLanc and nc.NumNF = ni.NumNF and nc.CodEmpresa = ni.CodEmpresa where ni.CodEmpresa = PL.CodEmpresa and ni.CodProduto = PP.CodProduto and nc.Status = 'F' order by nc.DataLanc Desc  ),0) as UltPrecoCustoNf ");



                StringBuilder strSQL = new StringBuilder();
                // Inner joins to ProdLoja, ProdPreco, ProdTributacao and ProdPrecificacao drop any
                // product lacking a row in one of them for the company, while the LEFT joins leave
                // descriptive names null. Only products with Produto.Status 'A' are returned.
                // Several selected columns, such as CstIcms, CodCEST and CodMolecula, have no
                // property on this class. When apenasComEstoque is true, the pre.Quantidade > 0
                // filter also drops products with no ProdEstoque row, since a null quantity fails
                // the comparison.
                strSQL.Append($@"Select PP.CodProduto,
                                PP.DescricaoProduto, 
                                PP.CodFabricante,
                                PP.CodGrupo,
                                PP.CodBarra, 
                                PP.CodLinha,
                                PP.CodTipoProduto,
                                PL.CodComissao, 
                                PL.Classe,
                                PL.CodSecao, 
                                PL.CodPrecificacao,
                                PL.Demanda, 
                                PR.DataRecontagem, 
                                PF.NomeFantasia,
                                PL.Status, 
                                PE.PrecoFabrica, 
                                PE.PrecoFabrica as PrecoFabricaAnt, 
                                PE.PrecoCusto, 
                                PE.PrecoCusto as PrecoCustoAnt, 
                                PE.PrecoVenda,
                                PE.PrecoVenda as PrecoVendaAnt, 
                                PE.PrecoMaximo,
                                PE.PrecoMaximo as PrecoMaximoAnt,
                                PE.PrecoVenda2,
                                PE.PrecoVenda2 as PrecoVenda2Ant, 
                                PP.Status as StatusGeral, 
                                PE.PrecoVenda3, 
                                PE.PrecoVenda3 as PrecoVenda3Ant, 
                                PE.PrecoVenda4,
                                PE.PrecoVenda4 as PrecoVenda4Ant,  
                                PE.PrecoPromocao,
                                PE.PrecoPromocao as PrecoPromocaoAntigo, 
                                Pe.PrecoDelimitador,
                                Pe.PrecoDelimitador as PrecoDelimitadorAntigo, 
                                PPR.DescricaoPrecificacao,
                                PP.MedControlado, 
                                PT.Tributacao,
                                PP.PisCofins,
                                PT.CstPis,
                                PT.CstIcms, 
                                PP.CodGrupoPreco,
                                Pgp.Descricao as NomeGrupoPreco,
                                PT.AliquotaICMS,
                                PP.CodNCM, PE.DataValPromocao, 
                                PE.DataValPromocao as DataValPromocaoAnt, 
                                PL.DemandaFixa,
                                PE.PerCom, 
                                PP.CodPrincipioAtivo,
                                PA.Descricao as NomePAtivo, 
                                PT.CstIPI, 
                                PT.PercRedBaseIcms, 
                                PP.Fracionado,
                                m.CodMolecula as CodMolecula, 
                                cm.Descricao as DescricaoMolecula, 
                                PP.ImAv,
                                    PP.CodCEST, 
                                    PP.ListNegPos,
                                    PP.GeraEtiqueta , 
                                    ProdGrupo.Descricao as Grupo, 
                                    (( PE.PrecoMaximo - PE.PrecoVenda ) / (CASE WHEN PE.PrecoMaximo = 0 THEN 0.01 ELSE PE.PrecoMaximo END) ) * 100  as DescontoPrecoMaximo, 
                                    PE.MarkupFixo, 
                                    PE.MarkupFixo as MarkupFixoAntigo, 
                                    coalesce(ProdLinha.Descricao, 'SEM LINHA') as Linha, 
                                    ( (PE.PrecoVenda - PE.PrecoCusto) / (CASE WHEN PE.PrecoCusto = 0 THEN 0.01 ELSE PE.PrecoCusto END) ) * 100 as Markup
                                    {(ultCustoNF ? strUltCustoNf.ToString() : string.Empty) }                  

                                  From Produto PP 
                                  Inner Join ProdLoja PL ON PP.CodProduto = PL.CodProduto 
                                  LEFT Join ProdFabricante PF ON PP.CodFabricante = PF.CodFabricante 
                                  Left Join ProdRevisoes PR ON PL.CodProduto = PR.CodProduto And PL.CodEmpresa = PR.CodEmpresa 
                                  Inner Join ProdPreco PE ON PL.CodProduto = PE.CodProduto And PL.CodEmpresa = PE.CodEmpresa 
                                  Inner Join ProdTributacao PT ON PL.CodProduto = PT.CodProduto And PL.CodEmpresa = PT.CodEmpresa 
                                  Inner Join ProdPrecificacao PPR On PPR.CodPrecificacao = PL.CodPrecificacao 
                                  LEFT Join ProdPrincipioAtivo PA ON PP.CodPrincipioAtivo = PA.CodPrincipioAtivo 
                                    LEFT Join prodgrupopreco Pgp ON PP.CodGrupoPreco = Pgp.CodGrupoPreco
                                  left join SAGSYSTEM..CadMoleculasProd  as m  on m.CodProduto = pp.CodProduto
                                  left join Detnew..ProdGrupo on ProdGrupo.CodGrupo = PP.CodGrupo
                                  left join detnew..ProdLinha on ProdLinha.CodLinha = PP.CodLinha
                                  left join DETNEW..ProdEstoque pre on pre.CodEmpresa = pl.CodEmpresa and pre.CodProduto = pp.CodProduto and pre.CodEmpresa= pl.CodEmpresa
                                  left join SAGSYSTEM..CadMoleculas as cm  on cm.CodMolecula = m.CodMolecula 
                                  Where PL.CodEmpresa = {codigoEmpresa} and PP.Status = 'A' {(apenasComEstoque ? "and pre.Quantidade > 0" : string.Empty)};");
                // DbHelper.CriarComando receives a plain-text command with a timeout of 120, and
                // GetListaObjetos maps each row onto a new ProdutoAlteraPreco.
                return new DbHelper().GetListaObjetos<ProdutoAlteraPreco>(DbHelper.CriarComando(strSQL.ToString(), timeOut: 120, cmdType: CommandType.Text));
            }
            catch (Exception)
            {
                // Any exception, from building the command, running the query or mapping rows,
                // produces an empty list, so callers cannot tell a failure apart from a company
                // with no matching products.
                return new List<ProdutoAlteraPreco>();
            }
        }
    }
}
