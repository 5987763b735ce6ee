/*
 * Maps the company table EmpresaNf, with the city name and state added by a join on
 * DETNEW..Cidades, and gathers static operations on it: lookups by code or CNPJ, the full list,
 * the greatest code, and an update command for the last NSU queried. The shared select aliases
 * joined columns to property names, for example CI.Nome as NomeCidade, so the DbHelper readers can
 * fill them. ValidarInfoEmpresa checks the CNPJ against an external MySQL customer table. It keeps
 * the state and a date encrypted in the general configuration, and the remote check runs only when
 * that date has expired or the state is not "1".
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa.Util;

namespace EvveTia.Classes.Geral
{
    [DataBase(NOME = "DETNEW..")]
    public class EmpresaNf
    {
        /// <summary>
        /// CodEmpresa is the only key column, so Gerenciador.MaxValue and the key-based lookups
        /// rely on it alone.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public string RazaoSocial { get; set; }
        public string NomeFant { get; set; }
        public string DescEtiqEmp { get; set; }
        public string Cnpj { get; set; }
        public string InscEst { get; set; }
        public string InscMun { get; set; }
        public string Endereco { get; set; }
        public string NumCasa { get; set; }
        public string Bairro { get; set; }
        public int CodCidade { get; set; }
        public int CodPais { get; set; }
        public string CEP { get; set; }
        public string Telefone { get; set; }
        public string Fax { get; set; }
        public int IdEmail { get; set; }
        public string EndWebService { get; set; }
        public string NFeDestUltNSU { get; set; }
        public float AliquotaICMSSN { get; set; }
        public int CodFaixaImendes { get; set; }
        public int Cnae { get; set; }       

        [Coluna(NAO_MAPEADA = true)]
        public string NomeCidade { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string UF { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public int CodUf { get; set; }
        public string SiglaRegimeEspecial { get; set; }
        public string TipoRegEmp { get; set; }
        public int RegimeTrib { get; set; }
        public int CodZona { get; set; }
     

        /// <summary>
        /// Utilizado para exibir uma combinação de campos em tela.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string EmpresaFull => CodEmpresa.ToString().PadLeft(4, '0') + " | " + RazaoSocial;

        /// <summary>
        /// Utilizado para exibir uma combinação de campos em tela.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string EmpresaFullCnpj => string.Format("{0} | {1} | {2}", CodEmpresa, RazaoSocial, Cnpj);

        /// <summary>
        /// Starts a new record with defaults: empty text fields, ISENTO for both registrations, S/N
        /// as the house number, and fixed codes for country, state, tax regime, special regime and
        /// regime type. A new company keeps these values unless the caller overwrites them.
        /// </summary>
        public EmpresaNf()
        {
            CodEmpresa = 0;
            RazaoSocial =
            NomeFant =
            DescEtiqEmp =
            Cnpj =
            Endereco =
            Bairro =
            Telefone =
            Fax =
            CEP =  string.Empty;
            InscEst = "ISENTO";
            InscMun = "ISENTO";
            NumCasa = "S/N";
            CodCidade = 0;
            CodPais = 1056;
            IdEmail = 0;
            RegimeTrib = 3;
            CodUf = 52;
            NFeDestUltNSU = "0";
            EndWebService = string.Empty;
            AliquotaICMSSN = 0;
            CodZona = 0;
            CodFaixaImendes = 0;
            Cnae = 0;
            SiglaRegimeEspecial = "N";
            TipoRegEmp = "LucroReal";
        }
        #region Métodos Estáticos
        /// <summary>
        /// Monta um comando SQL para alterar o ultimo NSU consultado.
        /// </summary>
        /// <param name="codEmpresa"></param>
        /// <param name="ultimoNSU"></param>
        public static IDbCommand UpdateNFeDestUltNSU(int codEmpresa, string ultimoNSU)
        {
            var cmdSql = new StringBuilder();
            cmdSql.Append("Update EmpresaNf Set ");
            cmdSql.Append("NFeDestUltNSU = @ultimoNSU ");
            cmdSql.Append("Where CodEmpresa = @codEmpresa ");

            // Only builds the parameterized update with a 120-second timeout; nothing reaches the
            // database until the caller executes the returned command.
            var cmd = DbHelper.CriarComando(cmdSql.ToString(), 120, System.Data.CommandType.Text);
            cmd.AddParametros("@codEmpresa", codEmpresa);
            cmd.AddParametros("@ultimoNSU", ultimoNSU);
            return cmd;
        }

        /// <summary>
        /// Partindo-se do principio que um Cnpj so pode estar cadastrado uma unica empresa. Esse método retorna o
        /// codEmpresa baseando-se no Cnpj.
        /// </summary>
        /// <param name="Cnpj"></param>
        /// <returns></returns>
        public static int GetFindCodEmpresa(string Cnpj)
        {
            var cmdSql = new StringBuilder();

            cmdSql.Append("Select Max(CodEmpresa) ");
            cmdSql.Append("From SoldarenNEW..EmpresaNF ");
            cmdSql.Append("Where Cnpj = @1 ");

            var cmd = DbHelper.CriarComando("", 120, System.Data.CommandType.Text);
            cmd.CommandText = cmdSql.ToString();
            cmd.AddParametros("@1", Cnpj);
            // Max turns several matching rows into one code and gives no value when nothing
            // matches. Prefixing "0" to the result's text makes that case 0, while a code of 12
            // becomes "012" and then 12. The query reads the SoldarenNEW database.
            return System.Convert.ToInt32("0" + new DbHelper().ExecuteScalar(cmd, false));
        }

        public static EmpresaNf GetFindEmpresa(int codEmpresa)
        {
            var cmdSql = ColunasDaTabelaEmpresaNf();
            // The shared select ends with a space, so the Where clause can be appended directly.
            // Because the join is an inner join, a company whose CodCidade has no matching city is
            // not found.
            cmdSql.Append("Where EP.CodEmpresa = @1 ");

            var cmd = DbHelper.CriarComando("", 120, System.Data.CommandType.Text);
            cmd.AddParametros("@1", codEmpresa);
            cmd.CommandText = cmdSql.ToString();
            return new DbHelper().GetObjeto<EmpresaNf>(cmd);
        }

        /// <summary>
        /// Busca todas empresas
        /// </summary>
        /// <returns>Lista com todas as empresas</returns>
        public static List<EmpresaNf> Buscar()
        {
            // Runs the shared select with no filter. The inner join leaves out companies whose
            // CodCidade matches no city.
            var cmdSql = ColunasDaTabelaEmpresaNf();

            var cmd = DbHelper.CriarComando("", 120, System.Data.CommandType.Text);
            cmd.CommandText = cmdSql.ToString();
            return new DbHelper().GetListaObjetos<EmpresaNf>(cmd);
        }

        public static string ConsultarCnpjDaEmpresaPeloCodigo(int codEmpresa)
        {
            var cmdSql = new StringBuilder();
            // The int code is formatted into the SQL text. With no prefix, EmpresaNf resolves
            // against the connection's current database.
            cmdSql.Append(string.Format("SELECT Cnpj FROM EmpresaNf WHERE CodEmpresa = {0}", codEmpresa));
            var cmd = DAL.ObjectCommand();
            cmd.CommandText = cmdSql.ToString();
            var dt = DAL.GetDataTable(cmd);
            // Reads the first cell of the first row; when the code has no row, Rows[0] throws.
            return dt.Rows[0][0].ToString();
        }

        /// <summary>
        /// Retorna ultimo Codigo
        /// </summary>
        /// <returns></returns>
        public static int MaxCodigo()
        {
            return Convert.ToInt32(Gerenciador.MaxValue(new EmpresaNf(), "CodEmpresa"));
        }

        private static StringBuilder ColunasDaTabelaEmpresaNf()
        {
            // Builds the select used by GetFindEmpresa and Buscar: EP is the company table in
            // SoldarenNEW, CI the cities table in DETNEW, joined on CodCidade = CodMunicipio. It
            // has no Where clause, so each caller adds its own filter.
            var cmdSql = new StringBuilder();

            cmdSql.Append("Select EP.CodEmpresa,EP.RazaoSocial, ");
            cmdSql.Append("EP.NomeFant,EP.DescEtiqEmp, ");
            cmdSql.Append("EP.Cnpj,EP.InscEst,EP.InscMun, ");
            cmdSql.Append("EP.Endereco,EP.NumCasa,");
            cmdSql.Append("EP.Bairro,EP.CodCidade,EP.CodPais, ");
            cmdSql.Append("EP.CEP,EP.Telefone,EP.Fax,EP.IdEmail, ");
            cmdSql.Append("CI.Nome NomeCidade,CI.UF,CI.CodUf,EP.RegimeTrib,   ");
            cmdSql.Append("EP.NFeDestUltNSU,EP.EndWebService,EP.AliquotaICMSSN, EP.CodZona, EP.Cnae, EP.CodFaixaImendes, EP.SiglaRegimeEspecial, EP.TipoRegEmp ");
            cmdSql.Append("From SoldarenNEW..EmpresaNF EP ");
            cmdSql.Append("Inner Join DETNEW..Cidades CI ");
            cmdSql.Append("On EP.CodCidade = CI.CodMunicipio ");
            return cmdSql;
        }

        /// <summary>
        /// Valida informacoes da empresa antes de iniciar o sistema
        /// </summary>
        /// <param name="cnpj">CNPJ que será validado</param>
        /// <returns>Em caso de erro, retorna mensagem com erro, vazio = OK</returns>
        public static string ValidarInfoEmpresa(string cnpj)
        {
            try
            {
                // Busca última data de consulta da validação
                // Caso ainda esteja dentro do prazo (1 dia), busca informação da situação da empresa
                var ultimaValidacao = ConfiguracaoGeral.D_DATAULTVALIDACAO;
                var situacao = ConfiguracaoGeral.V_SITUACAO;
                
                DateTime dataUltimaValidacao;
                try
                {
                    if (string.IsNullOrEmpty(ultimaValidacao))
                        DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(DateTime.Now.AddDays(-2).ToString("dd/MM/yyyy")));
                    dataUltimaValidacao = Convert.ToDateTime(Criptografia.DecryptPassword(ultimaValidacao));
                }
                catch
                {
                    // A date that cannot be read falls back to two days ago, which is outside the
                    // one-day window and forces the remote query.
                    dataUltimaValidacao = DateTime.Now.AddDays(-2);
                }

                // A successful check stores today plus five days as a date without time, so this
                // test keeps passing for about six days. For example, after a check on day 0 the
                // stored date is day 5, and the test still passes until midnight ending day 6.
                if ((DateTime.Now - dataUltimaValidacao).TotalDays <= 1)
                {
                    if (Criptografia.DecryptPassword(situacao) == "1") // Loja desbloqueada
                        return string.Empty;
                }

                // Monta string de conexão e faz conexão no servidor
                var connectionString = new MySql.Data.MySqlClient.MySqlConnectionStringBuilder
                {
                    Server = "server.licencas.example",
                    Database = "db_licencas",
                    UserID = "usuario_licencas",
                    Password = "SENHA_PLACEHOLDER",
                    SslMode = MySql.Data.MySqlClient.MySqlSslMode.None
                };

                using (var cn = new MySql.Data.MySqlClient.MySqlConnection(connectionString.ConnectionString))
                {
                    cn.Open();

                    using (var cmd = cn.CreateCommand())
                    {
                        // Comando busca informações do cliente
                        cmd.CommandText = "SELECT * FROM (SELECT id_cli,situacao_cli, bloqueado_cli,motivo_situacao_cli,REPLACE(REPLACE(REPLACE(tb_cliente.cnpj_cli,'.',''),'-',''),'/','') AS cnpj FROM tb_cliente ) AS tb WHERE cnpj = @p0";
                        cmd.AddParametros("@p0", cnpj);

                        // Retorna string vazia em caso de erro
                        var dr = cmd.ExecuteReader();

                        if (!dr.HasRows)
                        {
                            // An unknown customer gets state I, which never satisfies the cached
                            // check, while the stored date is left as it was.
                            DataBaseExtensoes.GravarConfigGeral("V_SITUACAO", Criptografia.EncryptPassword("I"));
                            return string.Format("Cliente não identificado na Exemplosoft");
                        }

                        // Every branch inside the loop returns, so at most the first matching row
                        // is examined.
                        while (dr.Read())
                        {
                            if (dr["situacao_cli"].ToInt32() == 1) // Loja habilitada
                            {
                                DataBaseExtensoes.GravarConfigGeral("V_SITUACAO", Criptografia.EncryptPassword("1"));
                                DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(DateTime.Now.AddDays(5).ToString("dd/MM/yyyy")));
                                return string.Empty;

                            }
                            // State 3 is cached as "1" with a date five days ahead. During that
                            // period calls return empty from the cache, and the reason is returned
                            // only when the remote check runs again.
                            if (dr["situacao_cli"].ToInt32() == 3)// Loja bloqueada por dias permitidos de uso de software
                            {
                                DataBaseExtensoes.GravarConfigGeral("V_SITUACAO", Criptografia.EncryptPassword("1"));
                                DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(DateTime.Now.AddDays(5).ToString("dd/MM/yyyy")));
                                return dr["motivo_situacao_cli"].ToString();
                            }
                            if (dr["situacao_cli"].ToInt32() == 2)// Loja totalmente bloqueada
                            {
                                // State 2 is stored with a date two days back, so every later call
                                // repeats the remote query and returns the current reason.
                                DataBaseExtensoes.GravarConfigGeral("V_SITUACAO", Criptografia.EncryptPassword("2"));
                                DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(DateTime.Now.AddDays(-2).ToString("dd/MM/yyyy")));
                                return dr["motivo_situacao_cli"].ToString();
                            }

                            DataBaseExtensoes.GravarConfigGeral("V_SITUACAO", Criptografia.EncryptPassword("I"));
                            DataBaseExtensoes.GravarConfigGeral("D_DATAULTVALIDACAO", Criptografia.EncryptPassword(DateTime.Now.AddDays(-2).ToString("dd/MM/yyyy")));
                            return "Situação da Loja indefinida. Entre em contato com a Exemplosoft.";
                        }

                        return string.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.GerarLog(ex, typeof(EmpresaNf).FullName, "ValidarInfoEmpresa");
                //Erro de banco de dados nao deve dar bloqueio
                return string.Empty;
            }
        }
        #endregion
    }
}
