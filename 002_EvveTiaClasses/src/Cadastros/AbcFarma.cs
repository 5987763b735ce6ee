/*
 * Keeps a local copy of a drug price table (DETNEW..ABCFARMA) and uses it to suggest new product
 * prices. The table can be filled in four ways: a bulk copy from a remote SQL Server, a dBase
 * file, a semicolon-separated text file, or the pages of a web service. The last three empty the
 * table before they insert. GetTableAlteracoes joins the table to the product catalogue by barcode
 * and works out a suggested sale price for each product from its pricing rule.
 * GravarAlteracoesPrecos then runs the caller's update commands in one transaction. Several
 * methods read or change the static NumeroLoja and Message members of GeralSoldaren, which the
 * rest of the program shares.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Ws;
using EvveTia.Classes.Ws.ABCFarma;
using DalviZa.Db;
using DalviZa.Util;
using DataBaseExtensoes = DalviZa.Db.DataBaseExtensoes;
using GeralSoldaren = EvveTia.Classes.Geral.Geral;
using EvveTia.Classes.Config;
using System.Transactions;

namespace EvveTia.Classes.Cadastros
{
    /// <summary>
    /// Each instance holds one row of the ABCFARMA table. The property names are the same as the
    /// column names that the queries below read, and the import methods hand whole lists of these
    /// objects to DbHelper or DataBaseExtensoes to be inserted.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class AbcFarma
    {
        public String Med_Abc { get; set; }
        public String Med_Ctr { get; set; }
        public String Med_Lab { get; set; }
        public String Lab_Nom { get; set; }
        public String Med_Des { get; set; }
        public String Med_Apr { get; set; }
        /// <summary>
        /// The dBase import fills this from MED_FRA17 and the text import from field 6. The web
        /// service import always sets it to 0.
        /// </summary>
        public Decimal Med_Fra1 { get; set; }
        /// <summary>
        /// In GetTableAlteracoes, a value of 0 makes the query divide this row's prices by the
        /// product's EmbCompraQtd. Any other value divides them by 1.
        /// </summary>
        public Decimal Med_Uni { get; set; }
        public Decimal Med_IPI { get; set; }
        /// <summary>
        /// Kept as text. The web service import writes it as day/month/year.
        /// </summary>
        public String Med_DtVig { get; set; }
        public String Exp_13 { get; set; }
        public String Med_Barra { get; set; }
        public String Med_NegPos { get; set; }
        public String Med_Princi { get; set; }
        public String Med_Neutro { get; set; }
        /// <summary>
        /// GetTableAlteracoes reads this as NovoPF. The web service import fills it from one of the
        /// PF_17, PF_18 or PF_20 fields, chosen by the store's state.
        /// </summary>
        public Decimal Med_Pla1 { get; set; }
        /// <summary>
        /// GetTableAlteracoes reads this as NovoPM and PrecoCABC, and rows with a value of 0 or
        /// less are left out there. The web service import fills it from PMC_17, PMC_18 or PMC_20.
        /// </summary>
        public Decimal Med_Pco1 { get; set; }
        /// <summary>
        /// Not a table column. Only GetListaAbcFarma fills it, with the label that its CASE
        /// expression gives for Med_Ctr.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public String Classif { get; set; }
        /// <summary>
        /// Not a table column. Only GetListaAbcFarma fills it, with the label that its CASE
        /// expression gives for Med_NegPos.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public String Lista { get; set; }
        public String Med_RegiMS { get; set; }
        public String MED_TIPMED { get; set; }
        public String MED_NCM { get; set; }
        public String MED_DCB { get; set; }
        public String MED_CAS { get; set; }
        public String MED_ATC { get; set; }
        public String MED_CLATER { get; set; }
        public String MED_TARJA { get; set; }
        public String MED_POR344 { get; set; }
        public String MED_TISS { get; set; }
        public String MED_CONF87 { get; set; }
        public String MED_CAP { get; set; }


        #region [TABELA PORTAL]


        /// <summary>
        /// Copies every row of the remote ABCFARMA table into the same table on the local
        /// connection. The destination is not emptied first, so the copied rows are added to any
        /// rows already there. Returns false after showing a message when the remote server cannot
        /// be opened or the bulk copy fails, and true on success.
        /// </summary>
        public static bool BaixarPortal()
        {
            DataTable dtbDados;
            // Uses the AbcFarma.Portal application setting when it exists, and otherwise a fixed
            // connection string.
            var con = new SqlConnection(System.Configuration.ConfigurationManager.AppSettings["AbcFarma.Portal"] ?? @"Data Source=203.0.113.10,3305\sqlSOLDAREN;Initial Catalog=SoldarenNew;User Id=sa;Password=<password>");
            try { con.Open(); }
            catch
            {
                GeralSoldaren.Message.Show("Servidor Offline. Tente novamente mais tarde.", TipoMensagem.Exclamation);
                return false;
            }
            var conN = new SqlConnection(DAL.StringConnection);
            // Opening the local connection has no try block of its own, so a failure here reaches
            // the caller as an exception instead of returning false.
            conN.Open();


            // SET DATEFORMAT DMY applies only to the remote session. The whole result is loaded
            // into memory before the copy starts.
            var cmd = new SqlCommand("SET DATEFORMAT DMY;" + "select * from DETNEW..ABCFARMA") { Connection = con };
            dtbDados = new DataTable();
            dtbDados.Load(cmd.ExecuteReader());

            try
            {
                // BulkCopyTimeout is given in seconds, so 12000 allows about 3 hours 20 minutes.
                // No ColumnMappings are set, so SqlBulkCopy matches source and destination columns
                // by position, and both tables need the same column order.
                var bulk = new SqlBulkCopy(conN) { BulkCopyTimeout = 12000, DestinationTableName = "DETNEW..ABCFARMA" };
                bulk.WriteToServer(dtbDados);
                conN.Close();
                con.Close();
                return true;
            }
            catch (Exception ex)
            {
                GeralSoldaren.Message.Show("Problema na copia do portal :" + ex.Message, TipoMensagem.Bloqueio);
                conN.Close();
                con.Close();
            }
            return false;
        }
        #endregion

        #region [ATUALIZAR PRECO PELO ARQUIVO]

        /// <summary>
        /// Returns one row for each catalogue product whose ABCFarma maximum price differs from its
        /// current PrecoMaximo. Each row also carries a suggested sale price (NovoPV) and suggested
        /// prices for tiers 2 to 4. The schema is set up first so that the computed columns exist
        /// before the query result is loaded.
        /// </summary>
        public static DataTable GetTableAlteracoes()
        {
            try
            {
                var dt = new DataTable();
                dt.Columns.Add("CodProduto", typeof(long));
                dt.Columns.Add("DescricaoProduto", typeof(string));
                dt.Columns.Add("DescricaoPrecificacao", typeof(string));
                dt.Columns.Add("DescricaoLinha", typeof(string));
                dt.Columns.Add("DescricaoGrupo", typeof(string));
                dt.Columns.Add("NomeFantasia", typeof(string));
                dt.Columns.Add("NovoPM", typeof(double));
                dt.Columns.Add("PrecoMaximo", typeof(double));
                dt.Columns.Add("PrecoVenda", typeof(double));
                dt.Columns.Add("NovoPV", typeof(double));
                dt.Columns.Add("PrecoVenda2", typeof(double));
                dt.Columns.Add("Venda2Sugerido", typeof(double));
                dt.Columns.Add("PrecoVenda3", typeof(double));
                dt.Columns.Add("Venda3Sugerido", typeof(double));
                dt.Columns.Add("PrecoVenda4", typeof(double));
                dt.Columns.Add("Venda4Sugerido", typeof(double));
                dt.Columns.Add("PrecoFabrica", typeof(double));
                dt.Columns.Add("NovoPF", typeof(double));
                dt.Columns.Add("QtdEmb", typeof(int));
                // Expression column showing how far NovoPV sits below NovoPM, as a percentage. For
                // example, NovoPV 18.00 and NovoPM 20.00 give ((18 / 20 × 100) − 100) × −1 = 10.
                dt.Columns.Add("Margem", typeof(decimal), "(((NovoPV / NovoPM) * 100) - 100) * -1");
                dt.Columns.Add("AlteraPreco", typeof(string));
                dt.Columns.Add("PrecoReferencia", typeof(string));
                dt.Columns.Add("PrecoCABC", typeof(double));
                dt.Columns.Add("MargemLucro", typeof(double));
                dt.Columns.Add("TipoMargem", typeof(string));
                dt.Columns.Add("MargemLucro2", typeof(double));
                dt.Columns.Add("MargemLucro3", typeof(double));
                dt.Columns.Add("MargemLucro4", typeof(double));

                // Candidate barcodes come from both the main barcode in Produto and the extra
                // barcodes in ProdCodBarra, so a product matches on any of them. If two of a
                // product's barcodes match two ABCFarma rows, the product appears twice. When
                // MED_UNI is 0, the prices are divided by EmbCompraQtd, so MED_PCO1 60.00 with
                // EmbCompraQtd 3 gives a NovoPM of 20.00. Prices are looked up for store
                // NumeroLoja, or for store 1 when NumeroLoja is 0. Products priced on PrecoCusto,
                // and products whose max price already matches, are left out. The result is sorted
                // by the price difference.
                string aSql = "select Produto.CodProduto,       " + Environment.NewLine +
                              "       Produto.DescricaoProduto,       " + Environment.NewLine +
                              "       ProdPrecificacao.DescricaoPrecificacao,       " + Environment.NewLine +
                              "       ProdFabricante.NomeFantasia,       " + Environment.NewLine +
                              "       ProdPrecificacao.PrecoReferencia,       " + Environment.NewLine +
                              "       ProdPrecificacao.AlteraPreco,       " + Environment.NewLine +
                              "       ProdPrecificacao.MargemLucro,       " + Environment.NewLine +
                              "       ProdPrecificacao.MargemLucro2,       " + Environment.NewLine +
                              "       ProdPrecificacao.MargemLucro3,       " + Environment.NewLine +
                              "       ProdPrecificacao.MargemLucro4,       " + Environment.NewLine +
                              "       ProdPrecificacao.TipoMargem,       " + Environment.NewLine +
                              "       CAST((AbcFarma.MED_PCO1 / (case when AbcFarma.MED_UNI = 0 then produto.EmbCompraQtd else 1 end)) as numeric(18,2)) as NovoPM,       " + Environment.NewLine +
                              "       CAST((AbcFarma.MED_PLA1 / (case when AbcFarma.MED_UNI = 0 then produto.EmbCompraQtd else 1 end)) as numeric(18,2)) as NovoPF,       " + Environment.NewLine +
                              "       ProdPreco.PrecoMaximo,       " + Environment.NewLine +
                              "       case when AbcFarma.MED_UNI = 0" + Environment.NewLine +
                              "         then produto.EmbCompraQtd" + Environment.NewLine +
                              "         else 1" + Environment.NewLine +
                              "       end as QtdEmb,       " + Environment.NewLine +
                              "       ProdPreco.PrecoVenda,       " + Environment.NewLine +
                              "       ProdPreco.PrecoVenda2,       " + Environment.NewLine +
                              "       ProdPreco.PrecoVenda3,       " + Environment.NewLine +
                              "       ProdPreco.PrecoVenda4,       " + Environment.NewLine +
                              "       ProdPreco.PrecoFabrica,       " + Environment.NewLine +
                              "       CAST((AbcFarma.MED_PCO1 / (case when AbcFarma.MED_UNI = 0 then produto.EmbCompraQtd else 1 end)) as numeric(18,2)) as PrecoCABC,       " + Environment.NewLine +
                              "       ProdGrupo.Descricao as DescricaoGrupo,       " + Environment.NewLine +
                              "       ProdLinha.Descricao as DescricaoLinha  " + Environment.NewLine +

                              "  from (select codproduto, \r\n" +
                              "               codbarra \r\n" +
                              "          from soldarenNEW..Produto \r\n" +
                              "         union\r\n" +
                              "        select codproduto, \r\n" +
                              "               codbarra \r\n" +
                              "          from soldarenNEW..ProdCodBarra\r\n" +
                              "       ) as Produtos       " + Environment.NewLine +
                              "       inner join soldarenNEW..AbcFarma on Produtos.CodBarra = AbcFarma.MED_BARRA       " + Environment.NewLine +
                              "       inner join soldarenNEW..Produto on Produto.CodProduto = Produtos.CodProduto       " + Environment.NewLine +
                              "       inner join soldarenNEW..ProdLoja on prodloja.codproduto = Produto.CodProduto and ProdLoja.CodEmpresa = " +
                              (GeralSoldaren.NumeroLoja == 0 ? 1 : GeralSoldaren.NumeroLoja) + "       " + Environment.NewLine +

                              "       inner join soldarenNEW..ProdPreco on ProdPreco.CodProduto = Produto.CodProduto and ProdPreco.CodEmpresa = ProdLoja.CodEmpresa       " +
                              Environment.NewLine +
                              "       inner join soldarenNEW..ProdPrecificacao on ProdPrecificacao.CodPrecificacao = ProdLoja.CodPrecificacao       " + Environment.NewLine +
                              "       left join soldarenNEW..ProdFabricante on ProdFabricante.CodFabricante = Produto.CodFabricante       " + Environment.NewLine +
                              "       left join soldarenNEW..ProdLinha ON Prodlinha.CodLinha = Produto.CodLinha       " + Environment.NewLine +
                              "       left join soldarenNEW..ProdGrupo ON ProdGrupo.CodGrupo = Produto.CodGrupo " + Environment.NewLine +

                              "where Produtos.CodBarra not in ('', '0', ' ') \r\n" +
                              "  and MED_PCO1 > 0 \r\n" +
                              "  and ProdPrecificacao.PrecoReferencia <> 'PrecoCusto'\r\n" +
                              "  and CAST((AbcFarma.MED_PCO1 / (case when AbcFarma.MED_UNI = 0 then produto.EmbCompraQtd else 1 end)) as numeric(18,2)) <> ProdPreco.PrecoMaximo" +
                              " order by ((AbcFarma.MED_PCO1 / (case when AbcFarma.MED_UNI = 0 then produto.EmbCompraQtd else 1 end)) - PrecoMaximo)";
                // DataTable.Load fills the predefined columns by name. Columns the query does not
                // return, such as NovoPV and the Venda*Sugerido columns, stay empty until the loop
                // below fills them.
                dt.Load(DAL.GetDataReader(CommandSql.Select(aSql)));
                foreach (DataRow dr in dt.Rows)
                {
                    // The reference value is used as a column name in dr[precoRef], so it has to
                    // name a column of this table, such as PrecoMaximo. Otherwise the DataRow
                    // indexer throws and the catch below returns an empty table.
                    var precoRef = dr["PrecoReferencia"].ToString();
                    decimal precoAbc = 0M;
                    decimal margemValor = 0M;
                    decimal novaMargem = 0M;
                    decimal venda2 = 0M, venda3 = 0M, venda4 = 0M;
                    // Each tier suggestion starts as the tier's current price. It is replaced only
                    // when a positive margin is found for that tier further down.
                    dr["Venda2Sugerido"] = dr["PrecoVenda2"];
                    dr["Venda3Sugerido"] = dr["PrecoVenda3"];
                    dr["Venda4Sugerido"] = dr["PrecoVenda4"];
                    // The new price base is the ABCFarma maximum price (PrecoCABC) when the
                    // product is priced from PrecoMaximo, and the ABCFarma factory price (NovoPF)
                    // for any other reference.
                    precoAbc = precoRef == "PrecoMaximo" ? Convert.ToDecimal(dr["PrecoCABC"]) : Convert.ToDecimal(dr["NovoPF"]);
                    // With TipoMargem "V", the margins are worked out again from the current sale
                    // prices against the current reference value. With any other type, the stored
                    // MargemLucro percentages are used as they are.
                    if (dr["TipoMargem"].ToString() == "V")
                    {
                        // With PrecoMaximo as reference, the sale price sits below the reference,
                        // so the difference is negated to get a positive discount. PrecoVenda
                        // 18.00 against PrecoMaximo 20.00 gives (18 − 20) × −1 = 2.00. With any
                        // other reference, the margin is a markup above the reference.
                        margemValor = ((dr["PrecoVenda"].ToDecimal() - dr[precoRef].ToDecimal()) * (precoRef == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                        // A zero reference value gives no percentage, so the product keeps a
                        // margin of 0 instead of dividing by zero.
                        if (precoAbc > 0 && dr[precoRef].ToDecimal() != 0)
                        {
                            var precoRefDecimal = dr[precoRef].ToDecimal();
                            // The margin as a percentage of the current reference value. For
                            // example, 2.00 over 20.00 gives 10.00.
                            novaMargem = Convert.ToDecimal((margemValor / precoRefDecimal) * 100).RoundDecimal(2);
                            // The same calculation is made for each of tiers 2 to 4, but only when
                            // that tier has a price above 0. Otherwise the tier's margin stays 0
                            // and its current price is kept.
                            if (Convert.ToDouble(dr["PrecoVenda2"]) > 0)
                                venda2 = (Convert.ToDecimal((Convert.ToDouble(dr["PrecoVenda2"]) - Convert.ToDouble(precoRefDecimal)) * (precoRef == "PrecoMaximo" ? -1 : 1)) / precoRefDecimal * 100).RoundDecimal(2);
                            if (Convert.ToDouble(dr["PrecoVenda3"]) > 0)
                                venda3 = (Convert.ToDecimal((Convert.ToDouble(dr["PrecoVenda3"]) - Convert.ToDouble(precoRefDecimal)) * (precoRef == "PrecoMaximo" ? -1 : 1)) / precoRefDecimal * 100).RoundDecimal(2);
                            if (Convert.ToDouble(dr["PrecoVenda4"]) > 0)
                                venda4 = (Convert.ToDecimal((Convert.ToDouble(dr["PrecoVenda4"]) - Convert.ToDouble(precoRefDecimal)) * (precoRef == "PrecoMaximo" ? -1 : 1)) / precoRefDecimal * 100).RoundDecimal(2);
                        }
                    }
                    else
                    {
                        // Stored margins are taken as percentages without checking the tier
                        // prices. A stored margin of 0 or less leaves that tier's suggestion at
                        // its current price.
                        novaMargem = Convert.ToDecimal(dr["MargemLucro"]);
                        venda2 = Convert.ToDecimal(dr["MargemLucro2"]);
                        venda3 = Convert.ToDecimal(dr["MargemLucro3"]);
                        venda4 = Convert.ToDecimal(dr["MargemLucro4"]);
                    }
                    // The margin is applied to the new base in the direction set by the reference.
                    // With PrecoMaximo, a base of 25.00 and a margin of 10 give 25.00 − 2.50 =
                    // 22.50. With a factory-price reference, a base of 10.00 and a margin of 30
                    // give 13.00.
                    dr["NovoPV"] = (precoAbc + ((novaMargem / 100) * precoAbc) * (precoRef == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                    // Tier suggestions change only for a positive margin, and unlike NovoPV they
                    // are not limited by NovoPM.
                    if (venda2 > 0) dr["Venda2Sugerido"] = (precoAbc + (venda2 / 100) * precoAbc * (precoRef == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                    if (venda3 > 0) dr["Venda3Sugerido"] = (precoAbc + (venda3 / 100) * precoAbc * (precoRef == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                    if (venda4 > 0) dr["Venda4Sugerido"] = (precoAbc + (venda4 / 100) * precoAbc * (precoRef == "PrecoMaximo" ? -1 : 1)).RoundDecimal(2);
                    // NovoPV is kept at or below NovoPM. For example, a computed 21.30 against a
                    // NovoPM of 20.00 becomes 20.00.
                    if (Convert.ToDecimal(dr["NovoPM"]) < Convert.ToDecimal(dr["NovoPV"])) dr["NovoPV"] = Convert.ToDecimal(dr["NovoPM"]).RoundDecimal(2);

                }
                return dt;
            }
            catch (Exception ex)
            {
                // On any failure the error is shown and the caller gets a table without the
                // columns defined above, not a partially filled one.
                GeralSoldaren.Message.Show("Problema ao carregar alterações de preço: " + ex.Message, TipoMensagem.Bloqueio);
                return new DataTable();
            }
        }

        /// <summary>
        /// Reads every row of the AbcFarma table into objects, mapping each one by column position.
        /// The classification and list codes are turned into text labels in SQL. A null reader
        /// gives an empty list.
        /// </summary>
        public static List<AbcFarma> GetListaAbcFarma()
        {
            var sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("MED_ABC, MED_CTR, MED_LAB, LAB_NOM, MED_DES, MED_APR, ");
            sql.Append("MED_FRA1, MED_UNI, MED_IPI, MED_DTVIG, EXP_13,  ");
            // The placeholder column MG takes position 12. It is skipped in the mapping below, so
            // positions 13 onward must stay in this order.
            sql.Append("MED_BARRA, '' as MG, MED_NEGPOS, MED_PRINCI,  ");
            sql.Append("MED_NEUTRO, MED_PLA1, MED_PCO1, ");
            // Turns the one-letter Med_Ctr code into a label. Any other code becomes an empty
            // string.
            sql.Append("CASE ");
            sql.Append("WHEN MED_CTR = 'O' Then 'CORRELATO' ");
            sql.Append("WHEN MED_CTR = 'H' Then 'HOSPITALAR' ");
            sql.Append("WHEN MED_CTR = 'X' Then 'NÃO MONITORADO' ");
            sql.Append("WHEN MED_CTR = 'L' Then 'LIBERADO' ");
            sql.Append("WHEN MED_CTR = 'M' Then 'MONITORADO' ");
            sql.Append("Else '' ");
            sql.Append("END AS Classificacao, ");
            // Turns the Med_NegPos sign or letter into a label. Any other value becomes an empty
            // string.
            sql.Append("CASE ");
            sql.Append("WHEN Med_NegPos  = 'N' Then 'NEUTRA' ");
            sql.Append("WHEN Med_NegPos = '+' Then 'POSITIVA'  ");
            sql.Append("WHEN Med_NegPos = '-' Then 'NEGATIVA'  ");
            sql.Append("WHEN Med_NegPos = 'O' Then 'OUTRA'  ");
            sql.Append("Else ''  ");
            sql.Append("END AS Lista,MED_REGIMS,MED_TIPMED,MED_NCM,MED_DCB,MED_CAS,MED_ATC,MED_CLATER,MED_TARJA,MED_POR344,MED_TISS,MED_CONF87,MED_CAP  ");
            sql.Append("From AbcFarma ");
            var cmd = DAL.ObjectCommand();
            cmd.CommandText = sql.ToString();

            List<AbcFarma> lstAbcFarma = new List<AbcFarma>();
            using (IDataReader dt = DAL.GetDataReader(cmd))
            {
                if (dt != null)
                {
                    while (dt.Read())
                    {
                        // A database null arrives as DBNull, not null, so the ?? fallback is not
                        // used for it. Convert.ToString still turns DBNull into an empty string.
                        // GetDecimal and GetString throw on DBNull, so the numeric columns and the
                        // two label columns must hold values.
                        AbcFarma ItensAbcFarma = new AbcFarma()
                        {
                            Med_Abc = Convert.ToString(dt[0] ?? ""),
                            Med_Ctr = Convert.ToString(dt[1] ?? ""),
                            Med_Lab = Convert.ToString(dt[2] ?? ""),
                            Lab_Nom = Convert.ToString(dt[3] ?? ""),
                            Med_Des = Convert.ToString(dt[4] ?? ""),
                            Med_Apr = Convert.ToString(dt[5] ?? ""),
                            Med_Fra1 = dt.GetDecimal(6),
                            Med_Uni = dt.GetDecimal(7),
                            Med_IPI = dt.GetDecimal(8),
                            Med_DtVig = Convert.ToString(dt[9] ?? ""),
                            Exp_13 = Convert.ToString(dt[10] ?? ""),
                            Med_Barra = Convert.ToString(dt[11] ?? ""),
                            Med_NegPos = Convert.ToString(dt[13] ?? ""),
                            Med_Princi = Convert.ToString(dt[14] ?? ""),
                            Med_Neutro = Convert.ToString(dt[15] ?? ""),
                            Med_Pla1 = dt.GetDecimal(16),
                            Med_Pco1 = dt.GetDecimal(17),
                            Classif = dt.GetString(18) ?? "",
                            Lista = dt.GetString(19) ?? "",
                            Med_RegiMS = Convert.ToString(dt[20] ?? ""),
                            MED_TIPMED = Convert.ToString(dt[21] ?? ""),
                            MED_NCM = Convert.ToString(dt[22] ?? ""),
                            MED_DCB = Convert.ToString(dt[23] ?? ""),
                            MED_CAS = Convert.ToString(dt[24] ?? ""),
                            MED_ATC = Convert.ToString(dt[25] ?? ""),
                            MED_CLATER = Convert.ToString(dt[26] ?? ""),
                            MED_TARJA = Convert.ToString(dt[27] ?? ""),
                            MED_POR344 = Convert.ToString(dt[28] ?? ""),
                            MED_TISS = Convert.ToString(dt[29] ?? ""),
                            MED_CONF87 = Convert.ToString(dt[30] ?? ""),
                            MED_CAP = Convert.ToString(dt[31] ?? "")
                        };
                        lstAbcFarma.Add(ItensAbcFarma);
                    }
                }
            }
            cmd.Dispose();
            return lstAbcFarma;
        }
        /// <summary>
        /// Runs the caller's price update commands as one unit inside a TransactionScope, so either
        /// all of them are committed or none are.
        /// </summary>
        public static void GravarAlteracoesPrecos(List<IDbCommand> comandos)
        {
            // The store number is set to 0 while saving and restored afterwards.
            var lojaAtual = GeralSoldaren.NumeroLoja;
            GeralSoldaren.NumeroLoja = 0;
            // ReadCommitted isolation. TimeSpan.MaxValue asks for no limit, but
            // System.Transactions still caps the timeout at the machine's maximum transaction
            // timeout.
            var transactionOptions = new TransactionOptions
            {
                IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted,
                Timeout = TimeSpan.MaxValue
            };
            try
            {
                using (var scope = new TransactionScope(TransactionScopeOption.Required, transactionOptions))
                {
                    try
                    {
                        DAL.ExecuteListCommand(comandos);
                        // Complete marks the scope to commit when it is disposed. If an exception
                        // skips this call, disposing the scope rolls the work back.
                        scope.Complete();
                    }
                    catch (TransactionAbortedException)
                    {
                        // The abort is passed on to the caller after the rollback. The finally
                        // block still puts the store number back.
                        Transaction.Current.Rollback();
                        throw;
                    }
                }
            }
            finally
            {
                // This runs on success and on failure, so the program never keeps the 0 store
                // number after this method ends.
                GeralSoldaren.NumeroLoja = lojaAtual;
            }
        }

        #endregion

        /// <summary>
        /// Replaces the ABCFARMA table with the rows of a dBase file read through the Jet OLE DB
        /// provider. caminho is the full path of TABELA.DBF. If the folder cannot be opened, the
        /// method returns without a message and leaves the table as it was.
        /// </summary>
        public static void GetImportarTabelaAbcFarma(string caminho)
        {
            try
            {
                var sql = new StringBuilder();
                // The file supplies the 17 price columns. The newer columns it lacks are selected
                // as empty literals, so every object is filled the same way.
                sql.Append("SELECT MED_ABC, MED_CTR, MED_LAB, LAB_NOM, MED_DES, MED_APR, MED_FRA17, MED_UNI, MED_IPI, MED_DTVIG, EXP_13, MED_BARRA, MED_GENE, ");
                sql.Append("MED_NEGPOS, MED_PRINCI, MED_REGIMS, MED_PLA17, MED_PCO17, '' AS MED_TIPMED, '' AS MED_NCM, '' AS MED_DCB, '' AS MED_CAS, ");
                sql.Append("'' AS MED_ATC, '' AS MED_CLATER, '' AS MED_TARJA, '' AS MED_POR344, '' AS MED_TISS, '' AS MED_CONF87, '' AS MED_CAP ");
                sql.Append("FROM TABELA");

                // Jet's dBase driver opens a folder as the database. So the path is uppercased and
                // the file name is removed, which turns c:\abc\tabela.dbf into C:\ABC\, and TABELA
                // in the query names the file.
                OleDbConnection conn = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + caminho.ToUpper().Replace("TABELA.DBF", string.Empty) + ";Extended Properties=dBase 5.0;Persist Security Info=False");
                try
                {
                    conn.Open();
                }
                catch
                {
                    return;
                }
                OleDbCommand cmd = conn.CreateCommand();
                cmd.CommandText = sql.ToString();
                List<AbcFarma> lst = new List<AbcFarma>();
                using (IDataReader dt = cmd.ExecuteReader())
                {
                    while (dt.Read())
                    {
                        // Nulls from the file arrive as DBNull, which the ?? fallbacks do not
                        // catch, so Convert.ToDecimal throws on a null numeric field and the whole
                        // import stops.
                        AbcFarma ItensAbc = new AbcFarma()
                        {
                            Med_Abc = Convert.ToString(dt["MED_ABC"] ?? string.Empty),
                            Med_Ctr = Convert.ToString(dt["MED_CTR"] ?? string.Empty),
                            Med_Lab = Convert.ToString(dt["MED_LAB"] ?? string.Empty),
                            Lab_Nom = Convert.ToString(dt["LAB_NOM"] ?? string.Empty),
                            Med_Des = Convert.ToString(dt["MED_DES"] ?? string.Empty),
                            Med_Apr = Convert.ToString(dt["MED_APR"] ?? string.Empty),
                            Med_Fra1 = Convert.ToDecimal(dt["MED_FRA17"] ?? string.Empty),
                            Med_Uni = Convert.ToDecimal(dt["MED_UNI"] ?? string.Empty),
                            Med_IPI = Convert.ToDecimal(dt["MED_IPI"] ?? string.Empty),
                            Med_DtVig = Convert.ToString(dt["MED_DTVIG"] ?? string.Empty),
                            Exp_13 = Convert.ToString(dt["EXP_13"] ?? string.Empty),
                            Med_Barra = Convert.ToString(dt["MED_BARRA"] ?? string.Empty),
                            Med_NegPos = Convert.ToString(dt["MED_NEGPOS"] ?? string.Empty),
                            Med_Princi = Convert.ToString(dt["MED_PRINCI"] ?? string.Empty),
                            Med_RegiMS = Convert.ToString(dt["MED_REGIMS"] ?? string.Empty),
                            Med_Pla1 = Convert.ToDecimal(dt["MED_FRA17"] ?? 0) == 0 ? Convert.ToDecimal(dt["MED_PLA17"] ?? 0) : Convert.ToDecimal(dt["MED_PLA17"] ?? 0) / Convert.ToDecimal(dt["MED_FRA17"] ?? 1),
                            Med_Pco1 = Convert.ToDecimal(dt["MED_FRA17"] ?? 0) == 0 ? Convert.ToDecimal(dt["MED_PCO17"] ?? 0) : Convert.ToDecimal(dt["MED_PCO17"] ?? 0) / Convert.ToDecimal(dt["MED_FRA17"] ?? 1),
                            MED_TIPMED = Convert.ToString(dt["MED_TIPMED"] ?? string.Empty),
                            MED_NCM = Convert.ToString(dt["MED_NCM"] ?? string.Empty),
                            MED_DCB = Convert.ToString(dt["MED_DCB"] ?? string.Empty),
                            MED_CAS = Convert.ToString(dt["MED_CAS"] ?? string.Empty),
                            MED_ATC = Convert.ToString(dt["MED_ATC"] ?? string.Empty),
                            MED_CLATER = Convert.ToString(dt["MED_CLATER"] ?? string.Empty),
                            MED_TARJA = Convert.ToString(dt["MED_TARJA"] ?? string.Empty),
                            MED_POR344 = Convert.ToString(dt["MED_POR344"] ?? string.Empty),
                            MED_TISS = Convert.ToString(dt["MED_TISS"] ?? string.Empty),
                            MED_CONF87 = Convert.ToString(dt["MED_CONF87"] ?? string.Empty),
                            MED_CAP = Convert.ToString(dt["MED_CAP"] ?? string.Empty)
                        };
                        lst.Add(ItensAbc);
                    }
                }
                var db = new DbHelper();
                // The table is emptied with a 120-second command timeout before the new rows are
                // inserted. Both calls ask DbHelper to throw on error.
                db.ExecuteNonQuery(DbHelper.CriarComando("TRUNCATE TABLE DETNEW..ABCFARMA", 120), throwException: true);
                db.ExecuteNonQueryLista(lst, throwException: true);
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Replaces the ABCFARMA table with the lines of a semicolon-separated text file, one
        /// product per line. Field 12 is not read.
        /// </summary>
        public static void GetImportarAbcFarmaTXT(string Caminho)
        {
            try
            {
                var arquivo = new StreamReader(Caminho);
                String line;
                List<AbcFarma> lst = new List<AbcFarma>();
                while ((line = arquivo.ReadLine()) != null)
                {
                    // The fields are read by position, so a line with fewer than 18 fields throws
                    // below and is skipped.
                    string[] campos = line.Split(';');
                    // Any line whose fields are missing or whose numbers fail to parse is dropped
                    // without a message, and the import goes on with the next line.
                    try
                    {
                        AbcFarma ItensAbc = new AbcFarma()
                        {
                            Med_Abc = Convert.ToString(campos[0]),
                            Med_Ctr = Convert.ToString(campos[1]),
                            Med_Lab = Convert.ToString(campos[2]),
                            Lab_Nom = Convert.ToString(campos[3]),
                            Med_Des = Convert.ToString(campos[4]),
                            Med_Apr = Convert.ToString(campos[5]),
                            Med_Fra1 = Convert.ToDecimal("0" +campos[6]),
                            Med_Uni = Convert.ToDecimal("0" +campos[7]),
                            Med_IPI = Convert.ToDecimal("0" +campos[8]),
                            Med_DtVig = Convert.ToString(campos[9]),
                            Exp_13 = Convert.ToString(campos[10]),
                            Med_Barra = Convert.ToString(campos[11]),
                            Med_NegPos = Convert.ToString(campos[13]),
                            Med_Princi = Convert.ToString(campos[14]),
                            Med_RegiMS = Convert.ToString(campos[15]),
                            Med_Pla1 = Convert.ToDecimal("0" +campos[7]) == 0 ? Convert.ToDecimal("0" +campos[16]) : Convert.ToDecimal("0" +campos[16]) / Convert.ToDecimal("0" +campos[7]),
                            Med_Pco1 = Convert.ToDecimal("0" +campos[7]) == 0 ? Convert.ToDecimal("0" +campos[17]) : Convert.ToDecimal("0" +campos[17]) / Convert.ToDecimal("0" +campos[7]) ,
                        };
                        lst.Add(ItensAbc);
                    }
                    catch
                    {}
                }
                // The table is emptied with a 120-second timeout, then the parsed rows are
                // inserted.
                var db = new DbHelper();
                db.ExecuteNonQuery(DbHelper.CriarComando("TRUNCATE TABLE DETNEW..ABCFARMA", 120), throwException: true);
                db.ExecuteNonQueryLista(lst, throwException: true);
            }
            catch { throw; }
        }

        /// <summary>
        /// An iterator, so nothing runs until the caller calls MoveNext. It yields each page's
        /// response as that page is reached, then a status string, and only saves when it is
        /// advanced once more after that string. Errors reach the caller through MoveNext. The
        /// saved rows replace the whole table inside one transaction.
        /// </summary>
        public static IEnumerator GetImportarTabelaAbcFarmaWebSvc()
        {
            // The service sends numbers and dates in en-US format, with a dot as the decimal
            // separator. They are parsed with that culture whatever the machine's culture is.
            CultureInfo en_us = new CultureInfo("en-US");
            var emp = EmpresaNf.GetFindEmpresa(GeralSoldaren.NumeroLoja);

            bool abcFarmaDef17 = false;
            bool abcFarmaDef20 = false;

            // The store's state picks which set of price fields to store. The states listed here
            // use the 17 fields, RJ uses the 20 fields, and every other state uses the 18 fields.
            if (emp.UF.IN("AC", "ES", "GO", "MT", "MS", "PA", "RR", "SC", "SP"))
            {
                abcFarmaDef17 = true;
            }
            else if (emp.UF == "RJ")
            {
                abcFarmaDef20 = true;
            }

            List<AbcFarma> lstAbc = new List<AbcFarma>();
            // Only the login is checked. An empty password is passed on to the service unchanged.
            string CnpjCli = Gerenciador.BuscaConfigGeralSERV("W_LOGINABCFARMA");
            string SenhaCli = Gerenciador.BuscaConfigGeralSERV("W_SENHAABCFARMA");

            if (string.IsNullOrEmpty(CnpjCli))
            {
                throw new Exception("Dados de login não cadastrados, informe no cadastro de empresa - parametros.");
            }

            WsABCFarma ws = new WsABCFarma(CnpjCli, SenhaCli, "83210229000188");
            // The first page is fetched before the loop to learn the total page count and the
            // starting page number.
            var retorno = ws.Consultar(1);

            if (retorno.erro != null)
            {
                throw new Exception("Resposta da ABCFarma: " + retorno.erro.error_code + " | " + retorno.erro.error_message);
            }

            short totalPaginas = retorno.sucesso.total_paginas;

            // The loop relies on the break below to end before pg overflows.
            for (short pg = retorno.sucesso.pagina; pg <= totalPaginas; pg++)
            {
                // Catches an error in a page fetched at the end of the previous pass. The first
                // page was already checked above.
                if (retorno.erro != null)
                {
                    throw new Exception("Resposta da ABCFarma: " + retorno.erro.error_code + "|" + retorno.erro.error_message);
                }

                // The caller gets each page before its products are converted, so it can show
                // progress.
                yield return retorno;

                // Every product on the page becomes one row. A value that fails to parse throws
                // and ends the enumeration without saving.
                for (int prod = 0; prod < retorno.sucesso.data.Count; prod++)
                {
                    var dados = retorno.sucesso.data[prod];

                    decimal precoLab = 0M;
                    decimal precoMax = 0M;
                    if (abcFarmaDef17)
                    {
                        precoLab = Convert.ToDecimal(dados.PF_17, en_us);
                        precoMax = Convert.ToDecimal(dados.PMC_17, en_us);
                    }
                    else if (abcFarmaDef20)
                    {
                        precoLab = Convert.ToDecimal(dados.PF_20, en_us);
                        precoMax = Convert.ToDecimal(dados.PMC_20, en_us);
                    }
                    else
                    {
                        precoLab = Convert.ToDecimal(dados.PF_18, en_us);
                        precoMax = Convert.ToDecimal(dados.PMC_18, en_us);
                    }

                    // The date is parsed with en-US rules and rewritten as day/month/year, which
                    // is the text form this table stores.
                    var dtVigencia = Convert.ToDateTime(dados.DATA_VIGENCIA, en_us).ToString("dd/MM/yyyy");
                    AbcFarma produto = new AbcFarma()
                    {
                        Med_Abc = dados.ID_PRODUTO,
                        Med_Ctr = dados.ID_REGIME_PRECO,
                        Med_Lab = dados.ID_FABRICANTE,
                        Lab_Nom = dados.NOME_FABRICANTE,
                        Med_Des = dados.NOME,
                        Med_Apr = dados.DESCRICAO,
                        Med_Fra1 = 0.0M,
                        Med_Uni = Convert.ToDecimal(dados.QTD_EMBALAGEM, en_us),
                        Med_IPI = Convert.ToDecimal(dados.PERCENTUAL_IPI, en_us),
                        Med_DtVig = dtVigencia,
                        Med_Barra = dados.EAN,
                        Med_NegPos = dados.ID_LCCT,
                        Med_Princi = dados.COMPOSICAO,
                        Med_RegiMS = dados.REGISTRO_ANVISA,
                        Med_Pla1 = precoLab,
                        Med_Pco1 = precoMax,
                        MED_TIPMED = dados.ID_TIPO_PRODUTO,
                        MED_NCM = dados.NCM, MED_DCB = dados.DCB,
                        MED_CAS = dados.CAS,
                        MED_ATC = dados.ATC_CODE,
                        MED_CLATER = dados.CLASSE_TERAPEUTICA,
                        MED_TARJA = dados.ID_TARJA,
                        MED_POR344 = dados.PORTARIA_344_98,
                        MED_TISS = dados.TISS_TUSS,
                        MED_CONF87 = dados.CONFAZ_87,
                        MED_CAP = dados.CAP,
                        Exp_13 = string.Empty,
                    };

                    lstAbc.Add(produto);
                }

                // The next page is requested only while pages remain. Without this check the loop
                // would ask for a page beyond total_paginas.
                if (pg + 1 > totalPaginas)
                {
                    break;
                }
                retorno = ws.Consultar((short)(pg + 1));
            }

            // Lets the caller show a message before the save, which can take a long time.
            yield return "Salvando ABCFarma, aguarde...";
            TransactionOptions scopeOptions = new TransactionOptions();
            scopeOptions.IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted;
            scopeOptions.Timeout = TimeSpan.MaxValue;

            List<IDbCommand> lstCmd = new List<IDbCommand>();
            // The truncate is the first command in the same transaction as the inserts, so the old
            // rows disappear only if the new ones are committed.
            lstCmd.Add(DbHelper.CriarComando("TRUNCATE TABLE DETNEW..ABCFARMA", 120));

            // Commands are built in chunks of 300 objects through NumberPagesListT and PagesListT,
            // and every chunk's commands are appended after the truncate.
            int numPaginas = lstAbc.NumberPagesListT(300);

            for (int pagina = 1; pagina <= numPaginas; pagina++)
            {
                var lstPagina = lstAbc.PagesListT(300, pagina);
                lstCmd.AddRange(DataBaseExtensoes.GerarListaComandos(lstPagina));
            }

            // Uses ReadCommitted isolation and the largest timeout allowed, as in
            // GravarAlteracoesPrecos.
            using (TransactionScope transaction = new TransactionScope(TransactionScopeOption.Required, scopeOptions))
            {
                try
                {
                    DbHelper db = new DbHelper();
                    db.ExecuteNonQueryListaComandos(lstCmd);
                    transaction.Complete();

                }
                catch
                {
                    // Any failure in the save rolls back the truncate along with the inserts, so
                    // the earlier table contents stay, and the exception is rethrown to the
                    // caller.
                    Transaction.Current.Rollback();
                    throw;
                }
            }
        }
    }
}
