/*
 * Produces a list of consistency errors found in the movement, prescription and product records of
 * one store for a period. ConsultarMovimentacoes first calls ConsultarDadosInventario, which loads
 * DadosLoja and sets DataInventario and NumeroInventario. Those values, with NumeroDaLoja and the
 * two period dates, then replace bracketed placeholders in one large SQL text. That query unions
 * many independent checks into rows of error text, store, document, date and type, which
 * CriarListaDeProdutosMovimentacao copies into ProdutoMovimentacao objects. DataInicial, DataFinal
 * and NumeroDaLoja must be set before the call.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Sngpc.Helpers;
using EvveTia.Classes.Sngpc.Relatorios.Modelos;
using DalviZa.Db;

#endregion

namespace EvveTia.Classes.Sngpc.Relatorios
{
    public class RelatorioErrosPeriodo
    {
        public DateTime DataInicial { get; set; }
        public int NumeroDaLoja { get; set; }
        public DateTime DataFinal { get; set; }
        public DateTime DataInventario { get; set; }
        public uint NumeroExercicio { get; set; }
        public int NumeroInventario { get; set; }
        public uint Mes { get; set; }
        public string NumeroLicenca { get; set; }
        public string Listas { get; set; }
        public DadosLoja DadosLoja { get; set; }
        public string NomeFarmaceutico { get; set; }

        /// <summary>
        /// Rows of the first check carry Tp 2 and come back as 'PRODUTOS'. Every row of the nested
        /// derived table r carries Tp 1 and comes back as 'RECEITAS', including product-level
        /// checks that use 0 for store and document and GETDATE() as date. UNION drops duplicate
        /// rows, and results are sorted by Tp, then date.
        /// </summary>
        public List<ProdutoMovimentacao> ConsultarMovimentacoes()
        {
            ConsultarDadosInventario();

            // Decides below whether the MS-versus-ANVISA check is appended: only when
            // Prod_CadAnvisa has at least one row.
            var possuiCadastroAnvisa = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COUNT(*) from SNGPC..Prod_CadAnvisa ")));

            // The text is left open inside derived table r, so the optional branch can join with
            // another UNION before the closing text added later. @TEntradas holds the entry total
            // per product, store and lot for the period, used by that branch. The first check
            // flags each non-entry movement whose quantity exceeds EstoqueAnt. EstoqueAnt is the
            // NumInv inventory quantity for that product and lot plus the signed sum (entries +1,
            // others −1) of earlier AConfirm_Mov = 0 movements after DataInventario. Earlier means
            // a smaller string key built from the date (style 11, slashes removed), Tipo_Mov and
            // ID_Mov.
            var sql = @"declare @DataUltInv as datetime declare @DataUltArq as datetime declare @TTEmp as table(CodProduto bigint, Loja int, IdRec bigint) declare @TEntradas as table(CodProduto bigint, Loja int, Lote varchar(50),Quantidade int) set @DataUltInv = (select MAX(data_inv) from SNGPC..Inventario where Status_Inv = 1 and Loja_Inv = [Loja] ) set @DataUltArq = (select MAX(dataFim_ctr) from SNGPC..controle where Loja_Ctr = [Loja] AND Status_Ctr > 1) insert into @TEntradas select CodProd_Mov,Loja_Mov,Lote_Mov,SUM(Quantidade_Mov) from SNGPC..Movimentacoes where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' and Tipo_Mov = 1 group by CodProd_Mov, Loja_Mov, Lote_Mov; insert @TTEmp select CodProd_Mov, loja_mov, MAX(numdocumento_mov)from SNGPC..Movimentacoes  where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between @DataUltInv and @DataUltArq and Tipo_Mov = 2  group by CodProd_Mov, loja_mov; SELECT DescErro,Loja_Mov,NumDocumento_Mov,Data_Mov,case when tp=1 then'RECEITAS' ELSE 'PRODUTOS' END as Tp FROM( select 'A ' + CASE Tipo_mov WHEN '2' THEN 'VENDA' WHEN '3' THEN 'PERDA' WHEN '4' THEN 'SAIDA POR NOTA' END +' DO PRODUTO ('+ CAST(CodProd_Mov as varchar) +' - '+ DescricaoProduto +' Lote: '+ Lote_Mov  + ' Qtd: '+ CAST( Quantidade_Mov as varchar) +') E MAIOR Q ESTOQUE.:'+ cast(EstoqueAnt as varchar)as DescErro ,Loja_Mov,NumDocumento_Mov,Data_Mov,2 as Tp  from( SELECT MS.*,COALESCE(quantidade_inv,0) as QuantInv,COALESCE(quantidade_inv,0)+ COALESCE((
              select 
              sum(Quantidade_Mov * CASe when Tipo_Mov = 1 THEN 1 ELSE -1 END) as Estoque
              from SNGPC..Movimentacoes as MV
              where MV.Loja_Mov = [Loja]
              and MV.CodProd_Mov = MS.CodProd_Mov
              AND MV.lote_mov = MS.Lote_mov 
				AND MV.Data_Mov >'[DataInventario]' 
				and replace(convert(varchar,MV.data_mov,11),'/','') + CAST(MV.Tipo_Mov as varchar) + CAST(MV.ID_Mov as varchar) < replace(convert(varchar,MS.data_mov,11),'/','') + CAST(MS.Tipo_Mov as varchar) + CAST(MS.ID_Mov as varchar)
                  and MV.AConfirm_Mov =0 
           ),0) as EstoqueAnt
          from SNGPC..movimentacoes as MS
          LEFT JOIN SNGPC..Inventario 
           on CodProduto_Inv = CodProd_Mov 
           and Lote_Inv = Lote_Mov 
           and Loja_Inv = Loja_Mov
          and Numero_Inv = [NumInv]
        where Loja_Mov =[Loja] AND Tipo_Mov <>1 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59'
        and AConfirm_Mov =0
    ) as res
    left join DETNEW..Produto 
     on Produto.CodProduto = CodProd_Mov
     where res.EstoqueAnt < Quantidade_Mov  

             UNION select distinct 'DATAS DIVERGENTES NOS PRODUTOS' ,Loja_Mov,NumDocumento_Mov,Data_Mov,1 from SNGPC..Movimentacoes where Tipo_Mov =2 and NumDocumento_Mov in(
select NumDocumento_Mov from(
select NumDocumento_Mov,COUNT(distinct Data_Mov)as total from SNGPC..movimentacoes where Tipo_Mov =2 and Loja_mov = [Loja]
and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59'
group by Tipo_Mov, numdocumento_mov
)as m where total >1
) 

UNION select distinct 'DATA PRESCRICAO INVALIDA' ,Loja_Mov,NumDocumento_Mov,Data_Mov,1 from SNGPC..Movimentacoes inner join SNGPC..Receitas on ID_Rec = NumDocumento_Mov 
where Data_Rec >Data_Mov and Loja_mov = [Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59'

UNION  select *,1 from(
select case when tipo_rec<5 THEN 
	case when tipo_rec>1 and Numero_Rec =0 THEN 'RECEITA SEM NUMERO' ELSE 
	CASE WHEN coalesce(Nome_Comp,'') ='' THEN'COMPRADOR SEM NOME' ELSE 
	CASE WHEN  coalesce(numerodoc_comp,'') ='' THEN 'COMPRADOR SEM DOC' ELSE 
	CASE when Data_Rec < DATEADD(DAY,-30,(select max(data_mov) from SNGPC..Movimentacoes where Loja_Mov = Loja_Rec AND NumDocumento_Mov = ID_Rec and Tipo_Mov =2)) THEN'DATA ULTRAPASSADA' END 
	END
	END END
  ELSE 
	 CASE WHEN Data_Rec < DATEADD(DAY,-10,(select max(data_mov) from SNGPC..Movimentacoes where Loja_Mov = Loja_Rec AND NumDocumento_Mov = ID_Rec and Tipo_Mov =2)) THEN'DATA ULTRAPASSADA'  END END as Erro,Loja_rec,ID_Rec,Data_Rec  from SNGPC..Receitas left join SNGPC..Comprador on Id_Comp = Comprador_Rec 
where ID_Rec in(select NumDocumento_Mov from SNGPC..movimentacoes Where Loja_Rec =[Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')
    UNION SELECT case when coalesce(registro_presc,'0') ='0' THEN 'PRESCRITOR SEM REGISTRO' END,Loja_rec,ID_Rec,Data_Rec 
 from  SNGPC..Receitas left join SNGPC..prescritores on Id_Presc = Prescritor_Rec 
where ID_Rec in(select NumDocumento_Mov from SNGPC..movimentacoes Where Loja_Rec =[Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')
UNION  select 'NUMERO REGISTRO MS INVALIDO CodProduto .: '+ cast(Produto.CodProduto as varchar) ,0,0,GETDATE() from DETNEW..produto where CodProduto in(
select codprod_mov from SNGPC..Movimentacoes where Loja_mov =[Loja] and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')
and LEN(NumRegistroMS)<>13

UNION
select 'CADASTRO INVALIDO CodProduto .: '+ cast(Produto.CodProduto as varchar) ,0,0,GETDATE() from DETNEW..produto where CodProduto in(
select codprod_mov from SNGPC..Movimentacoes where Loja_mov =[Loja] and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')
and CodProduto not in(select CodProduto from DETNEW..ProdSNGPC)

UNION
select 'Classe Terapeutica diferente da anvisa CodProduto .: '+ CAST(CodProd_Mov as varchar)
 + ' Cadastro Atual :' + case when ProdSngpc.ClasseTer =1 then 'ANTIMICROBIANO' ELSE 'CONTROLADO' END 
 + ' Cadastro Anvisa :' + case when prod_cadAnvisa.ClasseTer_anv =1 then 'ANTIMICROBIANO' ELSE 'CONTROLADO' END,0,0,GETDATE() from SNGPC..Movimentacoes
  inner join DETNEW..Produto on Produto.CodProduto = Movimentacoes.CodProd_Mov
  inner join DETNEW..ProdSngpc on ProdSngpc.CodProduto = Movimentacoes.CodProd_Mov
  inner join SNGPC..prod_cadAnvisa on MsProd_anv = Produto.NumRegistroMS
  where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' 
   and ProdSngpc.ClasseTer <> prod_cadAnvisa.ClasseTer_anv
  ";

            // Reports movements with Tipo_Mov > 1 that meet two conditions. First, their lot has
            // no Prod_Estoque_ANVISA row for the product's own MS number. Second, no @TEntradas
            // row for the same product, store and lot covers the moved quantity. The message shows
            // one other ANVISA MS for that lot, skipping MS numbers of products marked
            // MedControlado = 'S'.
            if (possuiCadastroAnvisa > 0)
                sql += @" UNION select 'O Produto ' + cast(CodProd_mov as varchar) +' Lote (' + lote_mov +') esta com MS diferente da anvisa. Ms Cadastro: ' + cast(Produto.NumregistroMS as varchar) + ' Ms Anvisa: '+ 
  (select top 1 MsProd_EstA from SNGPC..Prod_Estoque_ANVISA where Lote_EstA = Lote_Mov and MsProd_EstA <> produto.NumRegistroMS and MsProd_EstA not in(select NumRegistroMS from soldarenNEW..Produto where MedControlado = 'S')),0,0,GETDATE() from SNGPC..Movimentacoes
  inner join DETNEW..Produto on Produto.CodProduto = Movimentacoes.CodProd_Mov
  left join @TEntradas TE on TE.CodProduto = Movimentacoes.CodProd_Mov and TE.Loja = Movimentacoes.Loja_Mov 
and TE.Lote = Movimentacoes.Lote_Mov and TE.Quantidade >= Movimentacoes.Quantidade_Mov
  left join SNGPC..prod_estoque_anvisa on MsProd_esta = Produto.NumRegistroMS and lote_esta = movimentacoes.lote_mov
 where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' 
 and Tipo_Mov > 1 and TE.CodProduto is null and MsProd_esta is null ";

            // Closes r and keeps only rows whose Erro is not NULL. The checks there use CASE
            // without ELSE, so a record with no problem yields NULL and drops out. For tipo_rec
            // below 5 the first failing test wins, in this order: missing number (only when
            // tipo_rec > 1), buyer name, buyer document, then a Data_Rec more than 30 days before
            // the recipe's last sale movement. Other types only get the date test, with 10 days.
            sql += " )as r where Erro is not null ) as tabErros ORDER BY Tp,data_mov ";

            // Plain text replacement at every occurrence; dates go in as dd/MM/yyyy text, and
            // [DataInventario] and [NumInv] receive the values chosen by DefinirDataDoInventario.
            sql = sql.Replace("[Loja]", NumeroDaLoja.ToString())
                .Replace("[NumInv]", NumeroInventario.ToString())
                .Replace("[DataInventario]", DataInventario.ToString("dd/MM/yyyy"))
                .Replace("[DataIni]", DataInicial.ToString("dd/MM/yyyy"))
                .Replace("[DataFim]", DataFinal.ToString("dd/MM/yyyy"));

            var dataTable = DAL.GetDataTable(CommandSql.Select(sql));

            var produtos = CriarListaDeProdutosMovimentacao(dataTable);

            return produtos;
        }

        /// <summary>
        /// Maps the five output columns by name: Loja_Mov goes to CodEmpresa, and Tp, already
        /// 'RECEITAS' or 'PRODUTOS', goes to TipoErro. Every value passes through ToString, so
        /// Data_Mov becomes text in the current culture's format.
        /// </summary>
        private List<ProdutoMovimentacao> CriarListaDeProdutosMovimentacao(DataTable dataTable)
        {
            var produtos = new List<ProdutoMovimentacao>();

            for (var i = 0; i < dataTable.Rows.Count; i++)
                produtos.Add(new ProdutoMovimentacao
                {
                    DescErro = dataTable.Rows[i]["DescErro"].ToString(),
                    CodEmpresa = dataTable.Rows[i]["Loja_Mov"].ToString(),
                    NumDocumentoMov = dataTable.Rows[i]["NumDocumento_Mov"].ToString(),
                    DataMov = dataTable.Rows[i]["Data_Mov"].ToString(),
                    TipoErro = dataTable.Rows[i]["Tp"].ToString()
                });

            return produtos;
        }

        /// <summary>
        /// Order matters: DadosLoja is loaded first, then DefinirDataDoInventario sets the
        /// inventory values the query placeholders need.
        /// </summary>
        private void ConsultarDadosInventario()
        {
            DadosLoja = new DadosLoja(NumeroDaLoja);
            DadosLoja.ConsultarDadosLoja();
            DefinirDataDoInventario();
        }

        /// <summary>
        /// Chooses the inventory used as the stock baseline. NumeroInventario is reset to 0 first,
        /// so a store without inventories keeps 0 while DataInventario becomes SQL Server's
        /// smallest datetime.
        /// </summary>
        private void DefinirDataDoInventario()
        {
            NumeroInventario = 0;
            // Unlike the balancete query, this MAX does not filter on Status_Inv, so any inventory
            // of the store counts.
            var sql = $"SELECT MAX(Data_Inv) FROM SNGPC..Inventario WHERE Loja_inv = {NumeroDaLoja}";
            var dados = DAL.ExecuteScalar(CommandSql.Select(sql));

            if (dados == null || dados == DBNull.Value)
            {
                //empresa nova que nao possui inventario
                DataInventario = System.Data.SqlTypes.SqlDateTime.MinValue.Value;
                return;
            }

            DataInventario = Convert.ToDateTime(dados);

            // Compares full DateTime values, time of day included. When the period starts on or
            // after the latest inventory, the two >= queries return that latest date and the
            // smallest number recorded on it.
            if (DataInicial >= DataInventario)
            {
                sql =
                    $"SELECT MIN(Numero_Inv) FROM SNGPC..Inventario WHERE Loja_inv = {NumeroDaLoja} AND Data_Inv >= '{DataInventario:dd/MM/yyyy}'";
                NumeroInventario = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select(sql)));
                sql =
                    $"SELECT MIN(Data_Inv) FROM SNGPC..Inventario WHERE Loja_inv =  {NumeroDaLoja} AND Data_Inv >= '{DataInventario:dd/MM/yyyy}'";
                DataInventario = Convert.ToDateTime(DAL.ExecuteScalar(CommandSql.Select(sql)));
            }
            else
            {
                // Otherwise the oldest inventory before the latest becomes the baseline. With no
                // earlier inventory, COALESCE sets NumeroInventario to 1. If MIN(Data_Inv) then
                // comes back as DBNull, Convert.ToDateTime throws and the catch leaves
                // DataInventario at the latest date.
                try
                {
                    sql =
                        $"SELECT COALESCe(MIN(Numero_Inv),1) from SNGPC..Inventario where Loja_inv =  {NumeroDaLoja} AND Data_Inv <'{DataInventario:dd/MM/yyyy}'";
                    NumeroInventario = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select(sql)));
                    sql =
                        $"SELECT MIN(Data_Inv) from SNGPC..Inventario where Loja_inv = {NumeroDaLoja} AND Data_Inv<'{DataInventario:dd/MM/yyyy}'";
                    DataInventario = Convert.ToDateTime(DAL.ExecuteScalar(CommandSql.Select(sql)));
                }
                catch
                {
                    //empresa nova que nao possui inventario
                }
            }
        }
    }
}
