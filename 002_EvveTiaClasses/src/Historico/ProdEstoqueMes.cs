/*
 * Builds a monthly stock snapshot for one company in the scratch table Historico..tmpEstoqueMes
 * and reads it back. ManipularEstoque loads rows from recent finalized entry invoices. It then
 * rescales quantities and unit values in SQL passes until the sum of Quantidade * Valor reaches or
 * nears the target value given to the constructor. GetTempEstoqueMes joins the table with product
 * and tax data, and ListaEstoqueMes maps each row onto a new instance by column name, so
 * ManipularEstoque must run first.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;

namespace EvveTia.Classes.Historico
{
    public class ProdEstoqueMes
    {

        public Int64 CodProduto { get; set; }        
        public String DescricaoProduto { get; set; }
        public String UniComer { get; set; }
        public Int32 Quantidade { get; set; }
        public Decimal Valor { get; set; }
        public Decimal Total { get; set; }
        public Decimal AliquotaIcms { get; set; }
        public Decimal ValorIcms { get; set; }
        public String CstIcms { get; set; }

        /// <summary>
        /// Set only by the three-argument constructor and read only by ManipularEstoque.
        /// </summary>
        private Int32 _codEmpresa;
        private Decimal _valorEstoque;
        private DateTime _periodoEstoque;

        public ProdEstoqueMes() { }

        public ProdEstoqueMes(Int32 codEmpresa, decimal valorEstoque, DateTime periodo)
        {
            _codEmpresa = codEmpresa;
            _valorEstoque = valorEstoque;
            _periodoEstoque = periodo;
        }

        public void ManipularEstoque()
        {
            DbHelper DbHelper = new DbHelper();
            string SQl;
            Int32 codEmpresa = _codEmpresa;
            decimal valorEstoque = _valorEstoque;
             
            // The "0" prefix turns a null scalar into "0", and a count of 1 becomes "01", which
            // still converts to 1.
            Int32 TemTabela = Convert.ToInt32("0" + DbHelper.ExecuteScalar(DbHelper.CriarComando("SELECT COUNT(*) FROM HISTORICO..SYSOBJECTS WHERE XTYPE = 'U' AND NAME = 'tmpEstoqueMes'")));           

            if (TemTabela == 0)
            {
                SQl = $@"CREATE TABLE HISTORICO..TmpEstoqueMes(
	                        [CodEmpresa] [int] NULL, 
	                        [CodProduto] [bigint] NULL, 
	                        [Quantidade] [int] NULL, 
	                        [Valor] [numeric](18, 2) NULL
                        ) ON [PRIMARY]";

                DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));
            }      

            DateTime periodo;
            try
            {
                // The earliest stored period on or after the requested date anchors the invoice
                // window. SET DATEFORMAT DMY matches the dd/MM/yyyy literal, and a null MIN fails
                // to convert and is reported by the catch.
                periodo = Convert.ToDateTime(DbHelper.ExecuteScalar(DbHelper.CriarComando("SET DATEFORMAT DMY;select  min(periodo) from historico..ProdEstoqueMes where CodEmpresa =" + codEmpresa.ToString() + " and Periodo >='" + _periodoEstoque.ToString("dd/MM/yyyy") + "'")));
            }
            catch 
            {
                throw new Exception("Não possui informações na tabela historico..ProdEstoqueMes para selecionar e gerar o periodo do novo estoque mensal.") ;
                
            }

            #region Removendo  Estoque e trazendo valores das notas e Semanas

            
            // Empties the table for every company, then loads distinct rows from invoices with
            // Status 'F' issued in the 28 days up to periodo, for products with positive stock,
            // priced at PrecoFabrica.
            SQl = $@"SET DATEFORMAT DMY;delete from Historico..tmpEstoqueMes; insert into Historico..tmpEstoqueMes(CodEmpresa,CodProduto,Quantidade,Valor) select distinct cab.CodEmpresa,itens.CodProduto,CASE WHEN COALESCE(estoque.Quantidade,0) <0 THEN 0 ELSE COALESCE(estoque.Quantidade,0) END AS Quantidade, preco.PrecoFabrica from DETNEW..NfEntradaCab cab	 
inner join DETNEW..NfEntradaItens itens on cab.CodEmpresa = itens.CodEmpresa and cab.NumLanc = itens.NumLanc
inner join DETNEW..ProdPreco preco on preco.CodEmpresa = cab.CodEmpresa and preco.CodProduto = itens.CodProduto
inner join DETNEW..ProdEstoque estoque on estoque.CodEmpresa = cab.CodEmpresa and estoque.CodProduto = itens.CodProduto
where estoque.Quantidade > 0 and cab.Status = 'F' and cab.DataEmissao between DATEADD(day,-28,CAST('{periodo:dd/MM/yyyy}' as datetime)) and '{periodo:dd/MM/yyyy}' and cab.CodEmpresa = {codEmpresa}";

            
            DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));

            // Zero or negative prices become 0.10, so every row has a positive unit value; this
            // floor is applied again after each pass that can lower Valor.
            DbHelper.ExecuteNonQuery(DbHelper.CriarComando( "update Historico..tmpEstoqueMes set Valor = 0.10 WHERE CodEmpresa =" + codEmpresa.ToString() + " AND VALOR <=0"));

            #endregion      

            #region Ajustando a quantidade de estoque

            decimal TotaGeral;
            try
            {
                TotaGeral = Convert.ToDecimal(DbHelper.ExecuteScalar(DbHelper.CriarComando("select SUM( Quantidade * Valor) from Historico..tmpEstoqueMes where CodEmpresa =" + codEmpresa.ToString())));
            }
            catch
            {
                throw new Exception("Não foi possível gerar informações na tabela Historico..tmpEstoqueMes verifique se existe notas de entrada no periodo informado.");
            }
            // Example: a total of 1000 and a target of 800 give (800/1000 - 1) * -1 = 0.2, minus
            // 0.005 = 0.195. A negative fator means the total is under the target, and quantities
            // grow.
            decimal fator = ((valorEstoque / TotaGeral - 1) * -1) - (decimal)0.005;
            // The magnitude of fator goes through RoundDecimal(2) and has its comma replaced,
            // since decimal.ToString follows the current culture. With 0.20 and quantity 10, SQL
            // computes 10 - (10 * 0.20 - 0.5) = 8.5, which the int cast truncates to 8; rows with
            // quantity 1 or less stay unchanged.
            SQl = "update Historico..tmpEstoqueMes set quantidade = cast((quantidade " + (fator < 0 ? "+" : "-") + " ((quantidade * " + (fator * ((fator < 0) ? -1 : 1)).RoundDecimal(2).ToString().Replace(",", ".") + ")" + (fator < 0 ? "+" : "-") + " 0.5)) as int) where quantidade >1 and CodEmpresa =" + codEmpresa.ToString();

            DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));

            #endregion

            #region Ajustando a quantidade de estoque

            TotaGeral = Convert.ToDecimal(DbHelper.ExecuteScalar(DbHelper.CriarComando("select SUM( Quantidade * Valor) from Historico..tmpEstoqueMes where CodEmpresa =" + codEmpresa.ToString())));
            // This second pass drops the offset and scales unit values instead. A total of 820
            // against a target of 800 gives fator = 1 - 800/820, about 0.0244, so each Valor drops
            // about 2.44% before the cast to numeric(18,2).
            fator = ((valorEstoque / TotaGeral - 1) * -1);

            SQl = "update Historico..tmpEstoqueMes set Valor = cast((Valor " + (fator < 0 ? "+" : "-") + " ((Valor * " + (fator * ((fator < 0) ? -1 : 1)).RoundDecimal(4).ToString().Replace(",", ".") + "))) as numeric(18,2))  where  CodEmpresa =" + codEmpresa.ToString();

            DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));

            DbHelper.ExecuteNonQuery(DbHelper.CriarComando( "update Historico..tmpEstoqueMes set Valor = 0.10 WHERE CodEmpresa =" + codEmpresa.ToString() + " AND VALOR <=0"));

            TotaGeral = Convert.ToDecimal(DbHelper.ExecuteScalar(DbHelper.CriarComando("select SUM( Quantidade * Valor) from Historico..tmpEstoqueMes where CodEmpresa =" + codEmpresa.ToString())));

            // The leftover gap, positive when under the target, is absorbed by one product. The
            // explicit "+" below is needed only for a non-negative gap, since a negative one is
            // formatted with its own sign.
            decimal fatorMenorUm = valorEstoque - TotaGeral;
            // Prefers the quantity-1 row with the largest line total above the gap;
            // Convert.ToString turns a missing row into an empty string.
            string CodProdutoExclusao = Convert.ToString(DbHelper.ExecuteScalar(DbHelper.CriarComando("select TOP 1 tmpEstoqueMes.CodProduto from Historico..tmpEstoqueMes  WHERE (Quantidade * Valor) > " + fatorMenorUm.ToString("F").Replace(",", ".") + " AND Quantidade =1 ORDER BY (Quantidade * Valor) DESC  ")));


            if (!string.IsNullOrEmpty(CodProdutoExclusao))
            {
                SQl = "update Historico..tmpEstoqueMes set Valor = cast((Valor " + ((fatorMenorUm >= 0) ? "+" : "") + " " + fatorMenorUm.ToString("F").Replace(",", ".") + ") as Numeric(18,2) )  where CodEmpresa =" + codEmpresa.ToString() + " AND CodProduto =" + CodProdutoExclusao;
                DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));
            }
            else
            {
                // Otherwise the row with the smallest such quantity spreads the gap over its
                // units: 4 units at 10.00 with a gap of -2.00 give (40 - 2) / 4 = 9.50.
                CodProdutoExclusao = Convert.ToString(DbHelper.ExecuteScalar(DbHelper.CriarComando("select TOP 1 tmpEstoqueMes.CodProduto from Historico..tmpEstoqueMes  WHERE (Quantidade * Valor) > " + fatorMenorUm.ToString("F").Replace(",", ".") + " ORDER BY Quantidade  ")));

                if (!string.IsNullOrEmpty(CodProdutoExclusao))
                {
                    SQl = "update Historico..tmpEstoqueMes set Valor = cast((((Valor * Quantidade)  " + ((fatorMenorUm >= 0) ? "+" : "") + " " + fatorMenorUm.ToString("F").Replace(",", ".") + ")/Quantidade) as Numeric(18,2) )  where  CodEmpresa =" + codEmpresa.ToString() + " AND CodProduto =" + CodProdutoExclusao;
                    DbHelper.ExecuteNonQuery(DbHelper.CriarComando(SQl));
                }

            }

            // A negative gap can push the chosen value to zero or below, hence this final floor.
            DbHelper.ExecuteNonQuery(DbHelper.CriarComando("update Historico..tmpEstoqueMes set Valor = 0.10 WHERE CodEmpresa =" + codEmpresa.ToString() + " AND VALOR <=0"));

            #endregion

        }

        private DataTable GetTempEstoqueMes(int codEmpresa)
        {
            // Keeps only rows with positive quantity that have a tax entry for the company and a
            // product record. ValorIcms for 3 units at 10.00 with AliquotaIcms 18 is 30 * 0.18 =
            // 5.40.
            var cmd = DbHelper.CriarComando(@"select  tmpEstoqueMes.CodProduto,DescricaoProduto,
Quantidade,Valor,isnull(Produto.EmbVendaTipo,'UN')UniComer, (Quantidade * Valor) as Total,pt.AliquotaIcms,cast(((Quantidade * Valor)*(AliquotaIcms/100)) as decimal(18,2)) as ValorIcms, PT.CstIcms
from Historico..tmpEstoqueMes 
inner join DETNEW..ProdTributacao pt on pt.CodProduto = tmpEstoqueMes.CodProduto and pt.CodEmpresa = @CodEmpresa
inner join DETNEW..Produto ON Produto.CodProduto = tmpEstoqueMes.CodProduto 
Where tmpEstoqueMes.Quantidade > 0 
ORDER BY Quantidade desc ");

            cmd.AddParametros("@CodEmpresa", codEmpresa);

            return new DbHelper().GetDataTable(cmd);
        }

        public List<ProdEstoqueMes> ListaEstoqueMes(int codEmpresa)
        {
            return ListaEstoqueMes(GetTempEstoqueMes(codEmpresa));
        }

        /// <summary>
        /// Sets each public property whose name matches a column exactly and skips the other
        /// columns. Values are assigned as stored, so their type must be one the property accepts.
        /// </summary>
        public static List<ProdEstoqueMes> ListaEstoqueMes(DataTable dtbEstoqueMes)
        {
            List<ProdEstoqueMes> prd = new List<ProdEstoqueMes>();

            foreach (DataRow item in dtbEstoqueMes.Rows)
            {
                var linha = new ProdEstoqueMes();
                foreach(DataColumn coluna in item.Table.Columns)
                {
                    PropertyInfo prop = typeof(ProdEstoqueMes).GetProperty(coluna.ColumnName);
                    if(prop != null)
                        prop.SetValue(linha, item[coluna.ColumnName]);
                }
                prd.Add(linha);
            }
            return prd;
        }
    
    }
}
