/*
 * Queries the SNGPC and product databases for one store. ErrosPeriodo and Validacoes check a
 * period's movements, prescriptions and product records, and return the problems as table rows or
 * text lines. UltimoEnvio and BuscarPrimMov start from the end date of the latest control row.
 * ListarArquivosEnviados and AlterarStatus read and update the Controle rows, which carry each
 * file's period, status and hash. Every method is static and builds its own SQL from the store
 * number and dates, so the methods share database tables but no memory. A control status above 1
 * is read as accepted, and exactly 1 as not yet verified.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;

namespace EvveTia.Classes.Sngpc
{
    /// <summary>
    /// One Controle row as ListarArquivosEnviados fills it; AlterarStatus reads only its Hash.
    /// </summary>
    public class ArquivoSngpc
    {
        public DateTime DataIni { get; set; }
        public DateTime DataFim { get; set; }
        public int Status { get; set; }
        public string Hash { get; set; }
        public string Retorno { get; set; }
        /// <summary>
        /// Set once when the row is read: "SIM" when Status is above 1, otherwise "NÃO". Changing
        /// Status afterwards leaves it as it was.
        /// </summary>
        public string Aceito { get; set; }

        /// <summary>
        /// Returns the store's problems between dataInicial and dataFinal as rows of DescErro,
        /// Loja_Mov, NumDocumento_Mov, Data_Mov and Tp. A UNION gathers the checks: outgoing
        /// movements above the lot's stock, sale documents with several dates, and prescriptions
        /// dated after the sale. It also reports prescriptions without a number, buyer name or
        /// buyer document, and prescriptions too old before the document's last sale (30 days when
        /// tipo_rec is below 5, otherwise 10). Prescribers without a registration are listed, as
        /// are products whose MS is not 13 characters, that lack a ProdSNGPC row, or whose class
        /// differs from the Anvisa table.
        /// </summary>
        public static DataTable ErrosPeriodo(int loja, DateTime dataInicial, DateTime dataFinal)
        {
            // MAX returns NULL when the store has no inventory: the number is then 0 and the date
            // the earliest one the server accepts.
            object numeroInv = new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT MAX(Numero_Inv) from sngpc..Inventario where Loja_inv = " + loja, 120, CommandType.Text), false);
            int inventario = numeroInv == DBNull.Value ? 0 : Convert.ToInt32(numeroInv);
            object dataInv = new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT MAX(Data_Inv) from sngpc..Inventario where Loja_inv = " + loja, 120, CommandType.Text), false);
            // Feeds [DataInventario] in the stock subquery. It takes the latest inventory of any
            // status, while @DataUltInv inside the SQL counts only Status_Inv = 1.
            DateTime dataultimoinv = dataInv == DBNull.Value ? System.Data.SqlTypes.SqlDateTime.MinValue.Value : Convert.ToDateTime(dataInv);

            // Decides whether the lot MS comparison is appended to the query.
            int produtosucompativeis = Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT COUNT(*) from SNGPC..Prod_CadAnvisa ", 120, CommandType.Text), false));

            // EstoqueAnt is the lot's quantity in the store's latest inventory number (0 when the
            // lot is absent), plus every movement with AConfirm_Mov = 0 after [DataInventario]
            // whose key sorts before this movement's key. Entries (Tipo_Mov 1) are added and all
            // other types subtracted. The key joins the date as yymmdd, the type and the ID as
            // text. Example: inventory 10, an earlier entry of 5 and an earlier sale of 3 give
            // EstoqueAnt 12, so a sale of 15 is reported with Tp 2. The other checks carry Tp 1.
            string command = "USE [SNGPC] declare @DataUltInv as datetime declare @DataUltArq as datetime declare @TTEmp as table(CodProduto bigint, Loja int, IdRec bigint) declare @TEntradas as table(CodProduto bigint, Loja int, Lote varchar(50),Quantidade int) set @DataUltInv = (select MAX(data_inv) from SNGPC..Inventario where Status_Inv = 1 and Loja_Inv = [Loja] ) set @DataUltArq = (select MAX(dataFim_ctr) from SNGPC..controle where Loja_Ctr = [Loja] AND Status_Ctr > 1) insert into @TEntradas select CodProd_Mov,Loja_Mov,Lote_Mov,SUM(Quantidade_Mov) from SNGPC..Movimentacoes where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' and Tipo_Mov = 1 group by CodProd_Mov, Loja_Mov, Lote_Mov; insert @TTEmp select CodProd_Mov, loja_mov, MAX(numdocumento_mov)from SNGPC..Movimentacoes  where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between @DataUltInv and @DataUltArq and Tipo_Mov = 2  group by CodProd_Mov, loja_mov; SELECT DescErro,Loja_Mov,NumDocumento_Mov,Data_Mov,case when tp=1 then'RECEITAS' ELSE 'PRODUTOS' END as Tp FROM( select 'A ' + CASE Tipo_mov WHEN '2' THEN 'VENDA' WHEN '3' THEN 'PERDA' WHEN '4' THEN 'SAIDA POR NOTA' END +' DO PRODUTO ('+ CAST(CodProd_Mov as varchar) +' - '+ DescricaoProduto +' Lote: '+ Lote_Mov  + ' Qtd: '+ CAST( Quantidade_Mov as varchar) +') E MAIOR Q ESTOQUE.:'+ cast(EstoqueAnt as varchar)as DescErro ,Loja_Mov,NumDocumento_Mov,Data_Mov,2 as Tp  from( SELECT MS.*,COALESCE(quantidade_inv,0) as QuantInv,COALESCE(quantidade_inv,0)+ COALESCE((" +
               "               \tselect \tsum(Quantidade_Mov * CASe when Tipo_Mov = 1 THEN 1 ELSE -1 END) as Estoque" +
               "              \tfrom Movimentacoes as MV" +
               "              \twhere MV.Loja_Mov = [Loja]" +
               "              \tand MV.CodProd_Mov = MS.CodProd_Mov" +
               "              \tAND MV.lote_mov = MS.Lote_mov " +
               "\t\t\t\tAND MV.Data_Mov >'[DataInventario]' " +
               "\t\t\t\tand replace(convert(varchar,MV.data_mov,11),'/','') + CAST(MV.Tipo_Mov as varchar) + CAST(MV.ID_Mov as varchar) < replace(convert(varchar,MS.data_mov,11),'/','') + CAST(MS.Tipo_Mov as varchar) + CAST(MS.ID_Mov as varchar)" +
               "          \t\tand MV.AConfirm_Mov =0 " +
               "          \t\t),0) as EstoqueAnt" +
               "          \t\tfrom SNGPC..movimentacoes as MS" +
               "          \t\tLEFT JOIN SNGPC..Inventario " +
               "          \t\t\ton CodProduto_Inv = CodProd_Mov " +
               "          \t\t\tand Lote_Inv = Lote_Mov " +
               "          \t\t\tand Loja_Inv = Loja_Mov" +
               "          \t\t\tand Numero_Inv = [NumInv]" +
               "          \t\twhere Loja_Mov =[Loja] AND Tipo_Mov <>1 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59'" +
               "          \t\tand AConfirm_Mov =0 " +
               "   ) as res" +
               "    left join DETNEW..Produto " +
               "    on Produto.CodProduto = CodProd_Mov " +
               "    where res.EstoqueAnt < Quantidade_Mov " +
               "\t             UNION select distinct 'DATAS DIVERGENTES NOS PRODUTOS' ,Loja_Mov,NumDocumento_Mov,Data_Mov,1 from SNGPC..Movimentacoes where Tipo_Mov =2 and NumDocumento_Mov in( select NumDocumento_Mov from( select NumDocumento_Mov,COUNT(distinct Data_Mov)as total from SNGPC..movimentacoes where Tipo_Mov =2 and Loja_mov = [Loja] and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' group by Tipo_Mov, numdocumento_mov )as m where total >1 ) UNION select distinct 'DATA PRESCRICAO INVALIDA' ,Loja_Mov,NumDocumento_Mov,Data_Mov,1 from SNGPC..Movimentacoes inner join SNGPC..Receitas on ID_Rec = NumDocumento_Mov  where Data_Rec >Data_Mov and Loja_mov = [Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' UNION  select *,1 from( select case when tipo_rec<5 THEN " +
               "\tcase when tipo_rec>1 and Numero_Rec =0 THEN 'RECEITA SEM NUMERO' ELSE " +
               "\tCASE WHEN coalesce(Nome_Comp,'') ='' THEN'COMPRADOR SEM NOME' ELSE " +
               "   CASE WHEN  coalesce(numerodoc_comp,'') ='' THEN 'COMPRADOR SEM DOC' ELSE " +
               "\tCASE when Data_Rec < DATEADD(DAY,-30,(select max(data_mov) from SNGPC..Movimentacoes where Loja_Mov = Loja_Rec AND NumDocumento_Mov = ID_Rec and Tipo_Mov =2)) THEN'DATA ULTRAPASSADA' END " +
               "\tEND" +
               "\tEND END ELSE " +
               "\tCASE WHEN Data_Rec < DATEADD(DAY,-10,(select max(data_mov) from SNGPC..Movimentacoes where Loja_Mov = Loja_Rec AND NumDocumento_Mov = ID_Rec and Tipo_Mov =2)) THEN'DATA ULTRAPASSADA'  END END as Erro,Loja_rec,ID_Rec,Data_Rec  from SNGPC..Receitas left join Comprador on Id_Comp = Comprador_Rec  where ID_Rec in(select NumDocumento_Mov from movimentacoes Where Loja_Rec =[Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')   " +
               "   UNION SELECT case when coalesce(registro_presc,0) =0 THEN 'PRESCRITOR SEM REGISTRO' END,Loja_rec,ID_Rec,Data_Rec   from  SNGPC..Receitas left join SNGPC..prescritores on Id_Presc = Prescritor_Rec  where ID_Rec in(select NumDocumento_Mov from movimentacoes Where Loja_Rec =[Loja] and Tipo_Mov =2 and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')" +
               "  UNION" +
               "  select 'NUMERO REGISTRO MS INVALIDO CodProduto .: '+ cast(Produto.CodProduto as varchar) ,0,0,GETDATE() from DETNEW..produto where CodProduto in(" +
               "  select codprod_mov from SNGPC..Movimentacoes where Loja_mov =[Loja] and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')" +
               "  and LEN(NumRegistroMS)<>13" +
               "  UNION" +
               "  select 'CADASTRO INVALIDO CodProduto .: '+ cast(Produto.CodProduto as varchar) ,0,0,GETDATE() from DETNEW..produto where CodProduto in(" +
               "  select codprod_mov from SNGPC..Movimentacoes where Loja_mov =[Loja] and Data_Mov between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59')" +
               "  and CodProduto not in(select CodProduto from DETNEW..ProdSNGPC)" +
               "  UNION" +
               "  select 'Classe Terapeutica diferente da anvisa CodProduto .: '+ CAST(CodProd_Mov as varchar) + ' Cadastro Atual :' + case when ProdSngpc.ClasseTer =1 then 'ANTIMICROBIANO' ELSE 'CONTROLADO' END + ' Cadastro Anvisa :' + case when prod_cadAnvisa.ClasseTer_anv =1 then 'ANTIMICROBIANO' ELSE 'CONTROLADO' END ,0,0,GETDATE() from SNGPC..Movimentacoes" +
               "    inner join DETNEW..Produto on Produto.CodProduto = Movimentacoes.CodProd_Mov" +
               "  inner join DETNEW..ProdSngpc on ProdSngpc.CodProduto = Movimentacoes.CodProd_Mov" +
               "  inner join SNGPC..prod_cadAnvisa on MsProd_anv = Produto.NumRegistroMS" +
               "  where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' " +
               "  and ProdSngpc.ClasseTer <> prod_cadAnvisa.ClasseTer_anv  ";

            // The MS comparison reads Prod_Estoque_ANVISA and @TEntradas, which holds the period's
            // entries summed per product, store and lot. It is left out when Prod_CadAnvisa has no
            // rows.
            if (produtosucompativeis > 0)
            {
                // Reports outgoing movements whose product MS and lot pair has no
                // Prod_Estoque_ANVISA row, and whose lot had no period entry summing at least the
                // movement's quantity. The message quotes the first MS that table lists for the
                // lot other than the product's own.
                command += " UNION select 'O Produto ' + cast(CodProd_mov as varchar) +' Lote (' + lote_mov +') esta com MS diferente da anvisa. Ms Cadastro: ' + cast(Produto.NumregistroMS as varchar) + ' Ms Anvisa: '+ " +
                   "  (select top 1 MsProd_EstA from SNGPC..Prod_Estoque_ANVISA where Lote_EstA = Lote_Mov and MsProd_EstA <> produto.NumRegistroMS and MsProd_EstA not in(select NumRegistroMS from soldarenNEW..Produto where MedControlado = 'S')),0,0,GETDATE() from SNGPC..Movimentacoes" +
                   "  inner join DETNEW..Produto on Produto.CodProduto = Movimentacoes.CodProd_Mov" +
                   "  left join @TEntradas TE on TE.CodProduto = Movimentacoes.CodProd_Mov and TE.Loja = Movimentacoes.Loja_Mov " +
                   " and TE.Lote = Movimentacoes.Lote_Mov and TE.Quantidade >= Movimentacoes.Quantidade_Mov " +
                   " left join SNGPC..prod_estoque_anvisa on MsProd_esta = Produto.NumRegistroMS and lote_esta = movimentacoes.lote_mov where Loja_Mov = [Loja] and cast(Data_Mov as DATE) between '[DataIni] 00:00:00' AND '[DataFim] 23:59:59' and Tipo_Mov > 1 and TE.CodProduto is null and MsProd_esta is null ";
            }

            // Closes the derived table filtered by Erro is not null and the outer SELECT that maps
            // Tp 1 to RECEITAS and other values to PRODUTOS. It must therefore be appended after
            // the optional branch. Rows come out by Tp, then by movement date.
            command += " )as res where Erro is not null ) as r  ORDER BY Tp,data_mov ";
            // Fills the placeholders as day/month/year text. [DataIni] becomes the day after
            // dataInicial: a dataInicial on the 10th yields the 11th at 00:00:00. [DataFim] is
            // dataFinal itself, and [NumInv] is 0 when the store has no inventory.
            command = command.Replace("[Loja]", loja.ToString()).Replace("[DataIni]", dataInicial.AddDays(1).ToString("dd/MM/yyyy")).Replace("[DataFim]", dataFinal.ToString("dd/MM/yyyy")).Replace("[DataInventario]", dataultimoinv.ToString("dd/MM/yyyy")).Replace("[NumInv]", inventario.ToString());

            DataTable tb = new DataTable();
            tb.Load(new DbHelper().GetDataReader(DbHelper.CriarComando(command, 120, CommandType.Text), false));
                                                                             
            return tb;
        }
        /// <summary>
        /// Builds text warnings for the store, one line each, covering the day after the last
        /// accepted file's end up to FimPeriodo.
        /// </summary>
        public static string Validacoes(int Loja, DateTime FimPeriodo)
        {
            DateTime inicioperiodo;
            System.Text.StringBuilder Retorno = new System.Text.StringBuilder();
            try
            {
                // Start of the checked period: the latest DataFim_Ctr with status above 1, plus
                // one day.
                inicioperiodo = Convert.ToDateTime(new DbHelper().ExecuteScalar(DbHelper.CriarComando("select MAX(dataFim_ctr) from SNGPC..controle where Loja_Ctr =" + Loja + " AND Status_Ctr >1 ", 120, CommandType.Text), false)).AddDays(1);
            }
            catch
            {
                // Any failure while reading or converting that date ends the method with this
                // single message and runs no further checks.
                Retorno.AppendLine("Não existe nenhum inventário aceito. Confirmar se ja foi enviado e aceito na tela de Arq.Gerados");
                return Retorno.ToString();
            }
            


            // Products moved by the store in the period whose NumRegistroMs length is not 13.
            System.Data.IDataReader dt = new DbHelper().GetDataReader(DbHelper.CriarComando("Select CodProduto,NumRegistroMs from DETNEW..Produto where CodProduto in" +
                        "(select CodProd_Mov from SNGPC..Movimentacoes where Loja_mov =" + Loja + " AND Data_Mov between '" + inicioperiodo.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + FimPeriodo.ToString("dd/MM/yyyy 23:59:59") + "')" +
                        " and Len(NumRegistroMs) <>13", 120, CommandType.Text), false);
            while (dt.Read())
            {
                Retorno.AppendLine("Produto com ms inválido. CodProduto : " + dt.GetValue(0)?.ToString() + " Ms Atual : " + dt.GetValue(1)?.ToString());
            }
            dt.Close();

            // Products moved in the period that have no ProdSNGPC row; each line also shows the
            // current MS.
            System.Data.IDataReader dt2 = new DbHelper().GetDataReader(DbHelper.CriarComando("Select CodProduto,NumRegistroMs from DETNEW..Produto where CodProduto in" +
                      "(select CodProd_Mov from SNGPC..Movimentacoes where Loja_mov =" + Loja + " AND Data_Mov between '" + inicioperiodo.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + FimPeriodo.ToString("dd/MM/yyyy 23:59:59") + "')" +
                      "  and CodProduto not In( Select  CodProduto from DETNEW..ProdSNGPC)", 120, CommandType.Text), false);
            while (dt2.Read())
            {
                Retorno.AppendLine("Cadastro inválido. CodProduto : " + dt2.GetValue(0)?.ToString() + " Ms Atual : " + dt2.GetValue(1)?.ToString());
            }
            dt2.Close();




            // Looks only at the five most recent control rows by Idd_ctr, so older rows still at
            // status 1 produce no warning.
            System.Data.IDataReader dt3 = new DbHelper().GetDataReader(DbHelper.CriarComando("select top 5 DataIni_Ctr,DataFim_Ctr,Status_Ctr from SNGPC..Controle where Loja_Ctr =" + Loja + " order by Idd_ctr desc ", 120, CommandType.Text), false);
            while (dt3.Read())
            {
                if (Convert.ToInt32(dt3.GetValue(2)) == 1)
                {
                    Retorno.AppendLine("O arquivo do Periodo : " + Convert.ToDateTime(dt3.GetValue(0)).ToString("dd/MM/yyyy") + " a " + Convert.ToDateTime(dt3.GetValue(1)).ToString("dd/MM/yyyy") + " não foi verificado. Entrar na tela de Arquivos gerados e verificar.");
                }

            }
            dt3.Close();





            return Retorno.ToString();
        }
        /// <summary>
        /// End date of the latest control row with status above 0, or the server's current date
        /// when there is none. SET DATEFORMAT DMY runs in the same batch.
        /// </summary>
        public static DateTime UltimoEnvio(int loja)
        {
            return Convert.ToDateTime(new DbHelper().ExecuteScalar(DbHelper.CriarComando("SET DATEFORMAT DMY;select coalesce(MAX(dataFim_ctr),getdate()) from SNGPC..controle where Loja_Ctr =" + loja + " and Status_Ctr >0", 120, CommandType.Text), false));
        }
        /// <summary>
        /// Lists entry movements after the latest sent file for products that had no entry between
        /// the last accepted inventory and that date, and that are absent from the store's latest
        /// inventory. Each row carries the description, manufacturer, MS, lot and a class label.
        /// </summary>
        public static DataTable BuscarPrimMov(int Loja)
        {

            object numeroInv = new DbHelper().ExecuteScalar(DbHelper.CriarComando("SELECT MAX(Numero_Inv) from SNGPC..Inventario where Loja_inv = " + Loja, 120, CommandType.Text), false);
            // @NumInv becomes 0 when MAX finds no inventory for the store.
            int inventario = numeroInv == DBNull.Value ? 0 : Convert.ToInt32(numeroInv);
            DataTable tb = new DataTable();
            // Movements flagged UsoProlo_mov = 'S' are left out. With no control row above status
            // 0, @dataultmov is NULL and the Data_Mov comparison selects no rows.
            string command = "use [sngpc] declare @DataUltInv as datetime   declare @loja int =" + Loja + " declare @NumInv int =" + inventario + " declare @dataultmov datetime  set @DataUltInv = (select MAX(data_inv) from SNGPC..Inventario where Status_Inv = 1 and Loja_Inv = @loja ) set @dataultmov =( select MAX(DataFim_Ctr) from SNGPC..Controle where Status_Ctr >0 and Loja_Ctr =@loja)  select CodProd_Mov,Produto.DescricaoProduto,ProdFabricante.RazaoSocial as Fabricante,Produto.NumRegistroMS,Lote_Mov,(case when ProdSngpc.ClasseTer =1 then 'ANTIMICROBIANO' else 'CONTROLE ESPECIAL' end) as  ClasseTer  from Movimentacoes inner join DETNEW..Produto on Produto.CodProduto = CodProd_Mov inner join DETNEW..ProdSngpc on ProdSngpc.CodProduto = CodProd_Mov left join DETNEW..ProdFabricante on ProdFabricante.CodFabricante = Produto.CodFabricante  where Loja_Mov =@loja and Tipo_Mov = 1 and Data_Mov > @dataultmov and UsoProlo_mov <> 'S' and CodProd_Mov not in( select CodProd_Mov from Movimentacoes where Loja_Mov =@loja and Tipo_Mov = 1 and cast(Data_Mov as date) between @DataUltInv and @dataultmov ) and CodProd_Mov not in( select CodProduto_Inv from SNGPC..Inventario where Loja_Inv =@loja and Numero_Inv = @NumInv)";

            tb.Load(DAL.GetDataReader(CommandSql.Select(command)));
            return tb;
        }

        /// <summary>
        /// Returns at most five control rows for the store, oldest first.
        /// </summary>
        public static List<ArquivoSngpc> ListarArquivosEnviados(int loja)
        {
            List<ArquivoSngpc> arquivos = new List<ArquivoSngpc>();

            // The inner query picks the five latest by DataFim_Ctr, with the highest status first
            // for equal dates. The outer query puts them back in ascending order of DataFim_Ctr,
            // Status_Ctr and idd_ctr.
            IDataReader read = new DbHelper().GetDataReader(DbHelper.CriarComando("select * from( Select top 5 DataIni_Ctr,DataFim_Ctr,Status_Ctr,Hash_Ctr,Mensagem_Ctr,idd_ctr from SNGPC..Controle where loja_ctr =" + loja + " ORDER BY DataFim_Ctr desc,Status_Ctr desc) as Result Order by DataFim_ctr,Status_Ctr,idd_ctr ", 120, CommandType.Text), false);

            while (read.Read())
            {
                arquivos.Add(new ArquivoSngpc()
                {
                    DataIni = read.GetDateTime(0),
                    DataFim = read.GetDateTime(1),
                    Status = Convert.ToInt32(read.GetValue(2)),
                    Hash = Convert.ToString(read.GetValue(3)),
                    Retorno = Convert.ToString(read.GetValue(4)),
                    Aceito = Convert.ToInt32(read.GetValue(2)) > 1 ? "SIM" : "NÃO"
                });
            }
            read.Close();
            return arquivos;
        }
        /// <summary>
        /// Sets Status_Ctr to status on every control row of the store whose Hash_Ctr equals
        /// arquivo.Hash. The arquivo object itself is not changed.
        /// </summary>
        public static void AlterarStatus(int Loja, ArquivoSngpc arquivo, int status)
        {
            DataBaseHelper dataBase = new DataBaseHelper();
            dataBase.LimparParametros();
            // Single quotes in the hash are doubled so the value stays inside the SQL literal.
            dataBase.ExecuteNonQuery("SET DATEFORMAT DMY; UPDATE SNGPC..CONTROLE Set Status_Ctr = " + status + "  WHERE Loja_Ctr =" + Loja + " AND Hash_Ctr ='" + (arquivo.Hash ?? "").Replace("'", "''") + "'");
        }
    }
}
