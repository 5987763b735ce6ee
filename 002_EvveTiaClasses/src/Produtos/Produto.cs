/*
 * Reads, counts, deletes and builds update commands for product rows held across the SoldarenNEW,
 * DETNEW and SAGSYSTEM databases, and maps them onto Produto objects. Single-product lookups share
 * the column list from StrQueryProduto and pass a parameterised command to Gerenciador.Find.
 * Listings either read a data reader by column position or hand a command to
 * DbHelper.GetListaObjetos. RetornaBuscaProduto chains three lookups: primary key, then the
 * product's own barcode, then the separate barcode table. GetListProdutoSimp keeps a five-minute
 * cache in static fields shared by every caller, and the Update methods only build a batched
 * command that the caller must run.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using MaximusModel;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;

namespace EvveTia.Classes.Produtos {

    [DataBase(NOME = "DETNEW..")]
    public class Produto {

        #region Propriedades

        /// <summary>
        /// Primary key of the product; Buscar(long) treats 0 as "no product" and returns null
        /// without querying.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }

        public int CodFabricante { get; set; }

        public string DescricaoProduto { get; set; }

        public string CodNCM { get; set; }

        public string CodBarra { get; set; }

        public string PisCofins { get; set; }

        public long CodPrincipioAtivo { get; set; }

        public int CodTipoProduto { get; set; }

        public string MedAntibiotico { get; set; }

        public string MedControlado { get; set; }

        public string EmbCompraTipo { get; set; }

        public int EmbCompraQtd { get; set; }

        public string EmbVendaTipo { get; set; }

        public int EmbVendaQtd { get; set; }

        public int CodLinha { get; set; }

        /// <summary>
        /// Marked NAO_ATUALIZA_NULO, unlike the other columns; the handling of that flag lives in
        /// the attribute's consumer, not here.
        /// </summary>
        [Coluna(NAO_ATUALIZA_NULO = true)]
        public string NumRegistroMS { get; set; }

        public string Status { get; set; }

        public DateTime DataCadastro { get; set; }

        public int CodGrupo { get; set; }

        public string MedFP { get; set; }

        public string MedPBM { get; set; }

        /// <summary>
        /// Filled only by queries that join ProdFabricante: GetListProduto and GetListProdutoSimp
        /// take NomeFantasia, while GetProdutoSimplificado takes RazaoSocial or "NÃO DISPONIVEL".
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeFabricante { get; set; }

        /// <summary>
        /// Static, so it holds one load time for the whole process; GetListProdutoSimp sets it
        /// after each database load. Until the first load it is DateTime.MinValue, so the
        /// five-minute check fails and the first call always queries.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public static DateTime UltAtualizacao { get; set; }

        public string Texto { get; set; }

        public int ConsiderarIpi { get; set; }

        public int ConsiderarFrete { get; set; }

        public int CodGrupoPreco { get; set; }

        /// <summary>
        /// Not a table column; GetListProduto and GetListProdutoSimp fill it with the highest
        /// ProdPreco.PrecoVenda, and GetListProdDestaq fills it with the promotion price when that
        /// price is above zero.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float PrecoVenda { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public float PrecoMaximo { get; set; }

        public string ListNegPos { get; set; }
        public string CodCEST { get; set; }
        public int Fracionado { get; set; }
        public int GeraEtiqueta { get; set; }
        public long CodMolecula { get; set; }
        /// <summary>
        /// Starts at 0 and is overwritten only by the queries built on StrQueryProduto, which
        /// select PagaComissao.
        /// </summary>
        public int PagaComissao { get; set; } = 0;

        /// <summary>
        /// The list returned by the last database load of GetListProdutoSimp. Cache hits return
        /// this same instance, so a caller that changes it changes what later callers receive.
        /// </summary>
        public static List<Produto> lstGeral = new List<Produto>();
        /// <summary>
        /// Cache key for lstGeral, built as Origem;SoControlado;FiltraDesativado, for example
        /// "2;True;False". It stays null until the first load, so no cache hit can happen before
        /// that.
        /// </summary>
        private static string filtroGeral;

        /// <summary>
        /// Row shape for BuscarProdutoGrupo: one product code paired with its group description.
        /// </summary>
        public class ProdutoGrupo {

            public int CodProduto { get; set; }
            public string DescricaoGrupo { get; set; }
        }
        #endregion

        #region Buscar

        #region BuscarListagem

        /// <summary>
        /// Returns every product with no filter. It reads the 24 selected columns by position, so
        /// the order of reader[0] to reader[23] must match the column order of the SELECT below.
        /// </summary>
        public static List<Produto> Buscar() {

            List<Produto> lista = new List<Produto>();

            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodProduto, Produto.CodFabricante, DescricaoProduto,");
            sql.Append("CodNCM, CodBarra, PisCofins, CodPrincipioAtivo, ");
            sql.Append("CodTipoProduto, MedAntibiotico, ");
            sql.Append("MedControlado, EmbCompraTipo,");
            sql.Append("EmbCompraQtd, EmbVendaTipo, EmbVendaQtd, ");
            sql.Append("CodLinha, NumRegistroMS, Status, ");
            sql.Append("DataCadastro, CodGrupo, MedFP, MedPBM,ListNegPos,CodGrupoPreco,GeraEtiqueta ");
            // No Where clause, so inactive products are included as well.
            sql.Append("From SoldarenNEW..Produto ");

            // The using block disposes the reader after the last row has been read.
            using (var reader = DAL.GetDataReader(CommandSql.Select(sql.ToString()))) {

            while (reader.Read()) {
                // Convert.ToString turns a NULL text column into an empty string. Convert.ToInt32,
                // Convert.ToInt64 and Convert.ToDateTime throw on DBNull, so those columns are
                // expected to be non-null.
                lista.Add(new Produto() {
                    CodProduto = Convert.ToInt64(reader[0]),
                    CodFabricante = Convert.ToInt32(reader[1]),
                    DescricaoProduto = Convert.ToString(reader[2]),
                    CodNCM = Convert.ToString(reader[3]),
                    CodBarra = Convert.ToString(reader[4]),
                    PisCofins = Convert.ToString(reader[5]),
                    CodPrincipioAtivo = Convert.ToInt64(reader[6]),
                    CodTipoProduto = Convert.ToInt32(reader[7]),
                    MedAntibiotico = Convert.ToString(reader[8]),
                    MedControlado = Convert.ToString(reader[9]),
                    EmbCompraTipo = Convert.ToString(reader[10]),
                    EmbCompraQtd = Convert.ToInt32(reader[11]),
                    EmbVendaTipo = Convert.ToString(reader[12]),
                    EmbVendaQtd = Convert.ToInt32(reader[13]),
                    CodLinha = Convert.ToInt32(reader[14]),
                    NumRegistroMS = Convert.ToString(reader[15]),
                    Status = Convert.ToString(reader[16]),
                    DataCadastro = Convert.ToDateTime(reader[17]),
                    CodGrupo = Convert.ToInt32(reader[18]),
                    MedFP = Convert.ToString(reader[19]),
                    MedPBM = Convert.ToString(reader[20]),
                    ListNegPos = Convert.ToString(reader[21]),
                    CodGrupoPreco = Convert.ToInt32("0" + reader[22]?.ToString()),
                    GeraEtiqueta = Convert.ToInt32("0" + reader[23]?.ToString()),
                });
            }
            }
            return lista;
        }
        #endregion

        #region BuscarPorPK
        /// <summary>
        /// Looks up one product by its code through the shared column list. With apenasAtivos set,
        /// a product whose Status is not 'A' is treated as missing.
        /// </summary>
        public static Produto Buscar(long codProduto,bool apenasAtivos = false) {

            // Code 0 short-circuits to null. RetornaBuscaProduto relies on this when its text is
            // converted to 0.
            if (codProduto == 0)
                return null;
            StringBuilder sql = new StringBuilder();

            sql.Append(StrQueryProduto());
            // The left join to CadMoleculasProd keeps products that have no molecule row;
            // StrQueryProduto then reports CodMolecula as 0 for them.
            sql.Append("From SoldarenNEW..Produto p left join SAGSYSTEM..CadMoleculasProd cp on p.codProduto = cp.codproduto ");
            sql.Append("Where p.CodProduto = @codProduto  "+ (apenasAtivos ? " and p.Status = 'A' " : ""));

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@CodProduto", codProduto));

            var p = Gerenciador.Find<Produto>(command);

            return p;
        }
        #endregion

        /// <summary>
        /// Finds a product through the separate ProdCodBarra table, which can map several barcodes
        /// to one product. An empty string returns null without querying.
        /// </summary>
        private static Produto BuscarCodBarra(string CodBarra) {
            if (CodBarra.Length <= 0)
                return null;
            StringBuilder sql = new StringBuilder();

            sql.Append(StrQueryProduto());
            // Inner join, so only barcodes registered in ProdCodBarra match. The Where clause
            // qualifies ProdCodbarra.CodBarra because both tables have a CodBarra column.
            sql.Append("From SoldarenNEW..Produto p INNER JOIN DETNEW..ProdCodBarra on p.CodProduto = ProdCodbarra.CodProduto left join SAGSYSTEM..CadMoleculasProd cp on p.codProduto = cp.codproduto ");
            sql.Append("Where ProdCodbarra.CodBarra =  @CodBarra ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@CodBarra", CodBarra));

            var p = Gerenciador.Find<Produto>(command);

            return p;
        }
        /// <summary>
        /// Finds a product by the barcode stored on the Produto row itself. An empty string returns
        /// null without querying.
        /// </summary>
        private static Produto BuscarCodBarraNoProduto(string CodBarra) {
            if (CodBarra.Length <= 0)
                return null;
            StringBuilder sql = new StringBuilder();

            sql.Append(StrQueryProduto());
            sql.Append("From SoldarenNEW..Produto p left join SAGSYSTEM..CadMoleculasProd cp on p.codProduto = cp.codproduto ");
            // CodBarra is unqualified here; with only Produto and CadMoleculasProd joined, it
            // resolves to the product's own barcode column.
            sql.Append("Where CodBarra =  @CodBarra ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@CodBarra", CodBarra));

            var p = Gerenciador.Find<Produto>(command);

            return p;
        }
        #region BuscarListagemJanela

        /// <summary>
        /// Lists each product code with its group description. The inner join leaves out products
        /// whose CodGrupo has no ProdGrupo row.
        /// </summary>
        public static List<ProdutoGrupo> BuscarProdutoGrupo() {

            StringBuilder sql = new StringBuilder();
            sql.Append(" select ");
            sql.Append(" produto.CodProduto,");
            // A NULL description comes back as an empty string, cast to varchar(100).
            sql.Append(" cast(coalesce(ProdGrupo.Descricao,'') as varchar(100)) as DescricaoGrupo");
            sql.Append(" from detnew..produto");
            sql.Append(" inner join detnew..ProdGrupo on ProdGrupo.CodGrupo = produto.CodGrupo");

            return Gerenciador.ListT<ProdutoGrupo>(sql, null, null);
        }
        #endregion
        #endregion

        #region Existe
        /// <summary>
        /// Counts products that reference the given manufacturer. A null scalar result becomes 0.
        /// </summary>
        public static int CountFabricante(int codFabricante) {

            StringBuilder sql = new StringBuilder();
            sql.Append("Select Count(*) From Produto ");
            sql.Append("Where CodFabricante = @CodFabricante ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@CodFabricante", codFabricante));

            int ret = Convert.ToInt32(DAL.ExecuteScalar(command) ?? 0);
            return ret;
        }
        /// <summary>
        /// Counts products that reference the given group, in the same way as CountFabricante.
        /// </summary>
        public static int CountGrupo(int codGrupo) {

            StringBuilder sql = new StringBuilder();
            sql.Append("Select Count(*) From Produto ");
            sql.Append("Where CodGrupo = @codGrupo ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@codGrupo", codGrupo));

            int ret = Convert.ToInt32(DAL.ExecuteScalar(command) ?? 0);
            return ret;
        }
        /// <summary>
        /// Counts products that reference the given line, in the same way as CountFabricante.
        /// </summary>
        public static int CountLinha(int codLinha) {

            StringBuilder sql = new StringBuilder();
            sql.Append("Select Count(*) From Produto ");
            sql.Append("Where CodLinha = @codLinha ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@codLinha", codLinha));

            int ret = Convert.ToInt32(DAL.ExecuteScalar(command) ?? 0);
            return ret;
        }

        #endregion

        #region Delete
        /// <summary>
        /// Deletes the product row by code and returns nothing. A code that matches no row simply
        /// deletes nothing.
        /// </summary>
        public static void Delete(long codProduto) {

            StringBuilder sql = new StringBuilder();
            sql.Append("Delete From Produto ");
            sql.Append("where CodProduto = @1 ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@1", codProduto));

            DAL.ExecuteNonQuery(command);
        }

        #endregion

        #region Existe

        /// <summary>
        /// Returns true when at least one SoldarenNEW product row has this code.
        /// </summary>
        public static bool Exists(long codProduto) {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Count(*) ");
            sql.Append("From SoldarenNEW..Produto ");
            sql.Append("Where CodProduto = @1 ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("@1", codProduto));

            int ret = Convert.ToInt32(DAL.ExecuteScalar(command) ?? 0);
            return ret > 0;
        }

        /// <summary>
        /// Resolves a number that may be either a product code or a barcode, and returns only
        /// CodProduto, CodBarra and DescricaoProduto. For example, 7891234 first matches CodProduto
        /// = 7891234 or the product's own CodBarra = "7891234".
        /// </summary>
        public static Produto GetFindProduto(long codProduto) {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodProduto,CodBarra,DescricaoProduto ");
            sql.Append("From SoldarenNEW..Produto ");
            sql.Append("Where CodProduto = @CodProduto ");
            sql.Append("Or CodBarra = @CodBarra ");


            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("CodProduto", codProduto));
            // The same number, as text, serves as the barcode candidate.
            command.Parameters.Add(DAL.ObjectParameter("CodBarra", codProduto.ToString()));
            var p = Gerenciador.Find<Produto>(command);
            if (p != null) {
                return p;
            }

            // Second attempt: the barcode table. Isnull(Max(...),0) yields 0 when no row matches,
            // and the highest product code when several do.
            sql = new StringBuilder();
            sql.Append("Select Isnull(Max(CodProduto),0)  ");
            sql.Append("From SoldarenNEW..ProdCodBarra ");
            sql.Append("Where CodBarra = @CodBarra ");

            command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();
            command.Parameters.Add(DAL.ObjectParameter("CodBarra", codProduto.ToString()));
            var encontrou = Convert.ToInt64(DAL.ExecuteScalar(command) ?? 0);

            // A match in the barcode table reloads the product by that code, using the same three
            // columns as the first query.
            if (encontrou != 0) {
                sql = new StringBuilder();
                sql.Append("Select CodProduto,CodBarra,DescricaoProduto ");
                sql.Append("From SoldarenNEW..Produto ");
                sql.Append("Where CodProduto = @CodProduto ");

                command = DAL.ObjectCommand();
                command.CommandText = sql.ToString();
                command.Parameters.Add(DAL.ObjectParameter("CodProduto", encontrou));

                return Gerenciador.Find<Produto>(command);
            }

            return null;
        }

        #endregion

        #region Métodos Adicionais

        /// <summary>
        /// Builds one list of barcode-to-product entries from three sources, keeping only barcodes
        /// longer than 5 characters. The third column lands in EmbCompraQtd: the product's own
        /// purchase quantity, a fixed 1 for ProdCorrelCodBarra rows, and for ProdCodbarra rows the
        /// purchase quantity of the linked product.
        /// </summary>
        public static List<Produto> GetListCodBarra() {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select CodProduto,CodBarra,EmbCompraQtd ");
            sql.Append("From SoldarenNEW..Produto ");
            sql.Append("Where Len(CodBarra) > 5 ");
            sql.Append("Union All ");
            sql.Append("Select CodProduto,CodBarra,1 ");
            sql.Append("From SoldarenNEW..ProdCorrelCodBarra ");
            sql.Append("Where Len(CodBarra) > 5 ");
            sql.Append("Union All ");
            sql.Append("Select CodProduto,CodBarra,(select top 1 EmbCompraQtd from detnew..produto where produto.codproduto = prodcodbarra.codproduto) ");
            sql.Append("From SoldarenNEW..ProdCodbarra ");
            sql.Append("Where Len(CodBarra) > 5 ");

            var command = DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);

            return new DbHelper().GetListaObjetos<Produto>(command);
        }


        #endregion

        #region ProdPreco

        /// <summary>
        /// Lists products of the given groups with their price at one company, ordered by
        /// description. PrecoVenda holds PrecoPromocao when that value is above zero and PrecoVenda
        /// otherwise.
        /// </summary>
        public static List<Produto> GetListProdDestaq(int CodEmpresa, string CodGrupos) {
            StringBuilder sql = new StringBuilder();

            sql.Append("Select Produto.CodProduto, DescricaoProduto,");
            sql.Append("ProdPreco.PrecoMaximo,CASE WHEN ProdPreco.PrecoPromocao >0 THEN ProdPreco.PrecoPromocao ELSE ProdPreco.PrecoVenda  END as PrecoVenda ");
            sql.Append("From SoldarenNEW..Produto ");
            sql.Append("INNER JOIN SoldarenNEW..ProdPreco ");
            sql.Append("ON PRODPRECO.CODPRODUTO = PRODUTO.CODPRODUTO ");
            sql.Append("AND PRODPRECO.CODEMPRESA = " + CodEmpresa.ToString());
            // CodGrupos is comma-separated text; empty pieces are dropped. For example, "3, 7,"
            // yields "3" and " 7", which become @CodGrupo0 = 3 and @CodGrupo1 = 7 after Trim.
            var grupos = CodGrupos.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            var nomesParametros = new List<string>();
            for (int i = 0; i < grupos.Length; i++)
                nomesParametros.Add("@CodGrupo" + i);
            sql.Append("WHERE Produto.CodGrupo IN(" + string.Join(",", nomesParametros) + ") ORDER BY DescricaoProduto");

            var command = DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);
            // Parameters are created in the same order as the names placed in the IN list. A piece
            // that is not a whole number makes Convert.ToInt32 throw before the query runs.
            for (int i = 0; i < grupos.Length; i++) {
                var parametro = command.CreateParameter();
                parametro.ParameterName = nomesParametros[i];
                parametro.Value = Convert.ToInt32(grupos[i].Trim());
                command.Parameters.Add(parametro);
            }

            return new DbHelper().GetListaObjetos<Produto>(command);
        }

        #endregion

        #region Get List
        /// <summary>
        /// Returns the full product list with the manufacturer's trade name and the highest sale
        /// price found across ProdPreco rows. By default, rows with Status 'C' are excluded.
        /// </summary>
        public static List<Produto> GetListProduto(bool FiltraDesativado = true) {

            try {
                StringBuilder sql = new StringBuilder();
                sql.Append("Select Produto.CodProduto, Produto.CodFabricante, DescricaoProduto,");
                sql.Append("CodNCM, CodBarra, PisCofins, CodPrincipioAtivo, ");
                sql.Append("CodTipoProduto, MedAntibiotico, ");
                sql.Append("MedControlado, EmbCompraTipo,");
                sql.Append("EmbCompraQtd, EmbVendaTipo, EmbVendaQtd, ");
                sql.Append("CodLinha, NumRegistroMS, Status, ");
                sql.Append("DataCadastro, produto.CodGrupo, MedFP, MedPBM, ");
                sql.Append("ProdFabricante.NomeFantasia as NomeFabricante,Texto,ConsiderarIpi,ConsiderarFrete,CodGrupoPreco,ProdPreco.PrecoVenda ");
                sql.Append("From SoldarenNEW..Produto ");
                sql.Append("LEFT JOIN SoldarenNew..ProdFabricante ");
                sql.Append("On ProdFabricante.Codfabricante = Produto.CodFabricante ");
                // Grouping ProdPreco by product before the join keeps one row per product even
                // when it has prices at several companies.
                sql.Append(
                    "LEFT JOIN (SELECT CodProduto,MAX(PrecoVenda) as PrecoVenda FROM SoldarenNew..ProdPRECO GROUP BY CODPRODUTO ) as ProdPreco On ProdPreco.CodProduto = Produto.CodProduto " +
                    (FiltraDesativado ? " Where Produto.Status <>'C' " : ""));

                var command = DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);
                return new DbHelper().GetListaObjetos<Produto>(command);
            } finally {
                // Runs whether the query succeeds or throws.
                GC.Collect();
            }
        }

        public static List<Produto> GetListProdutoSimp(int Origem, bool SoControlado, bool FiltraDesativado = true) {

            try {

                // When Origem is above zero, the list from the last load is returned while it is
                // under 5 minutes old and was loaded with the same Origem, SoControlado and
                // FiltraDesativado. The cache is shared across all callers through static fields.
                if (Origem > 0)
                    if ((DateTime.Now - UltAtualizacao).TotalMinutes < 5 && filtroGeral == Origem + ";" + SoControlado + ";" + FiltraDesativado)
                        return lstGeral;


                // Everything below runs on a cache miss, and also every time Origem is zero or
                // negative.
                List<Produto> lista = new List<Produto>();
                StringBuilder sql = new StringBuilder();
                sql.Append("Select Produto.CodProduto, Produto.CodFabricante, DescricaoProduto,");
                sql.Append(" CodBarra, Status, ");
                sql.Append("ProdFabricante.NomeFantasia as NomeFabricante ");
                // Origem 1 skips the price join and reports every PrecoVenda as 0; any other
                // Origem takes the highest price, with 0 for products that have none.
                sql.Append(Origem != 1 ? " ,COALESCE(ProdPreco.PrecoVenda,0) as PrecoVenda " : ",0 as PrecoVenda");
                sql.Append(" From SoldarenNEW..Produto ");
                sql.Append(" LEFT JOIN SoldarenNew..ProdFabricante ");
                sql.Append(" On ProdFabricante.Codfabricante = Produto.CodFabricante ");
                if (Origem != 1)
                    sql.Append(
                        "LEFT JOIN (SELECT CodProduto,MAX(PrecoVenda) as PrecoVenda FROM SoldarenNew..ProdPRECO GROUP BY CODPRODUTO ) as ProdPreco On ProdPreco.CodProduto = Produto.CodProduto ");
                sql.Append(FiltraDesativado ? " Where Produto.Status <>'C' " : "");
                // Chooses AND or WHERE according to whether the Status filter already opened a
                // Where clause. For example, FiltraDesativado false with SoControlado true gives "
                // WHERE Produto.MedControlado ='S'".
                sql.Append(SoControlado ? " " + (FiltraDesativado ? "AND" : "WHERE") + " Produto.MedControlado ='S'" : "");


                using (var reader = DAL.GetDataReader(CommandSql.Select(sql.ToString()))) {
                while (reader.Read()) {
                    // Reads columns by position in the order of the SELECT: code, manufacturer,
                    // description, barcode, status, manufacturer name, price.
                    lista.Add(new Produto() {
                        CodProduto = Convert.ToInt64(reader.GetValue(0)),
                        CodFabricante = Convert.ToInt32(reader.GetValue(1)),
                        DescricaoProduto = Convert.ToString(reader.GetValue(2)),
                        CodBarra = Convert.ToString(reader.GetValue(3)),
                        Status = Convert.ToString(reader.GetValue(4)),
                        NomeFabricante = Convert.ToString(reader.GetValue(5)),
                        PrecoVenda = Convert.ToSingle(reader.GetValue(6))
                    });

                }
                }
                // The timestamp, key and list are written after a successful read, so a query that
                // fails leaves the previous cache in place.
                UltAtualizacao = DateTime.Now;
                filtroGeral = Origem + ";" + SoControlado + ";" + FiltraDesativado;
                lstGeral = lista;
                return lstGeral;
            }
            finally {
                // Runs on every return path, including cache hits.
                GC.Collect();

            }
        }


        /// <summary>
        /// Reads the Fracionado column as a boolean. The code is placed directly into the SQL text,
        /// since it is a long.
        /// </summary>
        public static bool GetProdFracionado(long codProduto) {
            var command = new DataBaseHelper();
            return Convert.ToBoolean(command.ExecuteScalar($"select Fracionado from DETNEW..Produto where codproduto = {codProduto}", false, System.Data.CommandType.Text));
        }

        /// <summary>
        /// Loads a light product with code, description, barcode and manufacturer company name.
        /// When no row matches, it returns an empty Produto, not null.
        /// </summary>
        public static Produto GetProdutoSimplificado(long codProduto) {
            var command = new DataBaseHelper();
            command.LimparParametros();
            command.AddParametros("@CodProduto", codProduto);
            using (var reader = command.GetDataReader(@"SELECT
                                          P.CodProduto
                                        , P.DescricaoProduto
                                        , P.CodBarra
                                        , PF.RazaoSocial AS NomeFabricante
                                        FROM
                                          DETNEW..PRODUTO P
                                          LEFT JOIN
                                            DETNEW..ProdFabricante PF
                                            ON
                                              PF.CodFabricante = P.CodFabricante
                                        WHERE
                                          P.CodProduto = @CodProduto", false, System.Data.CommandType.Text)) {
            var produto = new Produto();
            // If more than one row were returned, the last one read would win.
            while (reader.Read()) {
                produto.CodBarra = reader[nameof(CodBarra)].ToString();
                produto.CodProduto = reader[nameof(CodProduto)].ToInt64();
                produto.DescricaoProduto = reader[nameof(DescricaoProduto)].ToString();
                // Column 3 is the joined RazaoSocial; a missing manufacturer gives the text "NÃO
                // DISPONIVEL".
                produto.NomeFabricante = reader.GetValue(3) != DBNull.Value ? reader[nameof(NomeFabricante)].ToString() : "NÃO DISPONIVEL";
            }

            return produto;
            }
        }
        #endregion

        #region RetornaUltimoCodigo
        /// <summary>
        /// Returns the highest product code below 999999. A result of 0 (no rows, or NULL read as
        /// "0") or of exactly 999998 falls back to Gerenciador.MaxValue on CodProduto.
        /// </summary>
        public static int MaxCodigo() {

            StringBuilder sql = new StringBuilder();
            sql.Append("Select MAX(CodProduto) ");
            sql.Append("From SoldarenNEW..Produto ");
            sql.Append("Where CodProduto < 999999 ");

            var command = DAL.ObjectCommand();
            command.CommandText = sql.ToString();

            // Prefixing "0" turns a NULL result into 0 and leaves a number unchanged, for example
            // "1520" becomes "01520", which is 1520.
            int cont = Convert.ToInt32("0" + DAL.ExecuteScalar(command)?.ToString());
            if (cont == 0 || cont == 999998)
                return Convert.ToInt32(Gerenciador.MaxValue<Produto>(new Produto(), "CodProduto"));
            else
                return cont;
        }
        #endregion

        #region BuscaRetornoUnico
        /// <summary>
        /// Resolves free text typed as a code or barcode. It tries the primary key (honouring
        /// apenasAtivos), then the product's own barcode, then ProdCodBarra, and returns the first
        /// non-null result. The two barcode lookups ignore apenasAtivos.
        /// </summary>
        public static Produto RetornaBuscaProduto(string codigo, bool apenasAtivos = false) {
            var produto = Buscar(codigo.ToInt64(), apenasAtivos);

            if (produto != null)
                return produto;

            produto = BuscarCodBarraNoProduto(codigo);

            if (produto != null)
                return produto;

            produto = BuscarCodBarra(codigo);

            return produto;
        }
        #endregion
        #region querys
        /// <summary>
        /// Shared SELECT column list for the lookups that use Gerenciador.Find. Callers must alias
        /// Produto as p and CadMoleculasProd as cp, and append their own From clause; the trailing
        /// space separates it.
        /// </summary>
        private static string StrQueryProduto() {
            return @"Select 
                    p.CodProduto, 
                    p.CodFabricante, 
                    DescricaoProduto, 
                    CodNCM, 
                    p.CodBarra, 
                    PisCofins, 
                    CodPrincipioAtivo, 
                    CodTipoProduto, 
                    MedAntibiotico,
                    MedControlado, 
                    EmbCompraTipo, 
                    EmbCompraQtd, 
                    EmbVendaTipo, 
                    EmbVendaQtd, 
                    CodLinha, 
                    NumRegistroMS, 
                    Status, 
                    DataCadastro, 
                    CodGrupo, 
                    MedFP, 
                    MedPBM,
                    Texto,
                    ConsiderarFrete,
                    ConsiderarIpi,
                    ListNegPos,
                    CodGrupoPreco,
                    CodCEST,
                    Fracionado,
                    GeraEtiqueta,
                    coalesce(cp.CodMolecula,0) as CodMolecula,
                    PagaComissao ";
        }


        /// <summary>
        /// Builds, without running, one batch of UPDATE statements that set a single column to a
        /// different value per product code. The name is matched to a public Produto property
        /// regardless of case, so " status " becomes Status. An unknown or blank name throws
        /// ArgumentException.
        /// </summary>
        public static System.Data.IDbCommand UpdateCampo(List<KeyValuePair<long, object>> lstCodProduto, string nomeCampo) {
            System.Text.StringBuilder sql = new System.Text.StringBuilder();
            var propriedade = string.IsNullOrWhiteSpace(nomeCampo)
                ? null
                : typeof(Produto).GetProperty(nomeCampo.Trim(), BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (propriedade == null)
                throw new ArgumentException("Campo inválido para Produto: " + nomeCampo, nameof(nomeCampo));
            nomeCampo = propriedade.Name;
            foreach (var keyValue in lstCodProduto) {
                // Strings and DateTime values are wrapped in quotes with inner quotes doubled, for
                // example O'Neil becomes 'O''Neil'. Other values use their ToString text unquoted.
                var valueString = (keyValue.Value is string || keyValue.Value is DateTime) ? "'" + keyValue.Value?.ToString()?.Replace("'", "''") + "'" : keyValue.Value.ToString();
                sql.Append("Update SoldarenNew..Produto Set ");
                sql.Append(nomeCampo + " = " + valueString + " ");
                // Each statement ends with a semicolon, so the whole list runs as one command. An
                // empty list produces an empty command text.
                sql.Append("Where CodProduto = " + keyValue.Key.ToString() + "; ");
            }

            return DalviZa.Db.DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);
        }

        /// <summary>
        /// Builds one batch that sets CodCEST per product. Null or empty values and values of 4
        /// characters or fewer are skipped, so "12345" is written and "1234" is not.
        /// </summary>
        public static System.Data.IDbCommand UpdateCodCEST(List<KeyValuePair<long, string>> lstCodProduto) {
            StringBuilder sql = new StringBuilder();

            foreach (var keyValue in lstCodProduto.Where(keyValue => !string.IsNullOrEmpty(keyValue.Value)).
                Where(keyValue => keyValue.Value.Length > 4)) {
                sql.Append("Update SoldarenNew..Produto Set ");
                sql.Append("CodCEST = '" + keyValue.Value.Replace("'", "''") + "' ");
                sql.Append("Where CodProduto = " + keyValue.Key.ToString() + "; ");
            }

            var command = DalviZa.Db.DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);

            return command;
        }
        /// <summary>
        /// Same filtering and batching as UpdateCodCEST, applied to CodNcm; the returned command is
        /// not executed here.
        /// </summary>
        public static System.Data.IDbCommand UpdateCodNcm(List<KeyValuePair<long, string>> lstCodProduto) {
            StringBuilder sql = new StringBuilder();

            foreach (var keyValue in lstCodProduto.Where(keyValue => !string.IsNullOrEmpty(keyValue.Value)).
                Where(keyValue => keyValue.Value.Length > 4)) {
                sql.Append("Update SoldarenNew..Produto Set ");
                sql.Append("CodNcm = '" + keyValue.Value.Replace("'", "''") + "' ");
                sql.Append("Where CodProduto = " + keyValue.Key.ToString() + "; ");
            }

            var command = DalviZa.Db.DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);

            return command;
        }

        #endregion
    }


}
