/*
 * Runs a price quotation across distributors: it emails the request spreadsheet, seeds
 * per-distributor price rows, ranks the prices that come back and emails each distributor the
 * items it won. All database work is SQL text built by concatenation, with text values passed
 * through Escapar, code lists through SomenteNumeros, and dates sent as dd/MM/yyyy strings matched
 * against the date part of stored columns. GeraLancamentosCot seeds LancamentosCot rows at price
 * 0, while FecharCotacao only ranks rows whose price is above zero and then writes each product's
 * winning distributor into PedidoRetornos. MontaSelectUniao filters on that written distributor,
 * so the results sent by EnviarResultado2 reflect the last FecharCotacao.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Gerenciadores
{
   public class GerCotacao
    {

        /// <summary>
        /// Progress dialog created by EnviarResultado. EnviarResultado2 writes its Mensagem on
        /// every loop pass, so this field must be set before that method runs.
        /// </summary>
        FrmMensProg frmProgress;

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. D'Avila
        /// becomes D''Avila. Null is returned as null.
        /// </summary>
        private static string Escapar(string valor)
        {
            return valor == null ? null : valor.Replace("'", "''");
        }

        /// <summary>
        /// Keeps only the comma-separated entries that parse as a long, so "3,x,7" becomes "3,7"
        /// and "" stays "". Null is returned as null. An entry such as " 7" still parses, because
        /// long.TryParse accepts surrounding white space.
        /// </summary>
        private static string SomenteNumeros(string valores)
        {
            if (valores == null)
                return null;
            long numero;
            return string.Join(",", valores.Split(',').Where(v => long.TryParse(v, out numero)));
        }

        /// <summary>
        /// Fncha a cotacao
        /// </summary>
        ///
        public bool FecharCotacao(int Empresa, string NumCot , DateTime Data)
        {
            // Closes a quotation: it marks the order lines, rebuilds the ResultadoCot ranking from
            // the quoted prices and copies each product's first-place distributor and price back
            // to PedidoRetornos. It returns false only when results already exist and the user
            // declines to replace them.
            DataBaseHelper dtb = new DataBaseHelper();
            dtb.LimparParametros();
            // Sets Distribuidora to '1' on the return lines of every company whose header row has
            // this order number and suggestion date. Joining CodEmpresa and NumPedido with '|'
            // makes the IN test match the pair rather than each column alone.
            dtb.ExecuteNonQuery(" UPDATE detnew..PedidoRetornos Set Distribuidora ='1' WHERE CAST(CodEmpresa as varchar) +'|'+ CAST(numpedido AS varchar) IN(SELECT CAST(CodEmpresa as varchar) +'|'+ CAST(NumPedido AS varchar) FROM DETNEW..PedidoCabecalho WHERE NumPedido = '" + Escapar(NumCot) +"' and CAST(DataSugestao as date) ='" + Data.ToString("dd/MM/yyyy") + "')  ");
            
            // Counts the existing results for this company and number, regardless of date.
            int Cont = Convert.ToInt32( DAL.ExecuteScalar(CommandSql.Select("SELECT Count(*) FROM Historico..ResultadoCot WHERE CodEmpresa =" + Empresa + " AND NumCotacao ='" + Escapar(NumCot) + "'")));

            if (Cont > 0)
            {
                Msg msg = new Msg();
                // Answering No leaves the old results in place and stops before any insert.
                if(Geral.Geral.Message.Show("Já existe resultado para essa cotação, deseja apagá-los e gerar novamente ?", TipoMensagem.Question,Mensagem.Question) == Convert.ToByte(ButoesMensagem.No))
                    return false;
                // Removes every result row of this company and number, across all dates, so the
                // insert below does not duplicate them.
                dtb.ExecuteNonQuery("DELETE FROM Historico..ResultadoCot WHERE CodEmpresa ='" + Empresa + "' AND NumCotacao ='" + Escapar(NumCot) + "'");
            }
            // Inserts one row per product of the order sent on this date and per distributor that
            // quoted it above zero in LancamentosCot. Each row carries that distributor's Prazo
            // and a Posicao of '0' until it is ranked below. Products with no positive quote get
            // no row.
            dtb.ExecuteNonQuery("INSERT INTO Historico..ResultadoCot(CodEmpresa,NumCotacao,CodProduto,Posicao,CodDist,Preco,Distribuidores.Prazo,Data) SELECT Empresa,Cota,Lanc.CodProduto,Pos,CodDist,PrecoReal,Prazo,'"+Data.ToString("dd/MM/yyyy")+"' FROM ( SELECT DISTINCT "+Empresa+" AS Empresa,'"+Escapar(NumCot)+"' as Cota,CodProduto,'0' as Pos From DETNEW..PedidoRetornos  WHERE NumPedido = '"+Escapar(NumCot)+"' and CAST(DataEnvio as date) ='" + Data.ToString("dd/MM/yyyy") + "'  ) AS PED INNER JOIN(    SELECT * FROM Historico..LancamentosCot    Where PrecoUnitario > 0 and NumCotacao ='"+Escapar(NumCot)+"'     ) AS lanc ON Lanc.CodEmpresa = Empresa AND Lanc.NumCotacao = Cota AND Lanc.CodProduto = PED.CodProduto  INNER JOIN DETNEW..Distribuidores    ON Codigo = Lanc.CodDist ORDER BY PED.CodProduto");

            string s = "declare @TTEmp as table(CodProduto varchar(25),preco numeric(18,2),coddist int,Linha int);";
            // Numbers each product's quotes by ascending price and, for equal prices, by longer
            // Prazo first. Example: product A at 9.50 from distributor 7 and at 10.00 from
            // distributor 5 gives distributor 7 the value 1 and distributor 5 the value 2.
            s +=" insert into @TTEmp select codproduto,preco,coddist,ROW_NUMBER()over(partition by codproduto order by codproduto, preco,prazo desc) as Linha from Historico..resultadocot where codempresa = " + Empresa + " and numcotacao = '" + Escapar(NumCot) + "' and cast(data as date) ='"+Data.ToString("dd/MM/yyyy")+"' order by codproduto,preco;";
            // Writes that number into Posicao, matching on product, distributor and price. The
            // table variable and this update run as one batch because the variable lives only for
            // that batch.
            s +=" Update Rc set posicao = T.Linha from Historico..resultadocot as RC inner join @TTEmp as T on RC.codproduto = T.CodProduto and Rc.coddist = T.coddist and Rc.preco = T.preco where codempresa = " + Empresa + " and numcotacao = '" + Escapar(NumCot) + "' and cast(data as date) ='"+Data.ToString("dd/MM/yyyy")+"'; ";
             dtb.ExecuteNonQuery(s);

            // Copies the Posicao 1 distributor, its CodPessoa and its price onto each order line
            // with the same number, product and date. Lines of products with no ranked quote keep
            // whatever Distribuidora they already had.
            s = "update P set Distribuidora = R.Coddist,CodPessoa = Distribuidores.CodPessoa,P.Preco = R.Preco from DETNEW..PedidoRetornos as P";
                s +=" inner join Historico..ResultadoCot as R on R.numcotacao = P.NumPedido and R.CodProduto = P.CodProduto and CAST(R.data as date) = cast(P.DataEnvio as DATE)";
                s +=" inner join DETNEW..Distribuidores on Distribuidores.Codigo = R.coddist";
            s += " where R.numcotacao =  '" + Escapar(NumCot) + "' and CAST(R.data as date) = '"+Data.ToString("dd/MM/yyyy")+"' and R.posicao = 1";
            dtb.ExecuteNonQuery(s);

            return true;
        }

        /// <summary>
        /// Envia os resultados das cotações
        /// </summary>
        public void EnviarResultado(int Empresa, string NumCot, string Dists, string Assunto, string Mensagem, string Colunas,DateTime Data)
        {
            
            // The arguments are packed in the exact order of EnviarResultado2's parameters, whose
            // name is passed with them to FrmMensProg.
            object[] obj = new object[7];
            obj[0] = Empresa;
            obj[1] = NumCot;
            obj[2] = Dists;
            obj[3] = Assunto;
            obj[4] = Mensagem;
            obj[5] = Colunas;
            obj[6] = Data;

            // frmProgress is assigned before ShowDialog, which blocks until the dialog closes.
            // EnviarResultado2 updates this same dialog's Mensagem.
            frmProgress = new FrmMensProg(this, "EnviarResultado2", obj) { Mensagem = "Enviando resultado cotacao ..."};
            frmProgress.ShowDialog();
        }

        public string RetornaNomeDist(int Codigo)
        {
            string str = "";
            // Looks up a distributor's Nome. When no row matches, Convert.ToString of the null
            // scalar yields an empty string.
            str = Convert.ToString(DAL.ExecuteScalar(CommandSql.Select("Select Nome From DETNEW..Distribuidores Where Codigo ='" + Codigo.ToString() + "'")));
            return str;
           
        }

        public void EnviarResultado2(int Empresa, string NumCot, string Dists, string Assunto, string Mensagem, string Colunas, DateTime Data)
        {

            StringBuilder sb = new StringBuilder();

            // Dists is a comma-separated list of distributor codes, such as "4,9", and each code
            // gets its own spreadsheet and email.
            string[] Lista = Dists.Split(',');
            string strSelect = "";
            string strEmail = "";
            // Both column switches are substring tests on Colunas, so any entry containing Preco
            // or Fabricante turns that column on.
            bool blnPreco = Colunas.Contains("Preco");
            string[] colun = Colunas.Split(',');
            global::Email email = new global::Email();

            // Mail settings come from the first Email row linked to company 1's EmpresaNf record,
            // whatever Empresa was passed.
            IDataReader DR = DAL.GetDataReader(CommandSql.Select("Select Nome,Endereco,senha,smtp,ssl,porta from DETNEW..Email where id IN(Select IdEmail FROM DETNEW..EmpresaNf Where CodEmpresa =1)"));
            DR.Read();
            // The reader's columns are reordered into SetarConfig's user, password, server,
            // display name, SSL flag and port. Prefixing "0" lets a null port convert to 0, which
            // EnviarEmail treats as 25, while 587 becomes "0587" and is still 587.
            email.SetarConfig(DR.GetString(1), DR.GetString(2), DR.GetString(3), DR.GetString(0), Convert.ToBoolean(DR.GetValue(4)), Convert.ToInt32("0" + DR.GetValue(5)));
            DR.Close();

            for (int x = 0; x < Lista.Length; x++)
            {
                frmProgress.Mensagem = "Enviando resultado " + (x + 1).ToString() + " de " + Lista.Length.ToString();
                // Each code goes through Convert.ToInt16, so a non-numeric code or one outside
                // -32768..32767 throws. Only the email send is guarded, so that exception ends the
                // whole loop.
                strSelect = MontaSelectUniao(NumCot, Empresa, Convert.ToInt16(Lista[x]), Data);

                IDataReader Dist = DAL.GetDataReader(CommandSql.Select(strSelect));

                // Column names are read from the open reader, so optional columns are dropped from
                // this list rather than from the query.
                List<string> Teste = Geral._Excel.RetornaColunasReader(Dist);

                if (!blnPreco)
                    Teste.Remove("Preco");
                if(!Colunas.Contains("Fabricante"))
                    Teste.Remove("Fabricante");
                
                // The file is named after the quotation and the distributor's name. The same path
                // is rebuilt for the attachment, which repeats the name lookup.
                Geral._Excel.ExportarExcell("ResultadoCot" + NumCot, "C:\\SOLDAREN\\ResultadoCot" + NumCot + "_" + RetornaNomeDist(Convert.ToInt32(Lista[x])) + ".xlsx", Teste.ToArray(), Dist, true);
                strEmail = RetornaEmailDist(Lista[x]);
                // A send failure is recorded with its recipient list, and the loop moves on to the
                // next distributor.
                try
                {
                    email.EnviarEmail(strEmail, Assunto, Mensagem, "C:\\SOLDAREN\\ResultadoCot" + NumCot + "_" + RetornaNomeDist(Convert.ToInt32(Lista[x])) + ".xlsx");
                }
                catch (Exception Erro)
                {
                    sb.AppendLine(strEmail + " - " + Erro.Message);
                }
            }
            // One message at the end lists every failed address set, or reports success when none
            // failed.
            if (sb.Length > 0)
                Geral.Geral.Message.Show("Os seguintes emails não foram enviados:\n" + sb);
            else
            {
                Geral.Geral.Message.Show("Resultado enviado com sucesso");
            }
        }

        /// <summary>
        /// Builds the per-distributor result query: one row per unbilled product this distributor
        /// won on this date, with one quantity column per company that has lines on the order.
        /// </summary>
        private string MontaSelectUniao(string strnumCotacao, int IntLoja,int Dist, DateTime Data)
        {
            string strRetorno;
            string strComp;
            string strSelect;

            strRetorno = "";
            strComp = "";

            // First lists the distinct companies with lines on this order, from any date, paired
            // with their CNPJ from EmpresaNf, which is null when that record is absent.
            strSelect = "       SELECT DIstinct PedidoRetornos.CodEmpresa,cnpj as Nome         FROM DETNEW..PedidoRetornos LEFT JOIN DETNEW..EmpresaNf ON EmpresaNf.CodEmpresa = PedidoRetornos.CodEmpresa  WHERE PedidoRetornos.NumPedido ='" + Escapar(strnumCotacao) + "'";
            System.Data.IDataReader DR = DAL.GetDataReader(CommandSql.Select(strSelect));

            while (DR.Read())
            {
                // For each company, the inner query gets a column that holds QuantFaturada only on
                // that company's lines, and the outer query sums it under a header naming the
                // CNPJ. Example: companies 3 and 8 add "CASE … AS L3" and "CASE … AS L8" inside,
                // and SUM(L3) and SUM(L8) outside.
                strRetorno += ",SUM(L" + Convert.ToInt32("0" + DR.GetValue(0)).ToString() + ") AS 'CNPJ." + Escapar(Convert.ToString(DR.GetValue(1))) + "'";
                strComp += ",CASE WHEN PedidoRetornos.CodEmpresa=" + DR.GetValue(0) + " THEN QuantFaturada ELSE 0 END AS L" + Convert.ToInt32("0" + DR.GetValue(0)).ToString();
            }
            // Grouping by product, price and manufacturer collapses the order's lines into one row
            // per product, with the per-company sums side by side. Codigo, Ean, Descricao,
            // Fabricante and Preco are the names that EnviarResultado2 keeps or removes.
            strSelect = "SELECT Result.CodProduto as Codigo,Ean,DescricaoProduto as Descricao,Prodfabricante.NomeFantasia as Fabricante,Preco" + strRetorno + " FROM("+
                        "   SELECT Produto.CodProduto,CodBarra as Ean, DescricaoProduto,CodFabricante,Distribuidora,Preco,Faturado" + strComp +
                        "   FROM DETNEW..PedidoRetornos INNER JOIN DETNEW..Produto On Produto.CodProduto = PedidoRetornos.CodProduto" +
                        "    WHERE COALESCE(Faturado,0) =0 and CAST(NumPedido AS VARCHAR) ='" + Escapar(strnumCotacao) + "' and cast(dataEnvio as date) ='"+Data.ToString("dd/MM/yyyy")+"' ) as Result LEFT JOIN DETNEW..Distribuidores " +
                        " ON Codigo = Distribuidora LEFT JOIN DETNEW..ProdFabricante "+
                        " ON ProdFabricante.CodFabricante = Result.CodFabricante "+
                        " WHERE Distribuidora ='" + Dist.ToString() + "' AND COALESCE(Faturado,0) =0" +
                        "    GROUP BY CodProduto,Ean,DescricaoProduto,Distribuidora,Preco,Faturado,Prodfabricante.NomeFantasia" +
                        "   ORDER BY DescricaoProduto";

            return strSelect;
        }

        /// <summary>
        /// Returns the emails of the listed distributor codes joined with ';', the separator
        /// EnviarEmail splits on. For example, codes "4,9" with addresses a and b give "a;b".
        /// </summary>
        private string RetornaEmailDist(string Dists)
        {
            StringBuilder sb = new StringBuilder();
            IDataReader DR = DAL.GetDataReader(CommandSql.Select("SELECT Email FROM DETNEW..Distribuidores Where Codigo IN(" + SomenteNumeros(Dists) + ")"));
            while (DR.Read())
            {
                sb.Append(";" + DR.GetValue(0));
            }
            // Drops the leading ';' added before the first address. With no rows the result is an
            // empty string.
            if (sb.Length > 0)
                sb.Remove(0, 1);
            return sb.ToString();
        }

        /// <summary>
        /// Exports the quotation request, with every product on the order, its summed quantity and
        /// a zero price, to one spreadsheet and emails it once to all given distributors together.
        /// </summary>
        public void GerarArquivoCotacao(string strChaveCotacao,string Colunas, int IntLoja, bool blnSeparar, string strNomCot, bool blnGeraQuant, string Assunto, string Mensagem, string Distribuidoras, bool GeraFab)
        {

            global::Email email = new global::Email();
            // Same mail-settings lookup as EnviarResultado2: the first Email row of company 1.
            IDataReader DR = DAL.GetDataReader(CommandSql.Select("Select Nome,Endereco,senha,smtp,ssl,porta from DETNEW..Email where id IN(Select IdEmail FROM DETNEW..EmpresaNf Where CodEmpresa =1)"));
            DR.Read();
            email.SetarConfig(DR.GetString(1), DR.GetString(2), DR.GetString(3), DR.GetString(0), Convert.ToBoolean(DR.GetValue(4)), Convert.ToInt32("0" + DR.GetValue(5)));
            DR.Close();

            // There is no date filter here, so lines with this number from any date are summed
            // together. The Fabricante column is selected only when GeraFab is set, although the
            // GROUP BY always includes NomeFantasia.
            string strCommand = "SELECT DISTINCT Produto.CodProduto as CodLocal,DescricaoProduto as Descricao,0 as Preco,CodBarra as Ean,SUM(QuantFaturada) as Quant"+(GeraFab?",ProdFabricante.NomeFantasia as Fabricante":"")+" FROM DETNEW..PedidoRetornos INNER JOIN DETNEW..Produto On Produto.CodProduto = PedidoRetornos.CodProduto Left Join DETNEW..ProdFabricante on ProdFabricante.CodFabricante = Produto.CodFabricante WHERE NumPedido ='" + Escapar(strChaveCotacao) + "'  GROUP BY Produto.CodProduto,DescricaoProduto,CodBarra,ProdFabricante.NomeFantasia order by DescricaoProduto";

            IDataReader Pedidos = DAL.GetDataReader(CommandSql.Select(strCommand));

            // The header names appended here match the query aliases Preco, Ean, Quant and
            // Fabricante. Quant is listed only when blnGeraQuant is set, even though the query
            // always returns it.
            Colunas += ",Preco,Ean" + (blnGeraQuant ? ",Quant" :"") + (GeraFab ? ",Fabricante" : "");
            Geral._Excel.ExportarExcell("Cotacao" + strChaveCotacao, "c:\\SOLDAREN\\Cotacao" + strChaveCotacao + ".xlsx", Colunas.Split(','), Pedidos, true);
            
            try
            {
                // All distributors receive a single message. On failure, the address list is
                // queried again just to show it.
                email.EnviarEmail(RetornaEmailDist(Distribuidoras), Assunto, Mensagem, "C:\\SOLDAREN\\Cotacao" + strChaveCotacao + ".xlsx");
            }
            catch (Exception Erro)
            {
                Geral.Geral.Message.Show("Os seguintes emails não foram enviados:\n" + RetornaEmailDist(Distribuidoras) + " - " + Erro.Message);
            }
        }

        /// <summary>
        /// Seeds LancamentosCot with a zero-priced row for every product on the order sent on this
        /// date and every selected distributor, carrying that distributor's Repasse.
        /// </summary>
        public void GeraLancamentosCot(int NumLoja, string strnumCot, string strChaveDist, DateTime Data)
        {
            DataBaseHelper dtb = new DataBaseHelper();
            dtb.LimparParametros();
            string strCommand = "INSERT INTO Historico..LancamentosCot(CodEmpresa,CodProduto,NumCotacao,PrecoUnitario,Repasse,CodDist) ";
            // ON 1 = 1 pairs every order line with every distributor, and DISTINCT folds repeated
            // products. Distributors that already have rows for this company and number are
            // skipped, as is code 0, so repeat calls only add new ones. Example: with "2,5" and
            // distributor 2 already present, only distributor 5 gets rows.
            strCommand += " SELECT DISTINCT " + NumLoja.ToString() + " As Empresa,CodProduto,'" + Escapar(strnumCot) + "' as Cot,0 as Preco,   Repasse  ,Codigo FROM DETNEW..PedidoRetornos "+
                " INNER JOIN(     SELECT Repasse, Codigo FROM DETNEW..Distribuidores          WHERE Codigo IN(" + SomenteNumeros(strChaveDist) + ") AND Codigo " +
                " NOT IN(SELECT CodDist FROM Historico..LancamentosCot WHERE CodEmpresa =" + NumLoja.ToString() + " AND NumCotacao ='" + Escapar(strnumCot) + "' UNION SELECT 0)      ) AS dist  " +
                " ON 1 = 1   WHERE NumPedido = '" + Escapar(strnumCot) + "' and cast(dataEnvio as date) ='"+Data.ToString("dd/MM/yyyy")+"'  ORDER BY Codigo";
            dtb.ExecuteNonQuery(strCommand);
        }

        /// <summary>
        /// Treats a quotation as closed when ResultadoCot has any row with this number on this
        /// date, whichever company it belongs to.
        /// </summary>
        public bool CotacaoFechada(int NumLoja, string strnumCot, DateTime Data)
        {
            string strCommand = "";
            strCommand = "SELECT count(*) FROM Historico..ResultadoCot  " +
                         " WHere NumCotacao ='" + Escapar(strnumCot) + "' and cast(data as date) ='" + Data.ToString("dd/MM/yyyy") + "' ";
            // Prefixing "0" keeps a null scalar convertible to 0, and a count of 5 becomes "05",
            // which is still 5.
            return Convert.ToInt32("0" + DAL.ExecuteScalar(CommandSql.Select(strCommand))) > 0;
        }

        public string RetornaDistsCot(int NumLoja, string strnumCot, DateTime Data)
        {
            // Lists the distinct distributors with results for this company, number and date as a
            // comma-separated string such as "4,9", the format EnviarResultado2 splits on.
            IDataReader DR = DAL.GetDataReader(CommandSql.Select("SELECT Distinct CodDist from Historico..ResultadoCot Where CodEmpresa =" + NumLoja + " and NumCotacao='" + Escapar(strnumCot) + "' and cast(data as date) ='"+Data.ToString("dd/MM/yyyy") + "'"));

            StringBuilder sb = new StringBuilder();

            while (DR.Read())
            {
                sb.Append("," + DR.GetValue(0));
            }
            // Removes the leading comma. With no results the string stays empty.
            if (sb.Length > 0)
                sb.Remove(0, 1);

            return sb.ToString();
        }
    }
}
