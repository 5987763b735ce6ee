/*
 * Holds one company's settings for one product line and moves them to and from the
 * ProdLinhaSoldaren table. The settings are a delivery lead time, three review periods, three
 * service levels, a buyer and a purchase limit, and each row is keyed by company code and line
 * code. GetLinhaDetalhes reads rows joined to EmpresaNf to get the company name. The insert, edit
 * and delete methods each build one batch of SQL text and send it in a single ExecuteNonQuery.
 * CriarDetalhesInexistentes compares all companies against GetLinhaDetalhes and inserts default
 * rows only where one is missing. PrimeiraCargaProdLinhaSoldaren copies every ProdLinha row's
 * settings to every company.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using EvveTia.Classes.Geral;
using DalviZa.Db;

namespace EvveTia.Classes.Produtos
{
    /// <summary>
    /// The key is CodEmpresa plus CodLinha; Empresa and ProdLinha are marked not mapped, so they
    /// carry related objects rather than columns.
    /// </summary>
    public class ProdLinhaSoldaren
    {
        #region Propriedades

        /// <summary>
        /// Backing field for LimiteCompra, so a new object starts with a limit of 0.
        /// </summary>
        private decimal limiteCompra;

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public EmpresaNf Empresa { get; set; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodLinha { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public ProdLinha ProdLinha { get; set; }
        
        /// <summary>
        /// These initial values are what CriarDetalhesInexistentes inserts, because it sets only
        /// the two key properties on new rows.
        /// </summary>
        [Display(Name = "Pr. Entrega")]
        public int PrazoEntrega { get; set; } = 3;

        [Display(Name = "Revisão A")]
        public int RevisaoA { get; set; } = 7;

        [Display(Name = "Revisão B")]
        public int RevisaoB { get; set; } = 14;

        [Display(Name = "Revisão C")]
        public int RevisaoC { get; set; } = 28;

        [Display(Name = "N. Serviço A")]
        public decimal NivelServicoA { get; set; } = 100;

        [Display(Name = "N. Serviço B")]
        public decimal NivelServicoB { get; set; } = 100;

        [Display(Name = "N. Serviço C")]
        public decimal NivelServicoC { get; set; } = 100;

        [Display(Name = "Comprador")]
        public string Comprador { get; set; } = string.Empty;

        [Display(Name = "Lt. Compra")]
        public decimal LimiteCompra
        {
            get { return limiteCompra; }
            set { limiteCompra = value; }
        }

        #endregion

        #region Métodos
        /// <summary>
        /// Obtenho as Linhas de Detalhes da Linha a ser pesquisada. <para></para>
        /// Caso não informado nenhum código de linha ele retornara todas as linhas*.<para></para>
        /// </summary>
        /// <returns>List[ProdLinhaSoldaren]</returns>
        public static List<ProdLinhaSoldaren> GetLinhaDetalhes(int codLinha = 0)
        {
            var where = string.Empty;

            // Any codLinha of zero or below leaves the filter empty and returns every line for
            // every company; codLinha 5 appends "WHERE CodLinha = 5".
            if (codLinha > 0) where += $"WHERE CodLinha = {codLinha}";
            // The inner join drops any row whose CodEmpresa has no EmpresaNf match, and
            // pld.CodEmpresa is qualified because both tables have that column.
            var dataReader = DAL.GetDataReader(CommandSql.Select(CommandText: $"SELECT pld.[CodEmpresa],[CodLinha],[PrazoEntrega],[RevisaoA],[RevisaoB],[RevisaoC],[NivelServicoA],[NivelServicoB],[NivelServicoC],[Comprador],[LimiteCompra],emp.RazaoSocial " +
                                                                                " FROM DETNEW..[ProdLinhaSoldaren] pld " +
                                                                                " INNER JOIN DETNEW..EmpresaNf emp on pld.CodEmpresa = emp.CodEmpresa " + where + ";"));
            var listProdLinha = new List<ProdLinhaSoldaren>();

            while (dataReader.Read())
            {
                // Empresa is filled with only its code and RazaoSocial, and ProdLinha is left
                // unset.
                listProdLinha.Add(new ProdLinhaSoldaren
                {
                    CodEmpresa = dataReader["CodEmpresa"].ToInt32(),
                    CodLinha = dataReader["CodLinha"].ToInt32(),
                    Comprador = dataReader["Comprador"].ToString(),
                    LimiteCompra = dataReader["LimiteCompra"].ToDecimal(),
                    NivelServicoA = dataReader["NivelServicoA"].ToDecimal(),
                    NivelServicoB = dataReader["NivelServicoB"].ToDecimal(),
                    NivelServicoC = dataReader["NivelServicoC"].ToDecimal(),
                    PrazoEntrega = dataReader["PrazoEntrega"].ToInt32(),
                    RevisaoA = dataReader["RevisaoA"].ToInt32(),
                    RevisaoB = dataReader["RevisaoB"].ToInt32(),
                    RevisaoC = dataReader["RevisaoC"].ToInt32(),
                    Empresa = new EmpresaNf
                    {
                        CodEmpresa = dataReader["CodEmpresa"].ToInt32(),
                        RazaoSocial = dataReader["RazaoSocial"].ToString()
                    }
                });
            }

            return listProdLinha;
        }
        /// <summary>
        /// Insiro as Linhas de Detalhes da Linha;<para></para>
        /// O Atributo "CodLinha" tem que ser obrigatoriamente informado.<para></para>
        /// </summary>
        public static void InserirLinhaDetalhe(List<ProdLinhaSoldaren> linhaDetalhe)
        {
            // Each row becomes one INSERT statement on its own line; there is no early return
            // here, so an empty list sends empty command text.
            var commandText = new StringBuilder();

            foreach (var linha in linhaDetalhe)
            {
                // Decimals go through FormatarPrecoSQL, and Comprador has each single quote
                // doubled so O'Neil is written as 'O''Neil'; a null Comprador yields ''.
                commandText.AppendLine($"INSERT INTO [DETNEW]..[ProdLinhaSoldaren]([CodEmpresa],[CodLinha],[PrazoEntrega],[RevisaoA],[RevisaoB],[RevisaoC],[NivelServicoA],[NivelServicoB],[NivelServicoC],[Comprador],[LimiteCompra]) " +
                    $"VALUES ({linha.CodEmpresa},{linha.CodLinha},{linha.PrazoEntrega},{linha.RevisaoA},{linha.RevisaoB},{linha.RevisaoC},{linha.NivelServicoA.FormatarPrecoSQL()},{linha.NivelServicoB.FormatarPrecoSQL()},{linha.NivelServicoC.FormatarPrecoSQL()},'{linha.Comprador?.Replace("'", "''")}',{linha.LimiteCompra.FormatarPrecoSQL()});");
            }

            // The whole batch runs as one command, even though it is wrapped by CommandSql.Select.
            DAL.ExecuteNonQuery(CommandSql.Select(CommandText: commandText.ToString()));
        }

        /// <summary>
        /// Altero as Linhas de Detalhes da Linha;<para></para>
        /// Essa sessão depende do Atributo "CodLinha" e "CodEmpresa" da para identificar o objeto "ProdLinhaSoldaren" a ser alterado.<para></para>
        /// </summary>
        public static void EditarLinhaDetalhe(List<ProdLinhaSoldaren> linhaDetalhe)
        {
            // An empty list returns before any database call.
            if (!(linhaDetalhe.Count > 0)) return;

            var commandText = new StringBuilder();

            foreach (var linha in linhaDetalhe)
            {
                // Only the non-key columns are set; the pair CodEmpresa and CodLinha picks the
                // row, and a pair with no row changes nothing.
                commandText.AppendLine($"UPDATE [DETNEW]..[ProdLinhaSoldaren] SET [PrazoEntrega] = {linha.PrazoEntrega},[RevisaoA] = {linha.RevisaoA},[RevisaoB] = {linha.RevisaoB},[RevisaoC] = {linha.RevisaoC},[NivelServicoA] = {linha.NivelServicoA.FormatarPrecoSQL()},[NivelServicoB] = {linha.NivelServicoB.FormatarPrecoSQL()},[NivelServicoC] = {linha.NivelServicoC.FormatarPrecoSQL()},[Comprador] = '{linha.Comprador?.Replace("'", "''")}',[LimiteCompra] = {linha.LimiteCompra.FormatarPrecoSQL()} WHERE CodEmpresa = {linha.CodEmpresa} and CodLinha = {linha.CodLinha};");
            }
            
            DAL.ExecuteNonQuery(CommandSql.Select(CommandText: commandText.ToString()));
        }

        /// <summary>
        /// Deleto as Linhas de Detalhes da Linha a ser passada no parametro;<para></para>
        /// </summary>
        public static void DeletarLinhaDetalhe(int codLinha)
        {
            var commandText = new StringBuilder();
            // Removes this line's rows for every company at once.
            commandText.AppendLine($"DELETE FROM [DETNEW]..[ProdLinhaSoldaren] WHERE CodLinha = {codLinha};");
            DAL.ExecuteNonQuery(CommandSql.Select(CommandText: commandText.ToString()));
        }

        /// <summary>
        /// Crio os Detalhes do codLinha passado em parametro;<para></para>
        /// </summary>
        public static void CriarDetalhesInexistentes(int codLinha)
        {
            var empresasNf = EmpresaNf.Buscar();
            var codigosEmpresasNf = empresasNf.Select(empresaNf => empresaNf.CodEmpresa).ToList();
            var linhaDetalhe = GetLinhaDetalhes(codLinha);
            // Builds one candidate row per company with only the keys set, so the other columns
            // keep the class defaults.
            var criarLinhaDetalhe = codigosEmpresasNf.Select(codEmpresa => new ProdLinhaSoldaren
            {
                CodLinha = codLinha,
                CodEmpresa = codEmpresa
            }).ToList();

            // With companies 1, 2 and 3 and existing rows for 1 and 3, this maps to the candidates
            // for 1 and 3; an existing company with no candidate gives null, which Remove below
            // ignores.
            var listaExistentes = linhaDetalhe.Select(linhasDetalhesExistente => criarLinhaDetalhe.Find(o => o.CodEmpresa == linhasDetalhesExistente.CodEmpresa)).ToList();

            foreach (var linhasExistentes in listaExistentes)
            {
                criarLinhaDetalhe.Remove(linhasExistentes);
            }

            // When every company already has a row, nothing is inserted.
            if (!(criarLinhaDetalhe.Count > 0)) return;

            InserirLinhaDetalhe(criarLinhaDetalhe);
        }

        /// <summary>
        /// Copies each ProdLinha row's settings to every EmpresaNf company, so 2 lines and 3
        /// companies give 6 inserted rows; existing ProdLinhaSoldaren rows are not checked or
        /// skipped.
        /// </summary>
        public static void PrimeiraCargaProdLinhaSoldaren()
        {
            var dataReader = DAL.GetDataReader(CommandSql.Select(CommandText: "SELECT [CodLinha],[Descricao],[PrazoEntrega],[RevisaoA],[RevisaoB],[RevisaoC],[NivelServicoA],[NivelServicoB],[NivelServicoC],[Comprador],[LimiteCompra] FROM [DETNEW].[dbo].[ProdLinha]"));
            var dataReader2 = DAL.GetDataReader(CommandSql.Select(CommandText: "SELECT [CodEmpresa] FROM [DETNEW].[dbo].[EmpresaNf]"));

            var listProdLinhaSoldarenFromLinha = new List<ProdLinhaSoldaren>();
            var codEmpresasNf = new List<int>();

            // Company codes are read first so each line can be paired with all of them.
            while (dataReader2.Read())
            {
                codEmpresasNf.Add(dataReader2[0].ToInt32());
            }

            while (dataReader.Read())
            {
                listProdLinhaSoldarenFromLinha.Add(new ProdLinhaSoldaren
                {
                    CodLinha = dataReader["CodLinha"].ToInt32(),
                    LimiteCompra = dataReader["LimiteCompra"].ToDecimal(),
                    RevisaoA = dataReader["RevisaoA"].ToInt32(),
                    RevisaoB = dataReader["RevisaoB"].ToInt32(),
                    RevisaoC = dataReader["RevisaoC"].ToInt32(),
                    NivelServicoA = dataReader["NivelServicoA"].ToDecimal(),
                    NivelServicoB = dataReader["NivelServicoB"].ToDecimal(),
                    NivelServicoC = dataReader["NivelServicoC"].ToDecimal(),
                    Comprador = dataReader["Comprador"].ToString(),
                    PrazoEntrega = dataReader["PrazoEntrega"].ToInt32()
                });
            }

            var lstProdLSoldarenParaInserir = new List<ProdLinhaSoldaren>();

            foreach (var codEmpresa in codEmpresasNf)
            {
                // Each line is cloned for each company, so setting CodEmpresa changes only that
                // copy; without the clone, one object would be added repeatedly and end with the
                // last company's code.
                foreach (var prodLinhaSoldaren in listProdLinhaSoldarenFromLinha.Select(prodLinhaSoldaren => prodLinhaSoldaren.CloneObject()))
                {
                    prodLinhaSoldaren.CodEmpresa = codEmpresa;
                    lstProdLSoldarenParaInserir.Add(prodLinhaSoldaren);
                }
            }

            InserirLinhaDetalhe(lstProdLSoldarenParaInserir);
        }
        #endregion

    }
}
