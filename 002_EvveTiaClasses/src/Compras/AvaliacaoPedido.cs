/*
 * Moves order evaluation data between the order items in DETNEW..PedidoItens and the evaluation
 * rows in Historico..AvaliacaoPedido. EnviarItensAvaliacaoPedidoFilial seeds evaluation rows from
 * items with a positive Sugestao. GetAvaliacaoPedido loads those rows with product, price and
 * store data, and InserirRetornoPedido writes edited rows back with OK set to 1.
 * RetornaVerificacaoAvaliacaoPedido lists the orders and stores with OK 1, and
 * SetarRetornoAvaliacaoPedido copies the evaluated quantities back into Sugestao. Each method
 * builds its SQL by string interpolation and runs it on a new DataBaseHelper after clearing its
 * parameters.
 */
using System.Data;
using DalviZa;
using DalviZa.Db;
using DalviZa.Geral;

namespace EvveTia.Classes.Compras
{
    public class AvaliacaoPedido
    {
        /// <summary>
        /// NumPedido, CodProduto and CodEmpresa form the composite key, the same three columns
        /// InserirRetornoPedido matches on.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int NumPedido { get; set; }
        
        [Coluna(CHAVE_PRIMARIA = true)]
        public long CodProduto { get; set; }
        
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public decimal Pcusto { get; set; }
        /// <summary>
        /// Qtde and QtdeOriginal both start as the item's Sugestao; InserirRetornoPedido rewrites
        /// Qtde but leaves QtdeOriginal.
        /// </summary>
        public int Qtde { get; set; }
        /// <summary>
        /// Seeded as 1; when it is 0, SetarRetornoAvaliacaoPedido sets the item's Sugestao to 0.
        /// </summary>
        public bool ProdutoAvaliado { get; set; }
        /// <summary>
        /// Seeded as 0 and set to 1 by InserirRetornoPedido; RetornaVerificacaoAvaliacaoPedido
        /// lists only rows with OK 1.
        /// </summary>
        public bool OK { get; set; }
        public int QtdeOriginal { get; set; }

        /// <summary>
        /// Returns the order number when at least one evaluation row exists for that order and
        /// store, else 0. TOP 1 is needed because an order has one row per product. For order 120
        /// at store 4 with rows the result is 120, and a null or empty scalar gives 0.
        /// </summary>
        public static int VerificaAvaliacaoPedido(int pedido, int loja)
        {
            var dValue = new DataBaseHelper();
            dValue.LimparParametros();
            var dRetorno = dValue.ExecuteScalar($@"SELECT
	                                            TOP 1 NUMPEDIDO
                                            FROM
	                                            HISTORICO..AVALIACAOPEDIDO
                                            WHERE
	                                            NUMPEDIDO      = {pedido}
	                                            AND CODEMPRESA = {loja}");

            return string.IsNullOrEmpty(dRetorno?.ToString()) == false ? Config.Extension.ToInt32(dRetorno) : 0;
        }

        /// <summary>
        /// A codLoja of 0 or less updates the order's items in every store. Through the inner join,
        /// only items with a matching evaluation row change: an evaluated row with Qtde 12 sets
        /// Sugestao to 12, and an unevaluated one sets it to 0.
        /// </summary>
        public static void SetarRetornoAvaliacaoPedido(int numPedido, int codLoja = 0)
        {
            var dLojaQry = codLoja <= 0 ? " " : $" and p.CodEmpresa = {codLoja}";

            var dValue = new DataBaseHelper();
            dValue.LimparParametros();
            dValue.ExecuteNonQuery($@"update
	                                    detnew..PedidoItens
                                    set Sugestao =
	                                    case
		                                    when a.ProdutoAvaliado = 0
			                                    then 0
			                                    else a.qtde
	                                    end
                                    from
	                                    DETNEW..PedidoItens as p
	                                    inner join
		                                    Historico..AvaliacaoPedido a
		                                    on
			                                    a.numpedido      = p.NumPedido
			                                    and a.CodEmpresa = p.CodEmpresa
			                                    and a.CodProduto = p.CodProduto
                                    where
	                                    p.NumPedido = {numPedido} {dLojaQry}");
        }

        /// <summary>
        /// With retorno false, only rows of the current store in Geral.Geral.NumeroLoja are
        /// returned; with true, rows of all stores. The left joins keep evaluation rows whose
        /// product, price or company record is missing, with those columns null.
        /// </summary>
        public static DataTable GetAvaliacaoPedido(int pedido, bool retorno = false)
        {
            string filtroLoja = retorno == false ? $" AND AP.CODEMPRESA = {Geral.Geral.NumeroLoja}" : "";

            var dValue = new DataBaseHelper();
            dValue.LimparParametros();
            return dValue.GetDataTable($@"SELECT
	                                        AP.NUMPEDIDO
                                          , AP.CODPRODUTO
                                          , AP.PCUSTO
                                          , (CAST(EMP.CODEMPRESA AS varchar) + ', ' + EMP.NOMEFANT) AS NOMEFANT
                                          , AP.PRODUTOAVALIADO
                                          , AP.CODEMPRESA
                                          , AP.QTDE
                                          , P.DESCRICAOPRODUTO
                                          , PP.PRECOVENDA
                                          , PP.PRECOMAXIMO
                                        FROM
	                                        HISTORICO..AVALIACAOPEDIDO AP
	                                        LEFT JOIN
		                                        DETNEW..PRODUTO P
		                                        ON
			                                        P.CODPRODUTO = AP.CODPRODUTO
	                                        LEFT JOIN
		                                        DETNEW..PRODPRECO PP
		                                        ON
			                                        PP.CODPRODUTO     = P.CODPRODUTO
			                                        AND PP.CODEMPRESA = AP.CODEMPRESA
	                                        LEFT JOIN
		                                        DETNEW..EMPRESANF EMP
		                                        ON
			                                        EMP.CODEMPRESA = AP.CODEMPRESA
                                        WHERE
	                                        NUMPEDIDO = {pedido} {filtroLoja}");
        }

        /// <summary>
        /// Expects columns NumPedido, CodProduto, CodEmpresa, Qtde, Pcusto and ProdutoAvaliado. It
        /// builds one UPDATE per row into a single script and runs it in one ATUALIZAR call. An
        /// empty table returns before any database work.
        /// </summary>
        public static void InserirRetornoPedido(DataTable dataTable)
        {
            if (dataTable.Rows.Count <= 0) return;

            var stringUpd = new System.Text.StringBuilder();

            foreach (DataRow row in dataTable.Rows)
            {
                // Key columns are set to their own values, so only Qtde, Pcusto, ProdutoAvaliado
                // and OK change. Pcusto's comma becomes a dot, so a text of 12,50 is written as
                // 12.50. ProdutoAvaliado gives 1 only when its text is exactly True, and 0 for
                // anything else, DBNull included.
                string updTable = $@"UPDATE
	                                [Historico]..[AvaliacaoPedido]
                                SET [NumPedido]       = {row["NumPedido"]}
                                  , [CodProduto]      = {row["CodProduto"]}
                                  , [CodEmpresa]      = {row["CodEmpresa"]}
                                  , [Qtde]            = {row["Qtde"]}
                                  , [Pcusto]          = {row["Pcusto"].ToString().Replace(",", ".")}
                                  , [ProdutoAvaliado] = {(row["ProdutoAvaliado"].ToString().Equals("True") ? 1 : 0)}
                                  , [OK]              = 1
                                WHERE
	                                [NumPedido]      = {row["NumPedido"]}
	                                AND [CodProduto] = {row["CodProduto"]}
	                                AND [CodEmpresa] = {row["CodEmpresa"]}
                                ;";

                stringUpd.AppendLine(updTable);
            }

            if (stringUpd.Length <= 0) return;

            var dValue = new DataBaseHelper();
            dValue.LimparParametros();

            dValue.ExecuteNonQuery(stringUpd, eTipoReplicacao.ATUALIZAR);
        }

        /// <summary>
        /// The database itself builds one INSERT text per item with Sugestao above 0 and returns it
        /// in the res column. Qtde and QtdeOriginal take Sugestao, Pcusto takes Plista,
        /// ProdutoAvaliado is 1 and OK is 0.
        /// </summary>
        public static void EnviarItensAvaliacaoPedidoFilial(int numPedido, int codLoja = -1)
        {
            string qryItensPedido = $@"select
	                                'insert into Historico..AvaliacaoPedido (NumPedido,CodProduto,CodEmpresa,qtde,Pcusto,produtoavaliado,ok,QtdeOriginal) VALUES ('+ CAST(NumPedido AS varchar (100))+','+CAST( CodProduto AS varchar (100))+','+ CAST( CodEmpresa AS varchar (100))+','+ CAST( Sugestao AS varchar (100))+','+CAST( Plista AS VARCHAR(100))+','+CAST(1 AS varchar (1))+','+CAST(0 AS varchar (1))+','+ CAST( Sugestao AS varchar (100))+')' as res
                                from
	                                DETNEW..PedidoItens
                                where
	                                NumPedido    = {numPedido}
	                                and Sugestao >0";

            // The default of -1 keeps every store; any value from 0 up adds a store filter, so 0
            // filters on store 0.
            if (codLoja > -1) qryItensPedido += $" AND CODEMPRESA = {codLoja}";

            var dValue = new DataBaseHelper();
            dValue.LimparParametros();
            DataTable dt = dValue.GetDataTable(qryItensPedido);

            if (dt.Rows.Count <= 0) return;

            foreach (DataRow dr in dt.Rows)
            {
                // Each INSERT runs on its own call with the INSERIR replication type, passing
                // codLoja (-1 when no store was given) as the third argument.
                dValue.ExecuteNonQuery(dr["res"].ToString(), eTipoReplicacao.INSERIR, new[] { codLoja });
            }
        }

        /// <summary>
        /// Lists each distinct order and store pair with OK 1, showing the store as code, comma and
        /// name. A codLoja of 0 or less covers all stores.
        /// </summary>
        public static DataTable RetornaVerificacaoAvaliacaoPedido(int numPedido, int codLoja = 0)
        {
            var dValue = new DataBaseHelper();
            dValue.LimparParametros();

            var qryLoja = (codLoja <= 0) ? " " : $" and ap.CodEmpresa = {codLoja}";

            return dValue.GetDataTable($@"select distinct 
                                                NumPedido, (cast(ap.CodEmpresa as varchar(255))+ ', '+ emp.NomeFant) as LOJA
                                            from
	                                            HISTORICO..AvaliacaoPedido ap
	                                            left join
		                                            DETNEW..EmpresaNf emp
		                                            on
			                                            emp.CodEmpresa = ap.CodEmpresa
                                            where
	                                            ok            = 1
	                                            and NumPedido = {numPedido} {qryLoja}");
        }
    }
}
