/*
 * Stores and reads controlled-drug invoice records (the SNGPC..Notas table), their movement rows
 * and stock by store, product and lot, sending SQL through DataBaseHelper and DbHelper. Gravar
 * saves a note header and ProdutosNotaSngpc lists its entry movements. Deleting a movement runs
 * VerificaPeriodo against the last closed control period, then VoltarEstoque to undo the stock
 * effect, then the row delete. AlteraEstoqueSngpc adds a movement's quantity to stock. The listing
 * methods merge saved notes with invoices from the other databases, and the remaining classes are
 * plain data holders for prescriptions and their products.
 */
using EvveTia.Classes.Config;
using DalviZa.Db;
using EvveTia.Classes.Error;
using EvveTia.Classes.Notas;
using EvveTia.Classes.Geral;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.Globalization;
using System.Linq;
using System.Web;

namespace EvveTia.Classes.Sngpc
{
    /// <summary>
    /// An instance holds one invoice header. The static methods take the store code as an argument,
    /// except the two listing methods, which read Geral.Geral.NumeroLoja.
    /// </summary>
    public class NotaSngpc
    {
        public int Id { get; set; }
        public Int64 Numero { get; set; }
        public int CodForn { get; set; }
        public String Chave { get; set; } = String.Empty;
        public String NomeForn { get; set; } = String.Empty;
        public String CNPJForn { get; set; } = String.Empty;
        /// <summary>
        /// Defaults to the local time at construction, so a note that is never filled from the
        /// database carries "now".
        /// </summary>
        public DateTime Data { get; set; } = System.DateTime.Now;
        public int TipoOper { get; set; }
        public String Fornecedor 
        {
            // Read-only display text built on each access. Example: CodForn 42, NomeForn "ABC",
            // CNPJForn "123" gives "000042 ABC (123)". Codes of six or more digits are not padded
            // or cut.
            get { return this.CodForn.ToString().PadLeft(6, '0') + " " + this.NomeForn + " (" + this.CNPJForn + ")"; }
        }

        /// <summary>
        /// Doubles each single quote so the value can sit inside a quoted SQL literal, e.g.
        /// "D'Oeste" becomes "D''Oeste". A null input returns null, which String.Format then writes
        /// as empty text.
        /// </summary>
        private static String EscapaSql(String valor)
        {
            return valor?.Replace("'", "''");
        }

        /// <summary>
        /// Clears the helper's parameters and sets the four stock keys. CodProduto must parse as an
        /// Int64 and Quantidade as a decimal in invariant culture, or Parse throws. "1.5" and "2e1"
        /// pass, but "1,5" throws FormatException. A null lot is sent as an empty string, so it
        /// matches stored empty lots.
        /// </summary>
        private static void ParametrosEstoque(DataBaseHelper dbH, Int32 codLoja, InfoMovimentacoes movimentacao)
        {
            dbH.LimparParametros();
            dbH.AddParametros("Loja_Est", codLoja);
            dbH.AddParametros("CodProd_Est", Int64.Parse(movimentacao.CodProduto, CultureInfo.InvariantCulture));
            dbH.AddParametros("Lote_Est", movimentacao.Lote ?? String.Empty);
            dbH.AddParametros("Quantidade_Est", Decimal.Parse(movimentacao.Quantidade, NumberStyles.Float, CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Adds the movement's quantity to the stock row for store, product and lot, or creates
        /// that row with the quantity when none exists. A negative quantity lowers stock. The
        /// existence check and the write are two separate statements.
        /// </summary>
        protected static void AlteraEstoqueSngpc(Int32 codLoja, InfoMovimentacoes movimentacao)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            ParametrosEstoque(dbH, codLoja, movimentacao);
            // The existence count filters by store, product and lot, so a lot held by another
            // store still gets its own row inserted here.
            Int32 Quant = dbH.ExecuteScalar("select count(Lote_Est) from SNGPC..Prod_Estoque where Loja_Est = @Loja_Est and CodProd_Est = @CodProd_Est and Lote_Est = @Lote_Est;").ToInt32();
            // The parameters are set again before the write so it does not depend on what the
            // parameter list holds after ExecuteScalar.
            ParametrosEstoque(dbH, codLoja, movimentacao);
            if (Quant>0)
            {
                dbH.ExecuteNonQuery("update sngpc..Prod_Estoque set Quantidade_Est = (Quantidade_Est + @Quantidade_Est) where Loja_Est = @Loja_Est and CodProd_Est = @CodProd_Est and Lote_Est = @Lote_Est");
            }
            else
            {
                dbH.ExecuteNonQuery("insert into sngpc..Prod_Estoque (Loja_Est, CodProd_Est, Lote_Est, Quantidade_Est) values (@Loja_Est, @CodProd_Est, @Lote_Est, @Quantidade_Est)");
            }
        }

        /// <summary>
        /// Counts this note's entry movements (Tipo_Mov = 1) dated after the latest end date among
        /// the store's closed control periods (Status_Ctr &gt; 0). Returns true when that count is
        /// above zero, and also when the scalar is null or not an integer. When the store has no
        /// closed period, MAX yields NULL, the comparison is never true, the count is 0 and the
        /// result is false. A note without movements also returns false.
        /// </summary>
        private static bool PodeExcluirNota(Int32 Loja,NotaSngpc Pr)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            // Example: Id 7 and Loja 3 produce "Id_Not = 7 ANd Loja_Not= 3" and "Loja_Ctr = 3".
            // Loja fills both {1} and {2}.
            object retorno = dbH.ExecuteScalar(String.Format("select COUNT(*) from SNGPC..Notas inner join sngpc..Movimentacoes on Loja_Mov = Loja_Not and Id_Not = NumDocumento_Mov where Tipo_Mov =1 and Id_Not = {0} ANd Loja_Not= {1} AND Data_Mov >(select MAX(dataFim_ctr) from sngpc..controle where Loja_Ctr = {2} AND Status_Ctr >0)",Pr.Id,Loja,Loja));
            if (retorno == null) return true;
            Int32 valor;
            if (Int32.TryParse(retorno.ToString(),out valor))
            {
                return valor > 0;
            }
            return true;
        }

        /// <summary>
        /// Deletes only the header row in SNGPC..Notas, and only when PodeExcluirNota allows it.
        /// Mensgem is set on both paths: empty on success, the refusal text otherwise.
        /// </summary>
        public static bool ExcluirNotasSngpc(Int32 Loja,NotaSngpc Pr,out String Mensgem)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            if (PodeExcluirNota(Loja,Pr))
            {
                dbH.ExecuteNonQuery(String.Format("DELETE FROM sngpc..Notas where Loja_Not = {0} AND Id_Not = {1}",Loja,Pr.Id));
                Mensgem = "";
                return true;
            }
            else
            {
                Mensgem = "Não pode ser excluida, pois ela ja foi enviada ao SNGPC ou não foi encontrada.";
                return false;
            }
        }

        /// <summary>
        /// Deletes the header row with no period check. Gravar uses it to replace an existing note.
        /// </summary>
        public static void Excluir(Int32 Loja,NotaSngpc Pr)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            dbH.ExecuteNonQuery(String.Format("DELETE FROM sngpc..Notas where Loja_Not = {0} AND Id_Not = {1}",Loja,Pr.Id));
        }

        /// <summary>
        /// Saves a note by replacing it. An Id above zero deletes the stored row and inserts again
        /// with the same Id. Otherwise the new Id is the highest Id_Not over all stores plus one:
        /// 41 gives 42, and an empty table gives Coalesce(NULL,0)+1 = 1. The new Id is written back
        /// into Pr and returned.
        /// </summary>
        public static Int32 Gravar(Int32 Loja,NotaSngpc Pr)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            if (Pr.Id > 0)
                Excluir(Loja,Pr);
            else
                Pr.Id = dbH.ExecuteScalar("SELECT  Coalesce(Max(Id_Not),0)+1 from SNGPC..Notas").ToInt32();
            // The date is written day-first, matching SET DATEFORMAT DMY, and the time of day is
            // dropped. Example: 5 March 2024 14:30 is sent as '05/03/2024'. Chave passes through
            // EscapaSql; the numeric values are written as-is.
            dbH.ExecuteNonQuery(String.Format("SET DATEFORMAT DMY;INSERT INTO SNGPC..Notas(Loja_Not,Id_Not,Numero_Not,Fornecedor_Not,Data_Not,TipoOper_Not,Chave_Not) Values({0},'{1}', {2},{3},'{4:dd/MM/yyyy}',{5},'{6}')",Loja,Pr.Id,Pr.Numero,Pr.CodForn,Pr.Data,Pr.TipoOper,EscapaSql(Pr.Chave)));
            return Pr.Id;
        }

        /// <summary>
        /// idMovimentacao must parse as an Int64, or Parse throws before any query runs. Returns
        /// the store's entry movements (Tipo_Mov = 1) whose NumDocumento_Mov equals that number,
        /// joined to the note, the supplier and the product description. The inner join on PRODUTO
        /// drops movements whose product is not found there, and DISTINCT collapses identical
        /// joined rows.
        /// </summary>
        public static List<InfoMovimentacoes> ProdutosNotaSngpc(int codLoja, string idMovimentacao)
        {
            Int64 numDocumento = Int64.Parse(idMovimentacao, CultureInfo.InvariantCulture);
            var tbDados = new DbHelper().GetDataTable(DbHelper.CriarComando($@"SET DATEFORMAT DMY;
									SELECT DISTINCT
										mov.[Loja_Mov],
                                        mov.AConfirm_mov,
										mov.[Tipo_Mov],
										cast(mov.[Data_Mov] AS DATE) Data_Mov,
										mov.[NumDocumento_Mov],
										mov.[CodProd_Mov],
										mov.[Lote_Mov],
										mov.[Quantidade_Mov],
										mov.[Status_Mov],
										mov.[AConfirm_Mov],
										mov.[ID_Mov],
										mov.[Obs_Mov],
										mov.[UsoProlo_Mov],
										pe.CodPessoa,
										pe.Nome,
										n.Chave_Not,
										n.Numero_Not,
										PROD.DESCRICAOPRODUTO
									FROM
										SNGPC..Notas n
										LEFT JOIN DETNEW..Pessoa pe ON pe.CodPessoa = n.Fornecedor_Not
										LEFT JOIN SNGPC..Movimentacoes mov ON mov.Loja_Mov = n.Loja_Not
										INNER JOIN DETNEW..PRODUTO PROD ON PROD.CODPRODUTO = mov.[CodProd_Mov]
										AND Id_Not = mov.NumDocumento_Mov 
									WHERE
										Loja_not = {codLoja} 
										AND mov.[NumDocumento_Mov] = {numDocumento}
										AND Tipo_Mov = 1"));
            // Each row becomes an InfoMovimentacoes. DataMov uses the current culture's short
            // date. The lot is upper-cased. NumDocumento becomes display text with the note number
            // and key, not a number. Quantidade is written in invariant culture so
            // ParametrosEstoque and VoltarEstoque can parse it back with the same culture.
            return tbDados.Rows.Cast<DataRow>().Select(r => new InfoMovimentacoes()
            {
                Aconfirmar = r["AConfirm_mov"].ToInt32(),
                CodProduto = r["CodProd_Mov"].ToString(),
                DataMov = string.Format("{0:d}", r["Data_Mov"]),
                Lote = r["Lote_Mov"].ToString().ToUpper(),
                NomeProduto = string.Format("{0} - {1}", r["CodProd_Mov"], r["DESCRICAOPRODUTO"]),
                NumDocumento = string.Format("N° NOTA.:{0} CHAVE.:{1}", r["Numero_Not"], r["Chave_Not"]),
                Pessoa = string.Format("{0} - {1}", r["CodPessoa"], r["Nome"]),
                Quantidade = Convert.ToString(r["Quantidade_Mov"], CultureInfo.InvariantCulture),
                TipoMov = (TipoMov)r["Tipo_Mov"].ToInt32(),
                Id = r["ID_Mov"].ToInt32()
            }).ToList();
        }

        /// <summary>
        /// Decides whether a movement can still change. Aconfirmar == 1 returns true with no query.
        /// Otherwise the movement date must be strictly after the latest closed period end, or
        /// after the server's current time when the store has no closed period. Example: period end
        /// 31/01; a movement on 01/02 gives true and one on 31/01 gives false.
        /// </summary>
        public static bool VerificaPeriodo(int Loja, InfoMovimentacoes Mov)
        {
            if (Mov.Aconfirmar == 1) return true;
            using (var dTReader = new DbHelper().GetDataReader(DbHelper.CriarComando("SET DATEFORMAT DMY;select coalesce(MAX(dataFim_ctr),getdate()) from SNGPC..controle where Loja_Ctr ="+Loja.ToString()+ " AND Status_Ctr >0")))
            while (dTReader.Read())
            {
                // Returns on the first row, so the loop runs at most once. An aggregate without
                // GROUP BY returns one row.
                return Mov.DataMov.ToDateTime()> dTReader.GetDateTime(0);
            }
            return false;
        }

        /// <summary>
        /// The period check comes first. For a confirmed movement (Aconfirmar == 0), the stock
        /// effect is undone before the row is deleted, and VoltarEstoque reads its values from Mov,
        /// not from the deleted row. A movement passed as Aconfirmar == 1 is deleted without
        /// touching stock.
        /// </summary>
        public static bool ExcluirProdutoMovimentacao(Int32 Loja,InfoMovimentacoes Mov,out String Mensgem)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            if (VerificaPeriodo(Loja,Mov))
            {
                if (Mov.Aconfirmar == 0)
                {
                    VoltarEstoque(Loja,Mov);
                }
                dbH.ExecuteNonQuery("DELETE FROM SNGPC..Movimentacoes where Loja_Mov ="+Loja.ToString() + " AND Id_Mov ="+Mov.Id.ToString());
                Mensgem = "";
                return true;
            }
            Mensgem = "Movimentação não pode ser excluida, pois ela ja foi enviada ao SNGPC";
            return false;
        }

        /// <summary>
        /// Applies the opposite of the movement to stock. An entry is subtracted; exits, outgoing
        /// invoices and inventory are added back. Example: an Entrada of 10 units runs
        /// "Quantidade_est - 10". Only the operator character is formatted into the SQL; the values
        /// are parameters.
        /// </summary>
        public static void VoltarEstoque(Int32 Loja, InfoMovimentacoes Mov)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            Char Simbolo = ' ';
            switch (Mov.TipoMov)
            {
                case TipoMov.Entrada:
                    Simbolo = '-';
                    break;
                case TipoMov.Saida:
                    Simbolo = '+';
                    break;
                case TipoMov.NotaSaida:
                    Simbolo = '+';
                    break;
                case TipoMov.Inventario:
                    Simbolo = '+';
                    break;
                default:
                    break;
            }
            dbH.AddParametros("Quantidade_Est", Decimal.Parse(Mov.Quantidade, NumberStyles.Float, CultureInfo.InvariantCulture));
            dbH.AddParametros("Loja_Est", Loja);
            // Here the product code goes as a string parameter, while ParametrosEstoque sends it
            // as an Int64.
            dbH.AddParametros("CodProd_Est", Mov.CodProduto ?? String.Empty);
            dbH.AddParametros("Lote_Est", Mov.Lote ?? String.Empty);
            // This is an UPDATE only. If no stock row matches store, product and lot, no row
            // changes and none is created.
            dbH.ExecuteNonQuery(String.Format("UPDATE SNGPC..Prod_Estoque set Quantidade_est =(Quantidade_est {0} @Quantidade_Est) Where Loja_Est=@Loja_Est And CodProd_Est=@CodProd_Est AND Lote_Est=@Lote_Est",Simbolo));
        }

        /// <summary>
        /// Returns an empty NotaSngpc (Id 0) when no note matches store and key. The inner join to
        /// Pessoa also hides notes whose supplier is missing there. If several rows match, each
        /// overwrites the fields, so the last row read wins. Data comes back as dd/mm/yy text
        /// (convert style 3) before ToDateTime.
        /// </summary>
        public static NotaSngpc Buscar(Int32 Loja,String chave)
        {
            NotaSngpc Pr = new NotaSngpc();
            using (var dTReader = new DbHelper().GetDataReader(DbHelper.CriarComando(String.Format("SET DATEFORMAT DMY;select Id_Not,Numero_Not,Chave_Not, convert(varchar,Data_Not,3) as Data,Pessoa.CodPessoa,Pessoa.nome,Pessoa.Cpf, TipoOper_Not from SNGPC..notas  inner join DETNEW..Pessoa on Pessoa.CodPessoa = Fornecedor_Not  where Loja_Not = {0} AND Chave_Not = '{1}'",Loja,EscapaSql(chave)))))
            while (dTReader.Read())
            {
                Pr.Id = dTReader["Id_Not"].ToInt32();
                Pr.Numero = dTReader["Numero_Not"].ToInt64();
                Pr.CodForn = dTReader["CodPessoa"].ToInt32();
                Pr.NomeForn = dTReader["nome"].ToString();
                Pr.CNPJForn = dTReader["Cpf"].ToString();
                Pr.Data = dTReader["Data"].ToDateTime();
                Pr.TipoOper = dTReader["TipoOper_Not"].ToInt32();
                Pr.Chave = dTReader["Chave_Not"].ToString();
            }
            return Pr;
        }

        /// <summary>
        /// Lists the current store's saved notes plus finalized (Status 'F') entry invoices that
        /// contain controlled products (MedControlado = 'S') and have no row in SNGPC..Notas
        /// (Id_Not IS NULL). Unsaved invoices come back with Id 0 and TipoOper 1. The outer
        /// DISTINCT removes rows repeated by UNION ALL and by the joins on lots.
        /// </summary>
        public static List<NotaSngpc> GetNotasSnpc()
        {
            List<NotaSngpc> list = new List<NotaSngpc>();
            using (var dTReader = new DbHelper().GetDataReader(DbHelper.CriarComando(String.Format(@"SET DATEFORMAT DMY;SELECT distinct * FROM (
	                                                                            select Id_Not,
		                                                                               Numero_Not,
		                                                                               Chave_Not, 
		                                                                               convert(varchar,Data_Not,3) as Data,
		                                                                               Pessoa.CodPessoa,
		                                                                               Pessoa.nome,
		                                                                               Pessoa.Cpf, 
		                                                                               TipoOper_Not 
	                                                                            from SNGPC..notas  
	                                                                            inner join DETNEW..Pessoa  on Pessoa.CodPessoa = Fornecedor_Not  WHERE Loja_Not = {0}
	                                                                            UNION ALL
	                                                                            SELECT DISTINCT 0,
		                                                                               NfEntradaCab.NumNF,
		                                                                               NfEntradaCab.ChaveNFE,
		                                                                               CAST(DataHoraAceiteNF AS DATE),
		                                                                               Pessoa.CodPessoa,
		                                                                               Pessoa.nome,
		                                                                               Pessoa.Cpf, 
		                                                                               1 
	                                                                            FROM DETNEW..NfEntradaCab
	                                                                            INNER JOIN soldarenNEW..NfEntradaProdLotes ON NfEntradaProdLotes.ChaveNfe = NfEntradaCab.ChaveNFE
	                                                                            AND NfEntradaProdLotes.NumNF = NfEntradaCab.NumNF
	                                                                            AND NfEntradaProdLotes.NumLanc = NfEntradaCab.NumLanc
	                                                                            AND NfEntradaProdLotes.CodEmpresa = NfEntradaCab.CodEmpresa
	                                                                            INNER JOIN DETNEW..Produto ON Produto.CodProduto = NfEntradaProdLotes.CodProduto AND Produto.MedControlado = 'S'
	                                                                            INNER JOIN DETNEW..Pessoa ON Pessoa.CodPessoa = NfEntradaCab.CodPessoa
	                                                                            LEFT JOIN SNGPC..Notas ON Notas.Numero_Not = Numero_Not AND Chave_Not = NfEntradaCab.ChaveNFE OR Chave_Not = NfEntradaCab.ChaveNFE
	                                                                            WHERE NfEntradaCab.CodEmpresa = {1}
	                                                                            AND NfEntradaCab.Status = 'F'
	                                                                            AND Id_Not IS NULL
                                                                            ) AS Res
                                                                            ORDER BY Data desc", Geral.Geral.NumeroLoja, Geral.Geral.NumeroLoja))))
            while (dTReader.Read())
            {
                list.Add(new NotaSngpc { Id = dTReader["Id_Not"].ToInt32(), Numero = dTReader["Numero_Not"].ToInt64(), CodForn = dTReader["CodPessoa"].ToInt32(), NomeForn = dTReader["nome"].ToString(), CNPJForn = dTReader["Cpf"].ToString(), Data = dTReader["Data"].ToDateTime(), TipoOper = dTReader["TipoOper_Not"].ToInt32(), Chave = dTReader["Chave_Not"].ToString() });
            }
            // OrderByDescending is a stable sort, so saved notes come first, newest Id first. All
            // Id 0 invoices follow in the order the query returned them.
            return list.OrderByDescending(o => o.Id).ToList();
        }

        /// <summary>
        /// Lists the current store's outgoing invoices that contain controlled products and have
        /// CodNatOper 1 or 11, each with TipoOper fixed at 3. None of these is read from
        /// SNGPC..Notas.
        /// </summary>
        public static List<NotaSngpc> GetNotasSaidaSnpc()
        {
            List<NotaSngpc> list = new List<NotaSngpc>();
            using (var dTReader = new DbHelper().GetDataReader(DbHelper.CriarComando($@"SELECT  Distinct
	                                                                               Nspl.NumNF,
	                                                                               Nspl.ChaveNfe,
		                                                                           Nsc.DataEmissao,
		                                                                           Nsc.CodPessoa,
		                                                                           (SELECT TOP(1) Nome FROM DETNEW..Pessoa WHERE PESSOA.CodPessoa = Nsc.CodPessoa) as Pessoa,
		                                                                           (SELECT TOP(1) Cpf FROM DETNEW..Pessoa WHERE PESSOA.CodPessoa = Nsc.CodPessoa) as CPF,
		                                                                           3 AS TipoOper
                                                                            FROM DETNEW..NfSaidaCab Nsc
                                                                            INNER JOIN DETNEW..NfSaidaProdLotes Nspl on Nsc.CodEmpresa = Nspl.CodEmpresa
                                                                            inner join detnew..Produto on produto.CodProduto = Nspl.CodProduto
                                                                            AND Nsc.NumLanc = Nspl.NumLanc
                                                                            AND Nsc.NumNF = Nspl.NumNF
                                                                            AND Nsc.ChaveNFE = Nspl.ChaveNfe
                                                                            WHERE Nsc.CodEmpresa = {Classes.Geral.Geral.NumeroLoja}
                                                                            AND MedControlado = 'S'
                                                                            AND CodNatOper IN (1,11)
                                                                            ORDER BY DataEmissao DESC
                                                                            ")))
            while (dTReader.Read())
            {
                // Id is never set here, so every item keeps 0. The stable OrderByDescending below
                // then keeps the query's DataEmissao DESC order. A supplier missing from Pessoa
                // reads as DBNull, and ToString turns that into an empty name and CPF.
                list.Add(new NotaSngpc { Numero = dTReader["NumNF"].ToInt64(), CodForn = dTReader["CodPessoa"].ToInt32(), NomeForn = dTReader["Pessoa"].ToString(), CNPJForn = dTReader["CPF"].ToString(), Data = dTReader["DataEmissao"].ToDateTime(), TipoOper = dTReader["TipoOper"].ToInt32(), Chave = dTReader["ChaveNfe"].ToString() });
            }
            // With every Id at 0, this sort leaves the list in the order it was read.
            return list.OrderByDescending(o => o.Id).ToList();
        }

        /// <summary>
        /// Builds an unsaved note from an invoice's lots and appends each lot to the caller's list.
        /// Each lot becomes an Entrada movement with Id 0, Aconfirmar 0, NumDocumento "0", an
        /// upper-cased lot and an invariant-culture quantity. The list is appended to even when it
        /// already holds items.
        /// </summary>
        public static NotaSngpc GetNotaSngpcNova(string chaveNfe,Int32 loja, ref List<InfoMovimentacoes> lotes)
        {
            var lotesNf = NfEntradaProdLotes.GetLotesProdutoNF(chaveNfe,loja);
            lotes.AddRange(lotesNf.Select(lote => new InfoMovimentacoes()
            {
                Id = 0,
                Lote = lote.NumLote.ToUpper(),
                CodProduto = lote.CodProduto.ToString(),
                Aconfirmar = 0,
                DataMov = lote.DataLanc.ToString(System.Globalization.CultureInfo.InvariantCulture),
                NumDocumento = "0",
                Quantidade = lote.QuantLote.ToString(System.Globalization.CultureInfo.InvariantCulture),
                TipoMov = TipoMov.Entrada,
                NomeProduto = $"{lote.CodProduto} - {lote.DescricaoProduto}"
            }));
            // With no lots, the list is left as it was and a default note is returned: Id 0, empty
            // strings, Data set to now.
            if (lotesNf.Count <= 0) return new NotaSngpc();

            // The supplier code and invoice number come from the first lot. Supplier name and CNPJ
            // stay empty. Id 0 makes a later Gravar call assign a new Id.
            return new NotaSngpc()
            {
                CodForn = lotesNf[0].CodPessoa.ToInt32(),
                Numero = lotesNf[0].NumNF.ToInt64(),
                CNPJForn = string.Empty,
                Chave = chaveNfe,
                Data = DateTime.Now,
                TipoOper = 1,
                Id = 0,
                NomeForn = string.Empty
            };
        }

        /// <summary>
        /// Counts notes with this key in this store, using parameters. Returns true when at least
        /// one exists, and false when the count is 0 or not an integer.
        /// </summary>
        public  static bool VerificaSeNotaJaExiste(string chaveNfe, int codLoja)
        {
            DataBaseHelper dbH = new DataBaseHelper();
            dbH.LimparParametros();
            dbH.AddParametros("Chave_Not", chaveNfe);
            dbH.AddParametros("Loja_Not", codLoja);
            var teste = dbH.ExecuteScalar("select count(Chave_Not) from sngpc..Notas where Chave_Not = @Chave_Not and Loja_Not = @Loja_Not");
            Int32 valor;
            if (Int32.TryParse(teste.ToString(),out valor))
            {
                return valor > 0;
            }
            return false;
        }
    }

    /// <summary>
    /// Plain data holder with no behavior in this code.
    /// </summary>
    public class RetornoReceita
    {
        public Int64 CodProduto { get; set; }
        public Int32 Quantidade { get; set; }
        public Int32 QuantidadeDispensada { get; set; }
        public Boolean Ok { get; set; }
        public int TipoReceita { get; set; }
    }

    /// <summary>
    /// Stock of one product lot in one store. NumRegistroMs starts as an empty string, while Lote
    /// and Produto start as null.
    /// </summary>
    public class ProdutoLoteSngpcDesk
    {
        public Int32 Loja { get; set; }
        public String NumRegistroMs { get; set; } = string.Empty;
        public Int32 CodProduto { get; set; }
        public String Lote { get; set; }
        public Int32 QtdeEstoque { get; set; }
        public ProdutoSngpcDesk Produto { get; set; }
    }

    /// <summary>
    /// The constructor gives PLote an empty list, so callers can add lots at once. The other
    /// reference properties, including Receita, start as null.
    /// </summary>
    public class ProdutoSngpcDesk
    {
        public ProdutoSngpcDesk()
        {
            this.PLote = new List<ProdutoLoteSngpcDesk>();
        }
        public Int32 IdReceita { get; set; }
        public Int32 CodProduto { get; set; }
        public string NomeProduto { get; set; }
        public string LoteProduto { get; set; }
        public Int32 QtdeProduto { get; set; }
        public TipoUnidade TipoUnidade { get; set; }
        public TipoClasseTerapeutica TipoClasseTerapeutica { get; set; }
        public TipoReceita TipoReceita { get; set; }
        public String Lista { get; set; }
        public String CodDcb { get; set; }
        public String RegMs { get; set; }
        public String Fabricante { get; set; }
        public Receita Receita { get; set; }
        public List<ProdutoLoteSngpcDesk> PLote { get; set; }
        public ProdutoLoteSngpcDesk ProdutoLoteSngpcDesk { get; set; }
    }

    /// <summary>
    /// Prescription header with its products. Produtos starts as an empty list; Pr and the string
    /// fields start as null.
    /// </summary>
    public class Receita
    {
        public Receita()
        {
            this.Produtos = new List<ProdutoSngpcDesk>();
        }
        public Int32 IdReceita { get; set; }
        public String NumeroReceita { get; set; }
        public TipoReceita TipoReceita { get; set; }
        public DateTime DataReceita { get; set; }
        public DateTime DataMov { get; set; }
        public String Prescritor { get; set; }
        public String NomeComprador { get; set; }
        public String NomePasciente { get; set; }
        public Int32 IdVendedor { get; set; }
        public String NomeVendedor { get; set; }
        public TipoSexo TipoSexo { get; set; }
        public bool ReceitaEnviada { get; set; }
        public String IdPrevenda { get; set; }
        public List<ProdutoSngpcDesk> Produtos { get; set; }
        public bool Confirmada { get; set; }
        public ProdutoSngpcDesk Pr { get; set; } 
    }
}
