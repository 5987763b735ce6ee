/*
 * Manages stock counts stored in Historico..Balanco, where each count is a batch of rows for one
 * company, one row per product, numbered per company. Inserir snapshots current stock into a new
 * batch with QuantAnt set to the stock on hand and QuantAtual set to 0, optionally limited by a
 * SQL filter such as the one AmosBal builds from recent store activity. The counted quantities are
 * then filled in through AdicionarQuant, AlterarQuant or AlterarQuantSM and read back with Buscar.
 * Aplicar copies every QuantAtual of a batch into ProdEstoque and logs each change in
 * MovimentacoesProd inside one transaction. All SQL is built by concatenating values into command
 * text.
 */
namespace EvveTia.Classes.Produtos
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using DalviZa.Db;
    using EvveTia.Classes.AcessoDados;
    using EvveTia.Classes.Geral;
    using EvveTia.Classes.Config;
    using Geral = EvveTia.Classes.Geral.Geral;
    using System.Text;
    using System.Transactions;
    using System.Windows.Forms;

    [DataBase(NOME = "Historico..")]
    public class Balanco
    {
        public int CodEmpresa { get; set; }

        public int NumBalanco { get; set; }

        /// <summary>
        /// Not a Balanco column; Buscar fills it from Produto.DescricaoProduto through a join.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string DescricaoProduto { get; set; }

        /// <summary>
        /// Not a Balanco column; Buscar fills it from ProdFabricante.NomeFantasia through a LEFT
        /// JOIN, so it is an empty string when the product has no manufacturer row.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeLab { get; set; }

        public long CodProduto { get; set; }

        /// <summary>
        /// Stock on hand when the batch was created, taken from ProdEstoque.Quantidade, or 0 when
        /// the product has no stock row.
        /// </summary>
        public int QuantAnt { get; set; }

        /// <summary>
        /// Counted quantity; every row starts at 0 in MontaInsert and is changed only by the
        /// quantity methods below.
        /// </summary>
        public int QuantAtual { get; set; }

        /// <summary>
        /// Set by getdate() on insert, so all rows of one batch share the creation time; Buscar
        /// uses it as the cutoff when summing later sales into Mov.
        /// </summary>
        public DateTime Data { get; set; }

        public string Nome { get; set; }

        /// <summary>
        /// Not stored; Buscar computes it as the units sold since Data when ExibirMov is true, and
        /// 0 otherwise.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public int Mov { get; set; }

        /// <summary>
        /// Bal is passed by ref so the caller sees the NumBalanco assigned here. Filtro is placed
        /// after " AND " in the WHERE clause without changes, so it must be valid SQL that refers
        /// to the query's tables, as AmosBal's output does.
        /// </summary>
        public static void Inserir(ref Balanco Bal, string Filtro)
        {
            Bal.NumBalanco = ProximoCodigo(Bal.CodEmpresa);

            // A single INSERT ... SELECT writes one row for each product linked to the company in
            // ProdLoja that passes the filter.
            DAL.ExecuteNonQuery(CommandSql.Select(MontaInsert(Bal, Filtro)));
        }

        public static void Deletar(Balanco Bal)
        {
            // Removes every product row of the batch, because only company and batch number are
            // matched.
            DAL.ExecuteNonQuery(CommandSql.Select("DELETE FROM Historico..Balanco where CodEmpresa = "+ Bal.CodEmpresa + " AND NumBalanco ="+ Bal.NumBalanco));
        }

        /// <summary>
        /// Returns the rows of one batch with product description and manufacturer name, ordered by
        /// description, or null if anything throws. The INNER JOIN on Produto leaves out batch rows
        /// whose product has no Produto row.
        /// </summary>
        public static List<Balanco> Buscar(int CodEmpresa, int NumBalanco, bool ExibirMov = false)
        {
            try
            {
                // With ExibirMov, Mov sums quantities from two sources: CupomFiscal rows, each
                // dated by the latest payment time of its receipt, and LogCaixa rows, whose
                // product and quantity are decrypted and which are dated by the latest matching
                // LogCaixaSoldaren time. A row counts only if that date is at or after
                // Balanco.Data. For example, with a count created at 10:00 and receipts for 2 and
                // 3 units paid at 10:30, Mov is 5. The @senhaSoldaren marker is replaced in the
                // text by Geral.GetSenha's result before sending; it is not a bound parameter.
                var aResult = DAL.GetDataReader(CommandSql.Select((@"SELECT CodEmpresa,NumBalanco,Balanco.CodProduto,QuantAnt,QuantAtual,Data,Produto.DescricaoProduto,ProdFabricante.NomeFantasia,Balanco.Nome ," +
                  (ExibirMov ?
                  @" COALESCE((SELECT SUM(Quantidade_cf) 
                FROM(
                SELECT CodEmpresa_cf,CodProduto_cf,Quantidade_cf,(SELECT MAX(DataHora_Cfp) from CAIXA..CupomFormaPagto where NroEcf_cfp = NroEcf_cf and NroCupom_cfp = NroCupom_cf and CodEmpresa_cfp = CodEmpresa_Cf) as Data
                FROM CAIXA..CupomFiscal 
                Where CodProduto_cf = Balanco.CodProduto And DataHora_cf > Balanco.Data 

                UNION ALL

                SELECT CodEmpresa_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),(SELECT MAX( DataHora_Lcf) FROM CAIXA..LogCaixaSoldaren WHERE Numero_Lcf = Numero_Lc And NroTerminal_Lcf= NroTerminal_Lc) as Data
                FROM CAIXA..LogCaixa
                Where cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar) = Balanco.CodProduto And DataHora_Lc > Balanco.Data 

                ) as Res 
                Where CodProduto_cf = Balanco.CodProduto and CodEmpresa_cf = CodEmpresa and res.Data >= Balanco.Data),0) "
                :"0")+ @" as Mov " +
                "from Historico..Balanco "+
                @"INNER JOIN Produto On Produto.CodProduto = Balanco.CodProduto
                LEFT JOIN ProdFabricante on ProdFabricante.CodFabricante = Produto.CodFabricante " +
                "where CodEmpresa = " + CodEmpresa + " AND NumBalanco =" + NumBalanco + " ORDER BY DescricaoProduto").Replace("@senhaSoldaren",Geral.GetSenha("SENHA_CRIPTOGRAFIA_PLACEHOLDER"))));

                Balanco ProdLoja = new Balanco();
                List<Balanco> ProdLojas = new List<Balanco>();
                while (aResult.Read())
                {
                    // Columns are read by position, so the order of the SELECT list above must
                    // stay exactly as it is.
                    ProdLoja = new Balanco
                    {
                        CodEmpresa = Convert.ToInt32(aResult.GetValue(0)),
                        NumBalanco = Convert.ToInt32(aResult.GetValue(1)),
                        CodProduto = Convert.ToInt32(aResult.GetValue(2)),
                        QuantAnt = Convert.ToInt32(aResult.GetValue(3)),
                        QuantAtual = Convert.ToInt32(aResult.GetValue(4)),
                        Data = aResult.GetDateTime(5),
                        DescricaoProduto = Convert.ToString(aResult.GetValue(6)),
                        NomeLab = Convert.ToString(aResult.GetValue(7)),
                        Nome = Convert.ToString(aResult.GetValue(8)),
                        Mov = Convert.ToInt32(aResult.GetValue(9)),
                    };
                    ProdLojas.Add(ProdLoja);
                }
                GC.Collect();
                return ProdLojas;
            }
            catch (Exception Ex)
            {
                // Any failure is passed to Erros.ValidaErro and turned into a null return, so
                // callers have to check for null and not just for an empty list.
                Erros.ValidaErro(Ex, "_ProdPedido - BuscaProdutos");
                return null;
            }
        }

        /// <summary>
        /// Lists the batches of a company, newest first. DISTINCT on CodEmpresa, NumBalanco and
        /// Nome collapses the product rows, and since Inserir writes one Nome for the whole batch,
        /// each batch normally yields one entry with only those three properties set.
        /// </summary>
        public static List<Balanco> Buscar(int CodEmpresa)
        {
            try
            {
                var aResult = DAL.GetDataReader(CommandSql.Select("SELECT distinct CodEmpresa,NumBalanco,Nome from Historico..Balanco where CodEmpresa = " + CodEmpresa +" ORDER by NumBalanco desc"));

                Balanco ProdLoja = new Balanco();
                List<Balanco> ProdLojas = new List<Balanco>();
                while (aResult.Read())
                {
                    ProdLoja = new Balanco
                    {
                        CodEmpresa = Convert.ToInt32(aResult.GetValue(0)),
                        NumBalanco = Convert.ToInt32(aResult.GetValue(1)),
                        Nome = Convert.ToString(aResult.GetValue(2)),
                    };
                    ProdLojas.Add(ProdLoja);
                }
                GC.Collect();
                return ProdLojas;
            }
            catch (Exception Ex)
            {
                Erros.ValidaErro(Ex, "_ProdPedido - BuscaProdutos");
                return null;
            }
        }

        /// <summary>
        /// Returns the next batch number for the company: the highest existing number plus one, or
        /// 1 for a company with no batches because of the COALESCE to 0. For example, if batches 1
        /// to 7 exist, this returns 8.
        /// </summary>
        private static int ProximoCodigo(int CodEmpresa)
        {
            return Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(NumBalanco),0) + 1 FROM Historico..Balanco where CodEmpresa =" + CodEmpresa)));
        }

        /// <summary>
        /// Adds to the stored count instead of replacing it, so repeated scans accumulate. For
        /// example, QuantAtual 4 with Quant 3 becomes 7, and a negative Quant subtracts. This goes
        /// through DataBaseHelper after clearing its parameters, not through DAL, and it asks for
        /// no confirmation.
        /// </summary>
        public static void AdicionarQuant(Balanco Bal, int Quant)
        {
            var DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            DataBase.ExecuteNonQuery("UPDATE Historico..Balanco set QuantAtual =(QuantAtual + " + Quant +") where CodEmpresa = " + Bal.CodEmpresa + " AND NumBalanco =" + Bal.NumBalanco + " AND CodProduto =" + Bal.CodProduto);
        }

        /// <summary>
        /// Reads the current QuantAtual only to show it in a yes/no prompt. The count is
        /// overwritten with Quant only when the user answers Yes, and the return value tells
        /// whether it was changed.
        /// </summary>
        public static bool AlterarQuant(Balanco Bal, int Quant)
        {
            var QuantAtual = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select QuantAtual from Historico..Balanco where CodEmpresa = " + Bal.CodEmpresa + " AND NumBalanco =" + Bal.NumBalanco + " AND CodProduto =" + Bal.CodProduto)));
            if (Geral.Message.Show("Deseja alterar a quantidade anterior " + QuantAtual + " para " + Quant + "??", TipoMensagem.Question, Mensagem.Question) == Convert.ToByte(ButoesMensagem.Yes))
            {
                DAL.ExecuteNonQuery(CommandSql.Select("UPDATE Historico..Balanco set QuantAtual =(" + Quant + ") where CodEmpresa = " + Bal.CodEmpresa + " AND NumBalanco =" + Bal.NumBalanco + " AND CodProduto =" + Bal.CodProduto));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same overwrite as AlterarQuant but with no prompt, sent through DataBaseHelper; it
        /// returns true whenever the UPDATE does not throw.
        /// </summary>
        public static bool AlterarQuantSM(Balanco Bal, int Quant)
        {
            var DataBase = new DataBaseHelper();
            DataBase.LimparParametros();
            DataBase.ExecuteNonQuery("UPDATE Historico..Balanco set QuantAtual =(" + Quant + ") where CodEmpresa = " + Bal.CodEmpresa + " AND NumBalanco =" + Bal.NumBalanco + " AND CodProduto =" + Bal.CodProduto);
            return true;
        }

        /// <summary>
        /// Builds the INSERT ... SELECT used by Inserir. Single quotes in Nome are doubled so the
        /// name stays one SQL string literal, and a null Nome is stored as an empty string. Cond is
        /// appended only when it is non-empty.
        /// </summary>
        private static string MontaInsert(Balanco Bal, string Cond)
        {
            string Insert = "INSERT INTO Historico..Balanco(CodEmpresa,NumBalanco,CodProduto,QuantAnt,QuantAtual,Data,Nome) " +
                  "SELECT Prodloja.CodEmpresa," + Bal.NumBalanco + ", Produto.CodPRoduto,COALESCE(ProdEstoque.Quantidade,0),0,getdate(),'" + (Bal.Nome ?? "").Replace("'", "''") + "'" +
                  "   FROM DETNEW..Produto" +
                  "   INNER JOIN DETNEW..ProdLoja" +
                  "   ON ProdLoja.CodProduto = Produto.CodProduto" +
                  "   LEFT JOIN DETNEW..ProdEstoque" +
                  "    ON ProdEstoque.CodProduto = Produto.CodProduto" +
                  "    AND ProdEstoque.CodEmpresa = ProdLoja.CodEmpresa" +
                  "  WHERE ProdLoja.CodEmpresa =" + Bal.CodEmpresa + (!string.IsNullOrEmpty(Cond) ? " AND " + Cond : "");
            return Insert;
        }

        /// <summary>
        /// Chooses a sample of products for a partial count and returns it as a filter for Inserir.
        /// The sample comes from recent activity at the store: outgoing transfers, sales, purchase
        /// invoices, incoming transfers, returns, products with negative stock that are absent from
        /// ProdSngpc, and cancelled pre-sales. Each category leaves out products already counted
        /// for the store in the last one or three days.
        /// </summary>
        public static string AmosBal(int CodEmpresa)
        {
            DataTable Dados = new DataTable();

            StringBuilder sb = new StringBuilder();

            // CodEmpresa is formatted into @Origem. The union is stored in #Temp with DISTINCT.
            // The final SELECT inner joins product line and price, so products without a ProdLinha
            // or ProdPreco row for the store are dropped. TOP limits (5 or 10) apply only to the
            // transfer, sale and invoice branches.
            string cmdSqlAmostra = string.Format(@"declare @Origem int = {0}		
				       			
select distinct Situacao, 
	   codproduto, 
	   DescricaoProduto, 
	   Quantidade, 
	   Estoque 
					
into #Temp from(

select top 5 'Transferencia' as Situacao, 
	   produto.codproduto, 
	   DescricaoProduto, 
	   TransfProduto.Qtde as Quantidade, 
	   ProdEstoque.Quantidade as Estoque 

from detnew..Transf
inner join detnew..TransfProduto on TransfProduto.CodTransf = Transf.CodTransf and TransfProduto.CodLojaOrigem = @Origem
inner join detnew..produto on produto.codproduto = TransfProduto.CodProduto
inner join detnew..prodestoque on prodestoque.codproduto = TransfProduto.CodProduto and prodestoque.CodEmpresa = @Origem
                    
where cast(DataStatusAtual as date) >= cast(getdate()-1 as date) 
	  and Transf.CodLojaOrigem in (@Origem) 
	  and Transf.Status in (1, 101)
	  and TransfProduto.CodProduto not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-1 as date) )
                    
union all

select  top 10 'Venda' as Situacao,
	    r.CodProduto_Cf,
		DescricaoProduto,
		Quantidade_Cf,
		quantidade  
		
from (

select codempresa_cf,
	   Cliente_cf ,
	   nrovendedor_cf,
	   codproduto_cf,
	   Quantidade_Cf,
	   PrecoUnitario_Cf,
	   (CASE WHEN PrecoTotal_cf = (Quantidade_cf *0.01) THEN  (Quantidade_Cf * PrecoUnitario_Cf) ELSE PrecoTotal_cf END) as PrecoTotal_cf ,
	   DataHora_Cf,Status_Cf,PrecoCad_cf,COALESCE(Prevenda_cf,0) as Prevenda_cf 
	   
from caixa..cupomfiscal 

where Status_cf IN('F','N') and CAST(DataHora_Cf as date) between cast(getdate()-3 as date) and cast(getdate() as date) 
	  and CodEmpresa_cf = @Origem

UNION ALL 

select prevenda.codempresa,
	   CodPessoa,
	   prevenda.NumVendedor,
	   CodProduto,
	   QuantSol *-1,
	   Preco*-1,(QuantSol *Pliquido)*-1,Data,
	   'F',PrecoCad,
	   PRevenda.NumPrevenda  
	   
from DETNEW..PreVenda 
inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa 

where Status ='D' and cast(Data as date) between cast(getdate()-3 as date) and cast(getdate() as date)  AND Prevenda.CodEmpresa = @Origem 

union all

SELECT CODEMPRESA_LC,
	   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col5_Lc)) as Numeric(18,0)),
	   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col1_Lc)) as int),
	   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col2_Lc)) as VARCHAR),
	   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col3_Lc)) as int),
	   ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col3_Lc)) as int)),
	   (CASE WHEN cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) = (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col3_Lc)) as int) *0.01) THEN  (cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col3_Lc)) as int) * ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col3_Lc)) as int))) ELSE cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col4_Lc)) as Numeric(18,2)) END),
	   DATAHORA_LC, 'N' as STATUS_CF,
	   cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col8_Lc)) as Numeric(18,2)),
	   COALESCE(cast( convert(varchar(20),DECRYPTBYPASSPHRASE('CHAVE_PLACEHOLDER',Col7_Lc)) as Numeric(18,0)),0)  
	   
FROM CAIXA..LOGCAIXA 

WHERE CAST(DATAHORA_LC AS DATE) BETWEEN cast(getdate()-3 as date) and cast(getdate() as date) AND CodEmpresa_Lc = @Origem

) as r

inner join detnew..produto on produto.CodProduto = r.CodProduto_Cf
inner join detnew..ProdEstoque on prodestoque.CodProduto = r.CodProduto_Cf and ProdEstoque.CodEmpresa = r.CodEmpresa_cf

where r.CodProduto_Cf not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-3 as date) )

union all

select top 5 'Entrada' as situacao,
	   itens.CodProduto,
	   DescricaoProduto,
	   itens.Quantidade,
	   prodestoque.Quantidade 
	   
from detnew..NfEntradaItens as itens
inner join detnew..NfEntradaCab as cab on cab.NumNF = itens.NumNF and cab.ChaveNFE = itens.ChaveNFE
inner join detnew..produto on produto.CodProduto = itens.CodProduto
inner join detnew..ProdEstoque on ProdEstoque.CodProduto = itens.CodProduto and ProdEstoque.CodEmpresa = itens.CodEmpresa

where cast(cab.DataEmissao as date) between  cast(getdate()-3 as date) and cast(getdate() as date)  and cab.CodEmpresa = @Origem 
	  and itens.CodProduto not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-3 as date) )

union all

select top 5 'Transferencia' as Situacao, 
	   produto.codproduto, 
	   DescricaoProduto, 
	   TransfProduto.QtdeRecebida, 
	   ProdEstoque.Quantidade as Estoque 
	   

from detnew..Transf
inner join detnew..TransfProduto on TransfProduto.CodTransf = Transf.CodTransf and TransfProduto.CodLojaDestino = @Origem
inner join detnew..produto on produto.codproduto = TransfProduto.CodProduto
inner join detnew..prodestoque on prodestoque.codproduto = TransfProduto.CodProduto and prodestoque.CodEmpresa = @Origem


where cast(DataStatusAtual as date) between  cast(getdate()-3 as date) and cast(getdate() as date) 
	  and Transf.CodLojaDestino in (@Origem) and Transf.Status = 2
	  and TransfProduto.CodProduto not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-1 as date) )

union all

select 'Devolução' as Situacao, 
	   produto.codproduto, 
	   DescricaoProduto, 
	   sum(QuantSol) as QuantSol, 
	   Quantidade 

from(

select prevenda.codempresa, 
	   CodPessoa, 
	   prevenda.NumVendedor, 
	   CodProduto, 
	   Data, 
	   PrecoCad, 
	   PRevenda.NumPrevenda, 
	   QuantSol

from DETNEW..PreVenda
inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa

where Status = 'D' and cast(Data as date) between  cast(getdate()-3 as date) 
	  and cast(getdate() as date)  AND Prevenda.CodEmpresa like @Origem

) as result

inner join detnew..produto on produto.codproduto = result.CodProduto
inner join detnew..prodestoque on prodestoque.CodProduto = result.CodProduto and prodestoque.CodEmpresa = @Origem

where result.CodProduto not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-3 as date) )

group by produto.codproduto, 
		 produto.descricaoproduto, 
		 Quantidade

union all

select 'Negativo' as Situacao, 
	   Produto.CodProduto, 
	   Produto.DescricaoProduto, 
	   Quantidade, 
	   ProdEstoque.Quantidade 
	   
from detnew..Produto
inner join detnew..ProdEstoque on ProdEstoque.CodProduto = Produto.CodProduto and ProdEstoque.CodEmpresa = @Origem

where ProdEstoque.Quantidade < 0 
	  and Produto.CodProduto not in (select CodProduto from detnew..ProdSngpc)

union all

select 'Exclusão',
	   prevendaprod.CodProduto,
	   DescricaoProduto,
	   prevendaprod.QuantSol,
	   Quantidade 
	   
from detnew..PreVendaprod
inner join detnew..prevenda on prevenda.NumPrevenda = PreVendaProd.NumPrevenda and prevenda.CodEmpresa = prevendaprod.CodEmpresa
inner join detnew..ProdEstoque on ProdEstoque.CodProduto = PreVendaProd.CodProduto and prevendaprod.CodEmpresa = ProdEstoque.CodEmpresa
inner join detnew..produto on produto.CodProduto = prevendaprod.CodProduto

where cast(data as date) > getdate() - 3 AND PrevendaPROD.CodEmpresa like @Origem 
	  and prevenda.Status = 'C'
	  and PreVendaProd.CodProduto not in (select CodProduto from Historico..Balanco where CodEmpresa = @Origem and cast(Data as date) >= cast(getdate()-3 as date) )

) as result order by Situacao, descricaoproduto


select @Origem as CodEmpresa,
	   Situacao,
	   T.CodProduto,
	   t.DescricaoProduto,
	   Quantidade,
	   Estoque,
	   PrecoCusto,
	   descricao as linha 

from #Temp as T
inner join detnew..produto on produto.codproduto = t.codproduto
inner join detnew..prodlinha on prodlinha.codlinha = produto.codlinha
inner join detnew..ProdPreco on prodpreco.CodProduto = T.CodProduto and prodpreco.CodEmpresa = @Origem

order by descricao,
		 t.DescricaoProduto

drop table #Temp", CodEmpresa);
            // The batch returns only one result set, the final SELECT, because SELECT INTO returns
            // no rows to the client. Only its CodProduto column is used below.
            Dados.Load(DAL.GetDataReader(CommandSql.Select(cmdSqlAmostra)));

            // The trailing semicolon ends up at the end of the INSERT built by MontaInsert. If the
            // sample is empty, the clause is "IN(NULL)", which matches no product.
            return "PRODUTO.CODPRODUTO IN(" + (Dados.Rows.Count == 0 ? "NULL" : string.Join(",", Dados.Rows.OfType<DataRow>().Select(x => x.Field<int>("CodProduto")).ToList())) + ");";
        }

        /// <summary>
        /// Writes the counted quantities of a batch into ProdEstoque and logs each one in
        /// MovimentacoesProd with Tipo INVENTARIO, the old and new quantities, the time, and the
        /// approving user. Commands are prepared first and then run together in one transaction.
        /// </summary>
        public static void Aplicar(Balanco Bal, string UsrAprovou)
        {
            int _CountItens = 0;
            // Formatted day first, which matches the SET DATEFORMAT DMY that precedes each INSERT,
            // so the server reads the day and month in the right order.
            string Data = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss");

            List<IDbCommand> listaCmds = new List<IDbCommand>();
            StringBuilder SQLUpdate = new StringBuilder();
            StringBuilder SQLInserir = new StringBuilder();

            // Fetched once, so every log row written by this call shares the same NumLanc.
            int NumLanc = HistoricoProduto.MovimentacoesProd.ProxLanc();

            var PrecoNovo = DAL.GetDataReader(CommandSql.Select("select CodProduto, QuantAnt,QuantAtual from Historico..Balanco where Balanco.CodEmpresa = " + Bal.CodEmpresa + " AND Balanco.NumBalanco =" + Bal.NumBalanco));

            while (PrecoNovo.Read())
            {
                // Each tuple starts with a comma, and Remove(0, 1) strips the first one before the
                // text is used. The user name has its quotes doubled, just like Nome in
                // MontaInsert.
                SQLInserir.Append(",(" + NumLanc + "," + Bal.CodEmpresa + "," + PrecoNovo.GetValue(0) + ",'INVENTARIO','" + PrecoNovo.GetValue(1) + "','" + PrecoNovo.GetValue(2) + "','" + Data + "','"+(UsrAprovou ?? "").Replace("'", "''")+"')");

                // The VALUES tuple is (CodEmpresa, CodProduto, QuantAnt, QuantAtual). In the
                // UPDATE it is named Tmp(CodEmpresa, CodProduto, QuantAnt, Quantidade), so the
                // stock is set to QuantAtual.
                SQLUpdate.Append(",(" + Bal.CodEmpresa + "," + PrecoNovo.GetValue(0) + "," + PrecoNovo.GetValue(1) + "," + PrecoNovo.GetValue(2) + ")");

                _CountItens++;

                // Every 300 rows, an INSERT and UPDATE pair is queued, which keeps each VALUES
                // list under SQL Server's 1000-row limit for INSERT. For example, 650 rows give
                // two full pairs inside the loop and one pair of 50 rows after it, so six commands
                // in total.
                if (_CountItens == 300)
                {
                    listaCmds.Add(CommandSql.Select("SET DATEFORMAT DMY;INSERT INTO Historico..MovimentacoesProd(NumLanc,CodEmpresa,CodProduto,Tipo,ValorAntigo,NovoValor,DataHora,UsrMov) VALUES " + SQLInserir.Remove(0, 1)));
                    listaCmds.Add(CommandSql.Select("Update PE Set PE.Quantidade = Tmp.Quantidade From SoldarenNew..ProdEstoque PE Join ( Values " + SQLUpdate.Remove(0, 1) + ") Tmp (CodEmpresa,CodProduto,QuantAnt,Quantidade) On PE.CodProduto = Tmp.CodProduto and PE.CodEmpresa = Tmp.CodEmpresa "));
                    SQLInserir.Remove(0, SQLInserir.Length);
                    SQLInserir = new StringBuilder();
                    SQLUpdate.Remove(0, SQLUpdate.Length);
                    SQLUpdate = new StringBuilder();
                    _CountItens = 0;
                }
            }

            // Queues the remaining rows; a batch with no rows queues no commands at all.
            if (SQLInserir.Length > 0)
            {
                listaCmds.Add(CommandSql.Select("SET DATEFORMAT DMY;INSERT INTO Historico..MovimentacoesProd(NumLanc,CodEmpresa,CodProduto,Tipo,ValorAntigo,NovoValor,DataHora,UsrMov) VALUES " + SQLInserir.Remove(0, 1)));
                listaCmds.Add(CommandSql.Select("Update PE Set PE.Quantidade = Tmp.Quantidade From SoldarenNew..ProdEstoque PE Join ( Values " + SQLUpdate.Remove(0, 1) + ") Tmp (CodEmpresa,CodProduto,QuantAnt,Quantidade) On PE.CodProduto = Tmp.CodProduto and PE.CodEmpresa = Tmp.CodEmpresa "));
                SQLInserir.Remove(0, SQLInserir.Length);
                SQLUpdate.Remove(0, SQLUpdate.Length);
            }
            TransactionOptions transactionOptions = new TransactionOptions();
            transactionOptions.IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted;
            transactionOptions.Timeout = TimeSpan.MaxValue;


            try
            {
                // All queued commands run under one ambient transaction, so the log rows and stock
                // updates are kept together or lost together. Complete marks the scope to commit
                // on dispose; if ExecuteListCommand throws, Complete is never reached and disposal
                // rolls back.
                using (TransactionScope transactionScope = new TransactionScope(TransactionScopeOption.Required, transactionOptions))
                {
                    DAL.ExecuteListCommand(listaCmds, false);
                    transactionScope.Complete();
                    Geral.Message.Show("Gravado com sucesso!");
                }
            }
            catch (TransactionAbortedException)
            {
                // The exception is rethrown after the rollback call, so the caller still sees the
                // failure.
                Transaction.Current.Rollback();
                throw;
            }
        }
    }
}
