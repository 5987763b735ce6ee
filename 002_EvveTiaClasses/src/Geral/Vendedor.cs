/*
 * Maps a salesperson row of the Vendedor table and holds the queries that read and write it, plus
 * several sales reports returned as DataTables. Single-seller and list reads build a command with
 * DAL.ObjectCommand and numbered parameters and hand it to Gerenciador for mapping. Reports and
 * coordinator queries build SQL text, fill placeholders by string replacement and run it through
 * DbHelper with a timeout argument of 120. Most reports stack cupomfiscal sales, returned
 * pre-sales and, unless OclVendaFI is set, decrypted LogCaixa rows into one derived table before
 * grouping. Writes enter through Salvar, which dispatches to Inserir, Editar or Deletar, and
 * Inserir takes its key from MaxCodigo.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System.Data;


namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// Class-level database attribute for the attribute-driven persistence; CodVendedor below
    /// carries the primary-key flag, so it identifies the row that the object-based update and
    /// delete work on.
    /// </summary>
    [DalviZa.Db.DataBase(NOME = "SoldarenNEW..")]
    public class Vendedor
    {
        public int CodEmpresa { get; set; }
        [DalviZa.Db.Coluna(CHAVE_PRIMARIA = true)]
        public int CodVendedor { get; set; }
        public string NomeVendedor { get; set; }
        public int CodPessoa { get; set; }
        public string Cpf { get; set; }
        public string Senha { get; set; }
        public string SenhaComissao { get; set; }
        public float MetaG1 { get; set; }
        public float MetaG2 { get; set; }
        public int CodGrupoMeta { get; set; }
        public int CodGrupoVenda { get; set; }
        public int Status { get; set; }
        public bool PermiteComissao { get; set; }
        public int? IdCoordenador { get; set; }
        /// <summary>
        /// Carries the NAO_ATUALIZA_NULO flag, unlike IdCoordenador, which is also nullable but has
        /// no column attribute.
        /// </summary>
        [DalviZa.Db.Coluna(NAO_ATUALIZA_NULO = true)]
        public int? CodGrupoComissao { get; set; }
        /// <summary>
        /// Filled only by the parameterless Buscar, through its LEFT JOIN on GrupoComissao; the
        /// other reads do not select this column, so it stays null there.
        /// </summary>
        [DalviZa.Db.Coluna(NAO_MAPEADA = true)]
        public string DescricaoGrupoComissao { get; set; }

        /// <summary>
        /// Filled from the E.NOMEFANT alias in Buscar and BuscarVendedor; it is null on objects
        /// built any other way.
        /// </summary>
        [DalviZa.Db.Coluna(NAO_MAPEADA = true)]
        public string NomeEmpresa { get; set; }

        public string Folgas { get; set; }

        /// <summary>
        /// Read-only label that combines the company code and name; it has no setter, so no query
        /// can fill it.
        /// </summary>
        [DalviZa.Db.Coluna(NAO_MAPEADA = true)]
        public string EmpresaFull { 
            get 
            { 
                // PadLeft widens but never cuts: code 7 with name "Centro" gives "0007 | Centro",
                // code 12345 stays "12345 | Centro", and a null name leaves "0007 | ".
                return CodEmpresa.ToString().PadLeft(4, '0') + " | " + NomeEmpresa;
            } 
        }

        /// <summary>
        /// Lists sellers with optional filters: codEmpresa of 0 or less means every company, and
        /// bloquados of -1 or less means any status. The selected columns leave PermiteComissao,
        /// SenhaComissao and CodGrupoComissao at their defaults on the returned objects.
        /// </summary>
        public static List<Vendedor> Buscar(int codEmpresa = 0, int bloquados = -1)
        {
            var sql = new StringBuilder();
            // The WHERE text is built apart and appended only when at least one filter is active,
            // so an unfiltered call sends no dangling "Where".
            string dynamicWhere = "Where ";
            
            if(codEmpresa > 0)
                dynamicWhere += " V.CodEmpresa = @1 ";
            if(bloquados > -1)
            {
                // The joining "and" is added only when the company clause came first; with
                // codEmpresa 3 and bloquados 1 the text becomes "Where  V.CodEmpresa = @1  and
                // status = @2 ".
                if (codEmpresa > 0)
                    dynamicWhere += " and ";
                dynamicWhere += " status = @2 ";
            }

            sql.Append("Select V.CodEmpresa,CodVendedor, E.NOMEFANT AS NomeEmpresa,");
            // COALESCE makes a NULL Status come back as 0, while the status filter above compares
            // the stored column itself.
            sql.Append("NomeVendedor,CodPessoa,Cpf,Senha,MetaG1,MetaG2,CodGrupoVenda,CodGrupoMeta,COALESCE(Status,0) as Status, IdCoordenador, Folgas ");
            // The INNER JOIN means a seller whose CodEmpresa has no EMPRESANF row is left out of
            // the list.
            sql.Append("From Vendedor V INNER JOIN EMPRESANF E ON E.CODEMPRESA = V.CODEMPRESA ");
            if (codEmpresa > 0 || bloquados > -1)
                sql.Append(dynamicWhere);
            sql.Append("Order By NomeVendedor ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            // Parameters are added under the same conditions as their clauses, so each placeholder
            // in the text has exactly one value and no unused parameter is sent.
            if(codEmpresa > 0)
                cmd.Parameters.Add(DAL.ObjectParameter("@1", codEmpresa));

            if (bloquados > -1)
                cmd.Parameters.Add(DAL.ObjectParameter("@2", bloquados));

            return Gerenciador.ListT<Vendedor>(cmd);
        }

        /// <summary>
        /// Reads the commission flag of one seller straight from detnew..Vendedor, with the code
        /// written into the SQL text rather than passed as a parameter.
        /// </summary>
        public static bool RetornaPermissaoComissoaVendedor(int codVendedor)
        {
            bool permite = true;

            // COALESCE turns a NULL PermiteComissao into 1, so a seller whose flag was never set
            // counts as allowed.
            object retorno = new DbHelper().ExecuteScalar(DbHelper.CriarComando($@"select Top 1 coalesce(PermiteComissao,1) as PermiteComissao from detnew..Vendedor where CodVendedor = {codVendedor} ", 120, CommandType.Text), false);

            // Only a value that converts to 0 gives false; 1 or any other nonzero value gives
            // true.
            permite = ((retorno.ToInt32() == 0) ? false : true);


            return permite;
        }

        /// <summary>
        /// Lists every seller with no filter and, unlike the other reads, also brings the
        /// commission group, its description, PermiteComissao and SenhaComissao. The LEFT JOIN
        /// keeps sellers without a commission group, whose group fields then stay null.
        /// </summary>
        public static List<Vendedor> Buscar()
        {
            var sql = @" Select V.CodEmpresa,CodVendedor, E.NOMEFANT AS NomeEmpresa,NomeVendedor,CodPessoa,Cpf,Senha,MetaG1,MetaG2 ,CodGrupoVenda,CodGrupoMeta,COALESCE(Status,0) as Status, IdCoordenador,Folgas, G.CodGrupoComissao, G.DescricaoGrupoComissao, PermiteComissao, SenhaComissao
              From Vendedor V 
              INNER JOIN EMPRESANF E ON E.CODEMPRESA = V.CODEMPRESA LEFT JOIN GrupoComissao G ON G.CodGrupoComissao = V.CodGrupoComissao Order By NomeVendedor ";

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql;

            return Gerenciador.ListT<Vendedor>(cmd);
        }

        /// <summary>
        /// Returns margin per seller for one company: each row adds quantity times (unit price
        /// minus cost). For returns (Tipo 2) the cost is multiplied by 0, so a sale of 2 units at
        /// 10 with cost 6 adds 8, while a return of 1 unit with PLiquido 10 adds -10.
        /// </summary>
        public static DataTable BuscarRentabilidade(int CodEmpresa, DateTime DataIni, DateTime DataFim, bool OclVendaFI = false)
        {
            // Names longer than ten characters are cut with SUBSTRING(NomeVendedor,0,10), which in
            // SQL Server returns the first nine characters. Unit price is PrecoTotal divided by
            // Quantidade, so a cupom row with zero quantity makes the division raise an error.
            string sql = @"select CodEmpresa_cf as CodEmpresa,CASE WHEN LEN(NomeVendedor)>10 THEN SUBSTRING(NomeVendedor,0,10) ELSE NomeVendedor END as NomeVendedor " +
            ",SUM(Quantidade_Cf * (PrecoUnitario_Cf - (ProdPreco.PrecoCusto *(case when Tipo =2 then 0 else 1 end)) )) as "+
            " ValorTotal  from("+
                " select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf," +
                "(PrecoTotal_cf / Quantidade_cf) as PrecoUnitario_Cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where CodEmpresa_cf =[EMP] and Status_cf in('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // Returned pre-sales (Status 'D') join the same column layout as Tipo 2, with PLiquido
            // negated so they reduce the seller's total.
            sql+= @" UNION ALL  select Prevenda.CodEmpresa,PreVenda.NumPrevenda, PreVendaProd.CodVendedor as NumVendedor, CodProduto,QuantSol,Pliquido *-1,Data,'F',2 " +
                    " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                    " where Prevenda.CodEmpresa =[EMP] AND Status ='D'  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // With OclVendaFI false, LogCaixa rows are added as Tipo 1. Their columns are stored
            // encrypted and opened with DECRYPTBYPASSPHRASE, and the unit price comes from
            // dividing the decrypted Col4 by the decrypted Col3.
            if (!OclVendaFI)
                sql += @" UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),"+
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),"+
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),"+
                    "(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))/cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)),"+
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa "+
                    " where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // The INNER JOIN on ProdPreco drops any sale whose product has no price row for that
            // company, while the LEFT JOIN on Vendedor keeps sales by unknown seller codes under a
            // NULL name.
            sql += @") as Vendas " +
                " inner join DETNEW..ProdPreco "+
                "  on ProdPreco.CodEmpresa = Vendas.CodEmpresa_cf  and ProdPreco.CodProduto = Vendas.CodProduto_Cf "+
                " left join DETNEW..Vendedor on CodVendedor = NroVendedor_Cf " +
                " group by CodEmpresa_cf,NomeVendedor ";
            // Placeholders are filled by plain text replacement: [EMP] becomes the company number,
            // [DATAI] and [DATAF] become dd/MM/yyyy literals, which the server reads under its own
            // date format, and the passphrase text replaces every @senhaSoldaren, so no SQL
            // parameter is sent.
            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns per-seller counts and totals for one company, keeping sales and returns in
        /// separate columns. Cupons counts distinct cupons only among Tipo 1 rows, so returns never
        /// raise it.
        /// </summary>
        public static DataTable BuscarVendas(int CodEmpresa, DateTime DataIni, DateTime DataFim, bool OclVendaFI = false)
        {
            // The company column is aliased CoEmpresa here, not CodEmpresa as in
            // BuscarRentabilidade, and callers read it by that name.
            string sql = @"select CodEmpresa_cf as CoEmpresa,NomeVendedor, Count(distinct case when tipo = 1 then nrocupom_cf end) as Cupons," +
                "SUM(case when Tipo=1 then Quantidade_Cf  else 0 end) as QuantVenda," +
                "SUM(case when Tipo=2 then Quantidade_Cf else 0 end) as QuantDev," +
                "SUM(case when Tipo=1 then (PrecoTotal_cf) else 0 end) as ValorTotal," +
                "SUM(case when Tipo=2 then (PrecoTotal_cf) else 0 end) as Devolucao " +
                " from( select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where CodEmpresa_cf =[EMP] and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL  select Prevenda.CodEmpresa,PreVenda.NumPrevenda,PreVendaProd.CodVendedor as NumVendedor, CodProduto,QuantSol,(quantSol * Pliquido),Data,'F',2 " +
                " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                "where Prevenda.CodEmpresa =[EMP] AND Status ='D'  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // In this report the decrypted Col4 fills the total column as is, with no division by
            // quantity, because the outer query sums totals and not unit prices.
            if (!OclVendaFI)
                sql += @" UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))," +
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa " +
                    " where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // There is no product join here, so sales count even when the product has no price or
            // product row.
            sql += @") as Vendas " +
                " left join DETNEW..Vendedor on CodVendedor = NroVendedor_Cf " +
                " group by CodEmpresa_cf,NomeVendedor ";

            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns sales per company for every company over whole months, taking its name from
        /// EmpresaNf.RazaoSocial. This report has no OclVendaFI switch, so LogCaixa rows are always
        /// included.
        /// </summary>
        public static DataTable BuscarVendasLojas(DateTime DataIni, DateTime DataFim)
        {
            // DataFim is moved to the last day of its month: first day of its month, plus one
            // month, minus one day, so day 10 of a 30-day month becomes day 30.
            DateTime primeiroDiaMes = new DateTime(DataFim.Year, DataFim.Month, 1);
            primeiroDiaMes = primeiroDiaMes.AddMonths(1);
            DataFim = primeiroDiaMes.AddDays(-1);

            string sql = @"select CodEmpresa_cf as CoEmpresa,RazaoSocial," + 
                "SUM(Quantidade_Cf * PrecoUnitario_Cf) as ValorTotal " +
                " from( select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,(PrecoTotal_cf / Quantidade_cf) as PrecoUnitario_cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL  select Prevenda.CodEmpresa,PreVenda.NumPrevenda, PreVendaProd.CodVendedor as NumVendedor, CodProduto,QuantSol,Preco*-1,Data,'F',2 " +
                " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                "where Status ='D'   and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))/cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int))," +
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa " +
                    " where DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                ") as Vendas " +
                "LEFT JOIN EmpresaNf on EmpresaNf.CodEmpresa = CodEmpresa_cf " +
                "group by CodEmpresa_cf,RazaoSocial ";

            // The "01/MM/yyyy" format copies the literal 01, so the range always starts on the
            // first day of DataIni's month.
            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[DATAI]", DataIni.ToString("01/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns one total per month for one company over whole months, with the range widened at
        /// both ends the same way as in BuscarVendasLojas.
        /// </summary>
        public static DataTable BuscarVendasMensal(int CodEmpresa, DateTime DataIni, DateTime DataFim, bool OclVendaFI = false)
        {
            DateTime primeiroDiaMes = new DateTime(DataFim.Year, DataFim.Month, 1);
            primeiroDiaMes = primeiroDiaMes.AddMonths(1);
            DataFim = primeiroDiaMes.AddDays(-1);

            string sql = @"select CodEmpresa_cf as CoEmpresa,(CAST(MONTH(DataHora_Cf) as VARCHAR) + '/' + CAST(year(DataHora_Cf) AS VARCHAR)) as Mes,SUM(PrecoTotal_cf) as ValorTotal " +
                " from( select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,PrecoTotal_Cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where CodEmpresa_cf =[EMP] and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL  select Prevenda.CodEmpresa,PrevendaProd.CodVendedor,prevenda.NumVendedor, CodProduto,QuantSol *-1,(QuantSol *pliquido)*-1,Data,'F',2 " +
                " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                "where Prevenda.CodEmpresa =[EMP] AND Status ='D'   and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59'";
            if (!OclVendaFI)
            sql += @" UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))," +
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa " +
                    " where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // Months are grouped by the text "M/yyyy", and the ORDER BY turns that back into a
            // date by prefixing "01/", so months sort in time order and not as text, where "10/…"
            // would come before "9/…".
            sql += @") as Vendas " +
                "group by CodEmpresa_cf,(CAST(MONTH(DataHora_Cf) as VARCHAR) + '/' + CAST(year(DataHora_Cf) AS VARCHAR)) " +
                "ORDER BY cast( '01/' + (CAST(MONTH(DataHora_Cf) as VARCHAR) + '/' + CAST(year(DataHora_Cf) AS VARCHAR)) as date) ";

            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("01/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns sales per hour of day for one company over whole months, grouped by
        /// datepart(Hour).
        /// </summary>
        public static DataTable BuscarVendasMHora(int CodEmpresa, DateTime DataIni, DateTime DataFim, bool OclVendaFI = false)
        {
            DateTime primeiroDiaMes = new DateTime(DataFim.Year, DataFim.Month, 1);
            primeiroDiaMes = primeiroDiaMes.AddMonths(1);
            DataFim = primeiroDiaMes.AddDays(-1);

            // For cupons the hour comes from the latest payment time in CupomFormaPagto, while the
            // inner WHERE still filters on the cupom's own DataHora_Cf. A cupom with no payment
            // row gets a NULL time and is totalled under a NULL hour.
            string sql = @"select CodEmpresa_cf as CoEmpresa,datepart(Hour,DataHora_Cf) as Hora,SUM(Quantidade_Cf * PrecoUnitario_Cf) as ValorTotal " +
                " from( select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,(PrecoTotal_cf / Quantidade_cf) as PrecoUnitario_Cf,(Select max(DataHora_cfp) from Caixa..CupomFormaPagto WHere NroEcf_cfp = NroEcf_cf And CodEmpresa_cfp = CodEmpresa_cf ANd NroCupom_cfp = NroCupom_cf) as DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where CodEmpresa_cf =[EMP] and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL  select PreVenda.CodEmpresa,PreVenda.NumPrevenda,PrevendaProd.CodVendedor, CodProduto,QuantSol,PLiquido*-1,Data,'F',2 " +
                " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                "where Prevenda.CodEmpresa =[EMP] AND Status ='D'   and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            if (!OclVendaFI)
                sql += @" UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))/cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int))," +
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa " +
                    " where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            sql += @") as Vendas " +
                "group by CodEmpresa_cf,datepart(Hour,DataHora_Cf) ";
            
            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("01/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Returns per-seller totals for one company, with an optional extra filter. Tipo 0 adds
        /// product code and description to both the select and the GROUP BY; any other value groups
        /// by company and seller only.
        /// </summary>
        public static DataTable BuscarVendasProduto(int CodEmpresa, DateTime DataIni, DateTime DataFim, string Condicional, byte Tipo, bool OclVendaFI = false)
        {
            // Cupons counts distinct cupon numbers across sales and returns together here, because
            // the count has no Tipo condition as BuscarVendas has.
            string sql = @"select CodEmpresa_cf as CoEmpresa,NomeVendedor," + (Tipo == 0 ? " CodProduto_Cf as CodProduto,DescricaoProduto as Descricao," : "") + " COUNT(distinct nrocupom_cf) as Cupons," +
                "SUM(case when Tipo=1 then Quantidade_Cf  else 0 end) as QuantVenda," +
                "SUM(case when Tipo=2 then Quantidade_Cf else 0 end) as QuantDev," +
                "SUM(case when Tipo=1 then (Quantidade_Cf * PrecoUnitario_Cf) else 0 end) as ValorTotal," +
                "SUM(case when Tipo=2 then (Quantidade_Cf * PrecoUnitario_Cf) else 0 end) as Devolucao " +
                " from(select codempresa_cf,NroCupom_cf,nrovendedor_cf,codproduto_cf,Quantidade_Cf,(PrecoTotal_cf / Quantidade_cf) as " +
                " PrecoUnitario_Cf,DataHora_Cf,Status_Cf,1 as Tipo from caixa..cupomfiscal " +
                " where CodEmpresa_cf =[EMP]" +
                " and Status_cf IN('F','N') and DataHora_Cf between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' " +
                " UNION ALL  select Prevenda.CodEmpresa,PreVenda.NumPrevenda, PreVendaProd.CodVendedor as NumVendedor, CodProduto,QuantSol,PLiquido *-1,Data,'F',2 " +
                " from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa " +
                "where Prevenda.CodEmpresa =[EMP] AND Status ='D'  and Data between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            if (!OclVendaFI)
            sql += @" UNION ALL select codempresa_Lc,Numero_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar)," +
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2))/cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int))," +
                    "DataHora_Lc,'N',1 as Tipo from caixa..LogCaixa " +
                    " where CodEmpresa_Lc =[EMP] AND DataHora_Lc between '[DATAI] 00:00:00' and '[DATAF] 23:59:59' ";
            // Produto is inner joined, so sales of products missing from it are dropped. ProdLoja
            // is joined on both product and company and serves only as a source of columns for
            // Condicional.
            sql += @") as Vendas " +
                "  inner join DETNEW..Produto " +
                " on Produto.CodProduto = Vendas.CodProduto_Cf " +
                "  left Join DETNEW..ProdLoja " +
                " on ProdLoja.CodProduto = Vendas.CodProduto_Cf "+
                " AND ProdLoja.CodEmpresa = Vendas.CodEmpresa_Cf" +
                " left join DETNEW..Vendedor on CodVendedor = NroVendedor_Cf " +
                (!string.IsNullOrEmpty(Condicional) ? " WHERE " + Condicional : "") +
                " group by CodEmpresa_cf,NomeVendedor " + (Tipo == 0 ? " ,CodProduto_Cf,DescricaoProduto " : "");

            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("[EMP]", CodEmpresa.ToString()).Replace("[DATAI]", DataIni.ToString("dd/MM/yyyy")).Replace("[DATAF]", DataFim.ToString("dd/MM/yyyy")).Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }


        /// <summary>
        /// Loads one seller by key, with the same columns and company join as the filtered Buscar,
        /// so a seller whose company has no EMPRESANF row is not found.
        /// </summary>
        public static Vendedor BuscarVendedor(int codVendedor)
        {
            var sql = new StringBuilder();

            sql.Append("Select V.CodEmpresa,CodVendedor, E.NOMEFANT AS NomeEmpresa,");
            sql.Append("NomeVendedor,CodPessoa,Cpf,Senha,MetaG1,MetaG2,CodGrupoVenda,CodGrupoMeta,COALESCE(Status,0) as Status, IdCoordenador, Folgas ");
            sql.Append("From Vendedor V INNER JOIN EMPRESANF E ON E.CODEMPRESA = V.CODEMPRESA ");
            sql.Append("Where CodVendedor = @1 ");

            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();
            cmd.Parameters.Add(DAL.ObjectParameter("@1", codVendedor));

            return Gerenciador.Find<Vendedor>(cmd);
        }

        /// <summary>
        /// Lists every movement of one company in a date range, row by row, labelled by TipoMov.
        /// SET DATEFORMAT DMY makes the server read the dd/MM/yyyy literals built below as day,
        /// month, year.
        /// </summary>
        public static DataTable BuscaVendasData(int CodEmpresa, DateTime DataI, DateTime DataF, bool OclVendaFI = false)
        {
            string sql = "SET DATEFORMAT DMY;" +
            "SELECT distinct Movs.CodEmpresa_cf as CodEmpresa,Movs.DataHora as DataMov,Movs.Prevenda as NumNF,CASE WHEN OBS='' THEN Pessoa.Nome ELSE OBS END as NomeForn,Movs.CodProduto_cf as CodProduto,Produto.DescricaoProduto,Movs.Quantidade_cf as Quantidade,CAST(Movs.PrecoUnitario_Cf as numeric(18,2)) as ValorUnitario,Desconto_cf as Desconto,PrecoTotal_cf as Total, " + 
            " case  Movs.Tipo WHEN 1 then 'ENTRADA' WHEN 2 then 'VENDA' WHEN 3 then 'DEVOLUCAO'  WHEN 4 then 'EXCLUIDA' END as TipoMov,NumCupom,Cast(NroVendedor_cf as varchar) +' - '+ Vendedor.NomeVendedor as CodVendedor,CASE WHEN Status_cf ='C' THEN 'CUPOM CANCELADO' ELSE 'CONCLUIDO' END As Status " +
            "FROM ( " +
                " select CodEmpresa_cf,(SELECT Top 1 DataHora_Cfp FROM CAIXA..CupomFormaPagto WHERE Nrocupom_cfp = NroCupom_Cf And NroEcf_cfp= NroEcf_cf and CodEmpresa_cfp = CodEmpresa_cf AND Valor_cfp > 0.00) as DataHora,Prevenda_cf as Prevenda,Cliente_cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,Desconto_cf,PrecoTotal_cf,2 as Tipo,NroCupom_cf as NumCupom,NroVendedor_cf,'' as Obs,Status_cf from CAIXA..cupomfiscal " +
                " WHERE DataHora_cf " +
                " between '"+ DataI.ToString("dd/MM/yyyy 00:00:00") +"' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +"' " +
                "  AND CodEmpresa_cf =" + CodEmpresa.ToString() +
                " AND DataHora_Cf between  '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' " +
                " UNION ALL " +
                " select prevenda.codempresa,prevenda.Data,prevenda.NumPrevenda,prevenda.CodPessoa, CodProduto,QuantSol,Preco,ValorSub,(QuantSol * pliquido) as pt,3,0,PreVendaProd.CodVendedor,'','F' " +
                " from DETNEW..PreVenda " +
               " inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa" +
                " where PreVenda.Status ='D' and Prevenda.Data " +
                " between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' " +
                "  AND Prevenda.CodEmpresa =" + CodEmpresa.ToString() +
                " AND Prevenda.Data between  '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' " +
                " UNION ALL " +
                " select CodEmpresa_cf,DataHora_cf,Prevenda_cf as Prevenda,Cliente_cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,Desconto_cf,PrecoTotal_cf,4 as Tipo,NroCupom_cf as NumCupom,NroVendedor_cf,'' as Obs,Status_cf from CAIXA..cupomfiscal  LEFT JOIN CAIXA..CUpomFormaPagto on CodEmpresa_cf = CodEmpresa_cfp and Nrocupom_cfp = NroCupom_Cf And NroEcf_cfp= NroEcf_cf WHERE Status_cf ='C' AND DataHora_cf " +
                "  between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' and NroCupom_cfp is null  " +
                "  AND CodEmpresa_cf =" + CodEmpresa.ToString() +
                " AND DataHora_Cf between  '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' ";
                // With OclVendaFI set, only a space is appended, so the union ends after the
                // cancelled cupons.
                if (OclVendaFI)
                {
                    sql += " ";
                }
                else
                {
                    // LogCaixa rows also come in as Tipo 4, with decrypted columns filling the
                    // union slots in this order: Col7, Col5, Col2, Col3, Col4 divided by Col3,
                    // then discount 0, Col4 as total and Col1 as seller.
                    sql += " UNION ALL select codempresa_Lc,DataHora_Lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as int),"+ 
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int),"+
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),"+
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),"+
                    "cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)," +
                    "0,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)),4,Numero_Lc as NumCupom,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col1_Lc)) as int),'' as Obs,'N' " +
                    "from caixa..LogCaixa "+
                    " where CodEmpresa_Lc =" + CodEmpresa.ToString() +
                    " AND DataHora_Lc between  '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' ";
                }
                
                // Product, person and seller names are joined without a database prefix, so they
                // resolve in the connection's current database. The outer WHERE filters again on
                // the derived DataHora, and DISTINCT collapses identical rows.
                sql += " ) as Movs " +
                " left join Produto on Produto.CodProduto = Movs.CodProduto_cf " +
                " left join Pessoa on Pessoa.CodPessoa = Movs.Cliente_cf " +
                " left join Vendedor on Vendedor.CodVendedor = Movs.NroVendedor_cf " +

                " WHERE Movs.CodEmpresa_cf = " + CodEmpresa + 
                " AND Movs.DataHora " +
                " between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' " +
                " ORDER BY DataHora ";

            // Only the passphrase is replaced here, because company and dates were already
            // concatenated into the text as it was built.
            return new DbHelper().GetDataTable(DbHelper.CriarComando(sql.Replace("@senhaSoldaren", EvveTia.Classes.Config.Geral.GetSenha("SENHA_PLACEHOLDER")), 120, CommandType.Text), false);
        }

        /// <summary>
        /// Counts sellers whose IdCoordenador equals the given id; a coordinator with no sellers
        /// gives 0.
        /// </summary>
        public static int ContarCoordenador(int idCoordenador)
        {
            var sql = $@"SELECT COUNT(*) FROM DETNEW..VENDEDOR WHERE IDCOORDENADOR = {idCoordenador};";

            return new DbHelper().ExecuteScalar(DbHelper.CriarComando(sql, 120, CommandType.Text), false).ToInt32();
        }

        /// <summary>
        /// Detaches every seller from the given coordinator by setting IdCoordenador to NULL. The
        /// command runs with synchronous replication, like the object writes below.
        /// </summary>
        public static void LimparCoordenador(int idCoordenador)
        {
            var sql = $@"UPDATE DETNEW..VENDEDOR SET IDCOORDENADOR = NULL WHERE IDCOORDENADOR = {idCoordenador};";

            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(sql, 120, CommandType.Text), eTipoReplicacao.SINCRONO);
        }

        /// <summary>
        /// The next key is the current maximum CodVendedor plus one, so a maximum of 41 yields 42.
        /// </summary>
        public static int MaxCodigo()
        {
            return DataBaseExtensoes.GetMaxId("Vendedor", "CodVendedor").ToInt32() + 1;
        }

        /// <summary>
        /// Single entry point for writes. INSERT, UPDATE and DELETE go to the private helpers, and
        /// any other value throws ArgumentOutOfRangeException. The return value is whatever
        /// ExecuteNonQueryObjeto returns.
        /// </summary>
        public static int Salvar(Vendedor vendedor, eTipoPersistencia persistencia)
        {
            switch (persistencia)
            {
                case eTipoPersistencia.INSERT:
                    return Inserir(vendedor);
                case eTipoPersistencia.UPDATE:
                    return Editar(vendedor);
                case eTipoPersistencia.DELETE:
                    return Deletar(vendedor);
                default:
                    throw new ArgumentOutOfRangeException("persistencia", persistencia, null);
            }
        }

        private static int Inserir(Vendedor vendedor)
        {
            var helper = new DbHelper();
            // The key is always overwritten, even if the caller set one, and the caller's object
            // keeps the new CodVendedor after the call.
            vendedor.CodVendedor = MaxCodigo();

            return helper.ExecuteNonQueryObjeto(vendedor, eTipoPersistencia.INSERT, eTipoReplicacao.SINCRONO);
        }

        private static int Editar(Vendedor vendedor)
        {
            var helper = new DbHelper();

            // The whole object is passed to the helper, including CodVendedor, the property that
            // carries the primary-key flag.
            return helper.ExecuteNonQueryObjeto(vendedor, eTipoPersistencia.UPDATE, eTipoReplicacao.SINCRONO);
        }

        private static int Deletar(Vendedor vendedor)
        {
            var helper = new DbHelper();

            // As with Editar, the whole object is passed; CodVendedor is the property with the
            // primary-key flag.
            return helper.ExecuteNonQueryObjeto(vendedor, eTipoPersistencia.DELETE, eTipoReplicacao.SINCRONO);
        }
    }
}
