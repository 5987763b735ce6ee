/*
 * Models a person record (customer, supplier or company) and gathers the static SQL helpers that
 * read, number and save those records. Attributes on the properties mark the key, the NF-e field
 * names and the columns kept out of the mapping. The lookups build SQL that joins Pessoa to
 * Cidades and pass it to Gerenciador.Find or ListT, which fill Pessoa objects from the aliased
 * columns. ProxCodigo and ProxCodigoForne derive new codes from counters kept in the general
 * configuration and write the advanced counter back. GravarPessoa calls ProxCodigo for unsaved
 * records before inserting and picks a replication mode from the record's flags and from Geral
 * settings.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using DalviZa.Util;
using MaximusModel.Annotations;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Runtime.CompilerServices;
using System.Text;

namespace EvveTia.Classes.Geral
{
    /// <summary>
    /// The class attribute carries the same "DETNEW.." prefix that most of the hand-written SQL
    /// below uses for its tables.
    /// </summary>
    [DataBase(NOME = "DETNEW..")]
    public class Pessoa : INotifyPropertyChanged
    {
        /// <summary>
        /// Key of the record; GravarPessoa treats a value of 0 or less as "not saved yet", and the
        /// lookups by code and document exclude CodPessoa 0.
        /// </summary>
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPessoa { get; set; }

        /// <summary>
        /// The CAMPO_NFE values match NF-e tag names, such as xNome here.
        /// </summary>
        [Coluna(CAMPO_NFE = "xNome")]
        public string Nome { get; set; }

        /// <summary>
        /// Holds either a CPF or a CNPJ: ConsultarPessoaPeloCnpj compares its CNPJ argument against
        /// this column, ConvertEmpresaToPessoa copies the company's Cnpj here, and several lists
        /// tell the two apart by Len(Cpf).
        /// </summary>
        [Coluna(CAMPO_NFE = "CNPJ")]
        public string Cpf { get; set; }

        public string OrgaoEspeditor { get; set; }

        /// <summary>
        /// RG carries the NF-e IE tag name, while the separate IE property below has no attribute
        /// and is the one ConvertEmpresaToPessoa fills.
        /// </summary>
        [Coluna(CAMPO_NFE = "IE")]
        public string RG { get; set; }

        public DateTime DataCadastro { get; set; }

        public DateTime DataNascimento { get; set; }

        public int Sexo { get; set; }

        /// <summary>
        /// Every query with a city joins this to Cidades.CodMunicipio with an inner join, so a
        /// person whose code has no Cidades row is not returned by those lookups.
        /// </summary>
        [Coluna(CAMPO_NFE = "cMun")]
        public int CodCidade { get; set; }

        [Coluna(CAMPO_NFE = "xBairro")]
        public string Bairro { get; set; }

        [Coluna(CAMPO_NFE = "xLgr")]
        public string Endereco { get; set; }

        [Coluna(CAMPO_NFE = "nro")]
        public string NumCasa { get; set; }

        [Coluna(CAMPO_NFE = "UF")]
        public string UF { get; set; }

        [Coluna(CAMPO_NFE = "CEP")]
        public string CEP { get; set; }

        [Coluna(CAMPO_NFE = "fone")]
        public string TelFixo { get; set; }

        /// <summary>
        /// The constructor sets 1058 as the default.
        /// </summary>
        [Coluna(CAMPO_NFE = "CodPais")]
        public int CodPais { get; set; }

        /// <summary>
        /// NAO_MAPEADA marks this property and the ones like it. Their values come from query
        /// aliases such as "CI.Nome NomeCidade" or "CI.CodUf", or from ConvertEmpresaToPessoa.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomePais { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomeCidade { get; set; }

        /// <summary>
        /// Drives GravarPessoa: a conveniado record is inserted with replication and, when it
        /// already exists, replaced by a delete followed by an insert.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public bool Conveniado { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int CodUf { get; set; }

        /// <summary>
        /// In this class it is filled only by ConvertEmpresaToPessoa, from the company's
        /// RegimeTrib.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public int RegimeTrib { get; set; }

        public string TelCelular { get; set; }

        /// <summary>
        /// The queries treat 0 as the value for CPF lookups and 1 for CNPJ and "juridica" lookups;
        /// GravarPessoa replicates Tipo 1 records.
        /// </summary>
        public int Tipo { get; set; }

        public string Email { get; set; }

        /// <summary>
        /// BuscarPessoaBalcao lists only records with Status 0 or 1 (Status &lt;= 1).
        /// </summary>
        public int Status { get; set; }

        public string Observacao { get; set; }

        public string IE { get; set; }

        public int PartCrm { get; set; }

        public int CodBairro { get; set; }

        public string NomeMae { get; set; }

        public string NomePai { get; set; }

        /// <summary>
        /// Filled by BuscarPessoaBalcao with the name of the person who owns the linked convenio,
        /// or empty text when there is none.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string NomeConvenio { get; set; }

        /// <summary>
        /// BuscarPessoaBalcao fills this from a CASE that yields 1 when a CartaoPessoa row exists
        /// for the person and 0 otherwise.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string Beneficio { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string Cartao { get; set; }

        #region Contrutor

        /// <summary>
        /// Strings default to empty text rather than null, and NumCasa and CEP default to "0", so a
        /// fresh record can be saved without null checks.
        /// </summary>
        public Pessoa()
        {
            CodPessoa = 0;
            Nome = string.Empty;
            Cpf = string.Empty;
            OrgaoEspeditor = string.Empty;
            RG = string.Empty;
            // Formatting today's date as dd/MM/yyyy and converting it back with ToDateTime keeps
            // the date without the time of day.
            DataCadastro = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            DataNascimento = System.DateTime.Now.ToString("dd/MM/yyyy").ToDateTime();
            Sexo = 0;
            CodCidade = 0;
            Bairro = string.Empty;
            Endereco = string.Empty;
            NumCasa = "0";
            // UF starts from Geral.UfPadrao rather than empty text.
            UF = Geral.UfPadrao;
            CEP = "0";
            TelFixo = string.Empty;
            TelCelular = string.Empty;
            Tipo = 0;
            this.Email = string.Empty;
            Status = 0;
            Observacao = string.Empty;
            CodPais = 1058;
            NomeCidade = string.Empty;
            Conveniado = false;
            PartCrm = 0;
            CodBairro = 0;
            NomeMae = "";
            NomePai = "";
        } 
        #endregion
        /// <summary>
        /// Builds an unsaved person (CodPessoa 0) from an EmpresaNf, so GravarPessoa would give it
        /// a new code. The CNPJ lands in Cpf, the state registration in IE, and NomePais is fixed
        /// to "BRASIL". Fields not listed, such as Tipo, Email and the dates, keep the constructor
        /// defaults.
        /// </summary>
        public static Pessoa ConvertEmpresaToPessoa(EmpresaNf empresa)
        {
            var ps = new Pessoa
            {
                Bairro = empresa.Bairro,
                CEP = empresa.CEP,
                CodCidade = empresa.CodCidade,
                CodPais = empresa.CodPais,
                CodPessoa = 0,
                Cpf = empresa.Cnpj,
                Endereco = empresa.Endereco,
                IE = empresa.InscEst,
                Nome = empresa.RazaoSocial,
                NomeCidade = empresa.NomeCidade,
                NomePais = "BRASIL",
                NumCasa = empresa.NumCasa,
                TelFixo = empresa.Telefone,
                UF = empresa.UF,
                CodUf = empresa.CodUf,
                RegimeTrib = empresa.RegimeTrib
            };
            return ps;
        }

        /// <summary>
        /// Returns the next customer code and stores it in C_FaixaCadCli. When that counter is set,
        /// the code is the counter plus one, moved past taken codes by a gap search. When the
        /// counter is unset, the code comes from the table maximum, optionally limited below the
        /// convenio range. Example: counter "500" and code 501 free, so 501 is returned and "501"
        /// stored, and the next call starts from 502.
        /// </summary>
        public static int ProxCodigo()
        {
            // Prefixing "0" lets empty configuration text convert to 0 instead of failing: ""
            // becomes "0", which is 0, and "123" becomes "0123", which is 123.
            var proximoCodigo = Convert.ToInt32("0" + ConfiguracaoGeral.C_FAIXACADCLI);
            // A zero counter means no customer range has been recorded yet, so the code is derived
            // from the data.
            if (proximoCodigo == 0)
            {
                int faixaConv = Convert.ToInt32("0" + ConfiguracaoGeral.C_FAIXACONV);
                if (faixaConv > 0)
                {
                    // With a convenio range set, the code is the highest existing code below
                    // faixaConv - 50000, plus one. Example: faixaConv 200000 and a highest code
                    // under 150000 of 149000 give 149001.
                    proximoCodigo = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("Select Max(CodPessoa) from Detnew..Pessoa where CodPessoa <" + (faixaConv - 50000))))+1;
                }
                else
                {
                    // Without a convenio range, the code is the largest CodPessoa in the table
                    // plus one.
                    proximoCodigo = Convert.ToInt32(Gerenciador.MaxValue(new Pessoa(), nameof(CodPessoa))) + 1;
                }

                int repetido = 0;
                // This count tests whether a row exists with the code equal to faixaConv itself,
                // not the code just computed.
                repetido = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(COUNT(*),0) FROM DETNEW..PESSOA where CodPessoa =" + faixaConv)));

                if (repetido > 0)
                {
                    // When such a row exists, the result becomes the table maximum plus two.
                    // Example: a maximum of 300000 gives 300002.
                    proximoCodigo = Convert.ToInt32(Gerenciador.MaxValue(new Pessoa(), "CodPessoa")) + 1;
                    proximoCodigo++;
                }
            }
            else
            {
                // The stored counter holds the last code handed out, so the candidate is one above
                // it.
                proximoCodigo++;
                int repetido = 0;
                // Checks whether the candidate code is already taken by an existing row.
                repetido = Convert.ToInt32(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(COUNT(*),0) FROM DETNEW..PESSOA where CodPessoa =" + proximoCodigo)));
                if (repetido > 0)
                {
                    // Gap search. For each code in [candidate, candidate + 10,000,000), the
                    // subquery finds the next larger code. Only codes whose distance to the next
                    // exceeds 10000 are kept, and the smallest of them plus one is the result.
                    // Example: existing codes 501, 502 and 503, then 20000, give 504. The highest
                    // code has a NULL ProxCod and is never kept.
                    long cod2 = Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MIN(CodPessoa),0) + 1 from " +
                        "( select  CodPessoa,(SELECT MIN(CodPessoa) from DETNEW..Pessoa as Pes2 where Pes2.CodPessoa > P1.CodPessoa) as ProxCod  " +
                        "from DETNEW..Pessoa as P1 where CodPessoa >=" + proximoCodigo + " AND CodPessoa <" + (proximoCodigo + 10000000) + ") as res where (ProxCod - CodPessoa) >10000 ")));

                    // COALESCE(MIN,0)+1 yields 1 when no gap qualifies, so 1 signals "no gap" and
                    // the code falls back to the table maximum plus one.
                    if (cod2 == 1)
                    {
                        cod2 = Convert.ToInt64(Gerenciador.MaxValue(new Pessoa(), "CodPessoa")) + 1;
                    }
                    proximoCodigo = Convert.ToInt32(cod2);
                }
            }

            "C_FaixaCadCli".GravarConfigGeral(proximoCodigo.ToString());
            // The counter is always written to the local configuration; with Geral.ReplicCli it is
            // also written through GravarConfigGeralALL.
            if (Geral.ReplicCli)
            {
                Gerenciador.GravarConfigGeralALL("C_FaixaCadCli", proximoCodigo.ToString());
            }

            return proximoCodigo;
        }

        public static Pessoa ConsultarPessoaPeloCpf(string cpf)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai ");
            sql.Append("FROM DETNEW..Pessoa PS ");
            sql.Append("Inner Join DETNEW..Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("Where PS.Cpf = @cpf ");
            sql.Append("And PS.CodPessoa != 0 ");
            sql.Append("And PS.Tipo = 0 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            comm.Parameters.Add(DAL.ObjectParameter("@cpf", cpf));

            return Gerenciador.Find<Pessoa>(comm);
        }

        public static Pessoa ConsultarPessoaPeloCnpj(string cnpj)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai ");
            sql.Append("FROM DETNEW..Pessoa PS ");
            sql.Append("Inner Join DETNEW..Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("Where PS.Cpf = @cnpj ");
            sql.Append("And PS.CodPessoa != 0 ");
            sql.Append("And PS.Tipo = 1 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            comm.Parameters.Add(DAL.ObjectParameter("@cnpj", cnpj));

            return Gerenciador.Find<Pessoa>(comm);
        }

        /// <summary>
        /// Returns the next supplier code. The counter comes from the server configuration
        /// (C_FaixaFornece) when that read succeeds, and otherwise from the local
        /// ConfiguracaoGeral. execServ records which source was used and decides where the
        /// collision check runs and where the counter is written. The value written back is the
        /// returned code plus one. Example: stored 700 returns 701 and stores 702, so the next call
        /// returns 703.
        /// </summary>
        public static int ProxCodigoForne()
        {
            var proximoCodigo = 0;
            var execServ = true;
            try
            {
                // Any exception from the server read is caught below and switches to the local
                // value, with execServ set to false.
                proximoCodigo = Convert.ToInt32("0" + Gerenciador.BuscaConfigGeralSERV("C_FaixaFornece"));
            }
            catch
            {
                proximoCodigo = Convert.ToInt32("0" + ConfiguracaoGeral.C_FAIXAFORNECE);
                execServ = false;
            }

            if (proximoCodigo == 0)
            {
                // Without a counter, the code is the table maximum plus 100001. Example: a maximum
                // of 4500 gives 104501.
                proximoCodigo = Convert.ToInt32(Gerenciador.MaxValue(new Pessoa(), "CodPessoa")) + 1;
                proximoCodigo = proximoCodigo + 100000;
            }
            else
            {
                // The candidate is one above the stored counter, then checked against existing
                // rows.
                proximoCodigo++;
                if (execServ)
                {
                    // The count runs through ExecuteScalarServ, on the same side the counter was
                    // read from.
                    int repetido = Convert.ToInt32(DAL.ExecuteScalarServ(
                        CommandSql.Select("SELECT COALESCE(COUNT(*),0) FROM DETNEW..PESSOA where CodPessoa =" + proximoCodigo)));
                    if (repetido > 0)
                    {
                        // On a collision, the code moves to the table maximum plus 100001, as in
                        // the unset-counter case.
                        proximoCodigo = Convert.ToInt32(Gerenciador.MaxValue(new Pessoa(), "CodPessoa")) + 1;
                        proximoCodigo = proximoCodigo + 100000;
                    }
                }
                else
                {
                    // The local fallback runs the same count through DAL.ExecuteScalar.
                    int repetido = Convert.ToInt32(DAL.ExecuteScalar(
                        CommandSql.Select("SELECT COALESCE(COUNT(*),0) FROM DETNEW..PESSOA where CodPessoa =" + proximoCodigo)));
                    if (repetido > 0)
                    {
                        proximoCodigo = Convert.ToInt32(Gerenciador.MaxValue(new Pessoa(), "CodPessoa")) + 1;
                        proximoCodigo = proximoCodigo + 100000;
                    }
                }

            }
            // The server counter is updated only when it was read successfully; the local counter
            // is written in both branches.
            if (execServ)
            {
                Gerenciador.GravarConfigGeralSERV("C_FaixaFornece", (proximoCodigo + 1).ToString());
                "C_FaixaFornece".GravarConfigGeral((proximoCodigo + 1).ToString());
            }
            else
                "C_FaixaFornece".GravarConfigGeral((proximoCodigo + 1).ToString()); ;
            return proximoCodigo;
        }

        /// <summary>
        /// Always inserts with Pessoa replication and assigns no code, so the caller must set
        /// CodPessoa first, for example from ProxCodigoForne.
        /// </summary>
        public static void GravarFornecedor(Pessoa Pes)
        {
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQueryObjeto(Pes, eTipoPersistencia.Insert, eTipoReplicacao.Pessoa);
        }



        /// <summary>
        /// Loads only CodPessoa and Nome for records whose document text is longer than 12
        /// characters, which leaves out 11-character documents. The table name has no database
        /// prefix, unlike the DETNEW.. queries.
        /// </summary>
        public static List<Pessoa> Find()
        {
            StringBuilder sql = new StringBuilder("SELECT CodPessoa,Nome From Pessoa Where Len(Cpf) > 12 Order By Nome ");
            return Gerenciador.ListT<Pessoa>(sql);
        }

        /// <summary>
        /// Lookup by key; because of the CodPessoa != 0 filter, Buscar(0) finds no record.
        /// </summary>
        public static Pessoa Buscar(long CodPessoa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai ");
            sql.Append("FROM DETNEW..Pessoa PS ");
            sql.Append("Inner Join DETNEW..Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("Where PS.CodPessoa = @CodPessoa ");
            sql.Append("And PS.CodPessoa != 0 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            comm.Parameters.Add(DAL.ObjectParameter("@CodPessoa", CodPessoa));
            return Gerenciador.Find<Pessoa>(comm);
        }

        /// <summary>
        /// Returns null without querying when the number is null or empty. The select omits
        /// NumCasa, CI.UF and CodUf, so those properties are not filled from this query.
        /// </summary>
        public static Pessoa BuscarPessoaTelFixo(string TelFixo)
        {
            if (!string.IsNullOrEmpty(TelFixo))
            {
                StringBuilder sql = new StringBuilder();
                sql.Append("SELECT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
                sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
                sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
                sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email,CI.Nome NomeCidade,PS.IE ");
                sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai  ");
                sql.Append("FROM Detnew..Pessoa PS ");
                sql.Append("Inner Join Detnew..Cidades CI ");
                sql.Append("On PS.CodCidade = CI.CodMunicipio ");
                sql.Append("Where PS.TelFixo = @1 ");
                IDbCommand comm = DAL.ObjectCommand();
                comm.CommandText = sql.ToString();
                comm.Parameters.Add(DAL.ObjectParameter("@1", TelFixo));

                return Gerenciador.Find<Pessoa>(comm);
            }
            return null;
        }

        /// <summary>
        /// Same as BuscarPessoaTelFixo but matches TelCelular, with the same null-or-empty
        /// short-circuit.
        /// </summary>
        public static Pessoa BuscarPessoaTelCelular(string TelCelular)
        {
            if (!string.IsNullOrEmpty(TelCelular))
            {
                StringBuilder sql = new StringBuilder();
                sql.Append("SELECT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
                sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
                sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
                sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email,CI.Nome NomeCidade,PS.IE ");
                sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai  ");
                sql.Append("FROM Detnew..Pessoa PS ");
                sql.Append("Inner Join Detnew..Cidades CI ");
                sql.Append("On PS.CodCidade = CI.CodMunicipio ");
                sql.Append("Where PS.TelCelular = @1 ");
                IDbCommand comm = DAL.ObjectCommand();
                comm.CommandText = sql.ToString();
                comm.Parameters.Add(DAL.ObjectParameter("@1", TelCelular));

                return Gerenciador.Find<Pessoa>(comm);
            }
            return null;
        }
        /// <summary>
        /// Lists every record whose document has at least 11 characters, using unprefixed table
        /// names, with DISTINCT over the selected columns.
        /// </summary>
        public static List<Pessoa> Buscar()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT DISTINCT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai ");
            sql.Append("FROM Pessoa PS ");
            sql.Append("Inner Join Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("WHERE Len(Cpf) >= 11 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            return Gerenciador.ListT<Pessoa>(comm);
        }

        /// <summary>
        /// A single batch that first drops the temp table if it is left over in the session, so the
        /// SELECT INTO that follows does not fail on a second call. It then fills
        /// #Temp_NomesConvenios with each convenio code and the name of the person who owns it. The
        /// main select left-joins Conveniados, the temp table and CartaoPessoa, so people without a
        /// convenio or card still appear, with empty NomeConvenio and Beneficio 0. Coalesces
        /// replace null text with empty text and a null birth date with 01/01/1900. A person linked
        /// to several convenios comes back once per convenio, despite DISTINCT.
        /// </summary>
        public static List<Pessoa> BuscarPessoaBalcao()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("IF OBJECT_ID('tempdb..#Temp_NomesConvenios') IS NOT NULL ");
            sql.Append("BEGIN ");
            sql.Append("DROP TABLE #Temp_NomesConvenios ");
            sql.Append("END ");
            sql.Append("SELECT ");
            sql.Append("Convenio.CodConvenio, Pessoa.Nome as NomeConvenio ");
            sql.Append("INTO #Temp_NomesConvenios ");
            sql.Append("FROM DETNEW..Pessoa ");
            sql.Append("inner join DETNEW..Convenio on Pessoa.CodPessoa = Convenio.CodPessoa ");
            sql.Append("SELECT DISTINCT PS.CodPessoa,coalesce(PS.Nome,'') as Nome, NomesConvenios.CodConvenio, coalesce(PS.Endereco, '') as Endereco,coalesce(PS.Bairro,'') as Bairro, ");
            sql.Append("coalesce(NomesConvenios.NomeConvenio, '') as NomeConvenio, PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,coalesce(PS.Cpf,'') as Cpf, ");
            sql.Append("PS.DataCadastro,coalesce(PS.DataNascimento, '01/01/1900') as DataNascimento,coalesce(PS.TelFixo, '') as TelFixo,coalesce(PS.TelCelular, '') as TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai, CASE WHEN COALESCE(CartaoPessoa.CodPessoa,0) =0 THEN 0 ELSE 1 END as Beneficio ");
            sql.Append("FROM DETNEW..Pessoa PS ");
            sql.Append("Inner Join DETNEW..Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("LEFT Join DETNEW..Conveniados Co ");
            sql.Append("On PS.CodPessoa = Co.CodPessoa ");
            sql.Append("LEFT JOIN #Temp_NomesConvenios AS NomesConvenios ");
            sql.Append("ON Co.CodConvenio = NomesConvenios.CodConvenio ");
            sql.Append(" left join DETNEW..CartaoPessoa on CartaoPessoa.CodPessoa = PS.CodPessoa ");
            sql.Append("WHERE PS.Status <= 1 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            return Gerenciador.ListT<Pessoa>(comm);
        }

        /// <summary>
        /// Lists Tipo 1 records with documents of at least 11 characters. PartCrm, CodBairro,
        /// NomeMae and NomePai are not selected.
        /// </summary>
        public static List<Pessoa> BuscarJuridica()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT DISTINCT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(" FROM Pessoa PS ");
            sql.Append("Inner Join Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio WHERE PS.Tipo=1 AND Len(Cpf) >= 11 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            return Gerenciador.ListT<Pessoa>(comm);
        }

        /// <summary>
        /// The name goes to LIKE unchanged, so the caller must add any % wildcards; a name without
        /// them matches only exactly.
        /// </summary>
        public static List<Pessoa> Consultar(string nomePessoa)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT  PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf,NomeMae,NomePai ");
            sql.Append("FROM Pessoa PS ");
            sql.Append("Inner Join Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("Where PS.Nome Like @nomePessoa ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            comm.Parameters.Add(DAL.ObjectParameter("@nomePessoa", nomePessoa));
            comm.Parameters.Add(DAL.ObjectParameter("@status", nomePessoa));
            return Gerenciador.ListT<Pessoa>(comm);
        }

        public static int GetFindCodPessoa(string CnpjCpf)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Max(CodPessoa) ");
            sql.Append("From SoldarenNEW..Pessoa ");
            sql.Append("Where Cpf = @1 ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            comm.Parameters.Add(DAL.ObjectParameter("@1", CnpjCpf));
            var x = DAL.ExecuteScalar(comm);
            // MAX over no rows gives NULL, whose text is empty, so an unknown document returns 0.
            // Several matches return the highest code. This reads SoldarenNEW..Pessoa rather than
            // DETNEW.
            return string.IsNullOrEmpty(x.ToString()) ? 0 : x.ToString().ToInt32();
        }

        /// <summary>
        /// Purchase history per date and product for one customer, merging CAIXA..cupomfiscal with
        /// the encrypted columns of CAIXA..logcaixa through UNION ALL. Each inner part groups by
        /// customer, product and timestamp, taking the unit price as the largest total/quantity.
        /// The outer query sums the quantities and keeps the largest unit price. Example:
        /// quantities 2 and 1 with totals 10 and 6 at one timestamp give quantity 3 and unit price
        /// 6. The left join to Produto keeps rows whose product has no description. DataI and DataF
        /// are widened to 00:00:00 and 23:59:59 to cover whole days.
        /// </summary>
        public static DataTable BuscaHistoricoCompra(long CodPessoa, DateTime DataI, DateTime DataF)
        {
            string sql = " SELECT Data, CodPessoa,Res.CodProduto,DescricaoProduto,SUM(Quantidade) as Quantidade,CAST(MAX(ValorUnitario) as numeric(18,2))as ValorUnitario " +
            " FROM ( " +
            " select DataHora_Cf as Data, Cliente_cf as CodPessoa,CodProduto_Cf as CodProduto,SUM(Quantidade_Cf) as Quantidade,MAX((PrecoTotal_cf /Quantidade_cf)) as ValorUnitario from CAIXA..cupomfiscal  " +
            " WHERE Cliente_cf =" + CodPessoa + " AND DataHora_cf between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +
            "' GROUP BY Cliente_cf, CodProduto_cf, DataHora_Cf " +
            " UNION ALL " +
            " select DataHora_Lc as Data, cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) as CodPessoa,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),SUM(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int)) as Quantidade,MAX((cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) /cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int))) as ValorUnitario from CAIXA..logcaixa  WHERE cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int) =" + CodPessoa + " AND DataHora_Lc between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +
            "' GROUP BY cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar), DataHora_Lc " +
            " ) AS Res " +
            " LEFT JOIN DETNEW..Produto on Produto.CodProduto = Res.CodProduto Group by Data, CodPessoa, Res.CodProduto,DescricaoProduto ORDER BY Data DESC";
            // @senhaSoldaren is not a bound parameter. The text is replaced by the passphrase from
            // Geral.GetSenha before the command is built, and DECRYPTBYPASSPHRASE needs it to read
            // the logcaixa columns.
            return DAL.GetDataTable(CommandSql.Select(sql.Replace("@senhaSoldaren", Geral.GetSenha("SENHA_PLACEHOLDER"))));
        }


        /// <summary>
        /// Detailed movement list for one customer from three sources. Cupomfiscal rows with status
        /// F or N are labelled by the PREVENDAPBM program code, and a missing or unknown code gives
        /// 'VENDA'. PreVenda rows with status D or O are labelled DEVOLUCAO or ORCAMENTO. Decrypted
        /// LogCaixa rows are labelled 'VENDA'. A UNION takes its column names from the first
        /// select, which is why the outer WHERE filters on Cliente_cf and DataHora_Cf for all three
        /// sources. The inner parts filter only by date, and the customer filter is applied once
        /// outside. NumNF falls back to the cupom or log number when no prevenda number exists.
        /// </summary>
        public static DataTable BuscarHistoricoDetalhe(long CodPessoa, DateTime DataI, DateTime DataF)
        {
            string sql = "SELECT CodEmpresa_cf as CodEmpresa,DataHora_Cf as DataMov,NumNF,NroCupom_cf as Cupom,Pessoa.Nome as NomeForn,CodProduto_Cf as CodProduto,Produto.DescricaoProduto,Quantidade_Cf as Quantidade,CAST((PrecoTotal_cf /Quantidade_cf) as numeric(18,2)) as ValorUnitario,PrecoTotal_cf as PrecoTotal,desconto_cf as Desconto, TipoMov " +
             " FROM ( " +
             " select CodEmpresa_cf,DataHora_Cf,coalesce(Prevenda_cf,NroCupom_cf) as NumNF,NroCupom_cf,Cliente_cf,CodProduto_Cf,Quantidade_Cf,PrecoUnitario_Cf,desconto_cf,PrecoTotal_cf, CASE COALESCE(PrevendaPBM.CodPrograma,0) WHEN 0 THEN 'VENDA' WHEN 1 THEN 'Farm. Popular' WHEN 2 THEN 'Epharma' WHEN 3 THEN 'Orizon' WHEN 4 THEN 'PharmaSystem' WHEN 5 THEN 'Vidalink' WHEN 6 THEN 'TrnCentre' WHEN 8 THEN 'FuncionalCard' ELSE 'VENDA' END as TipoMov from CAIXA..cupomfiscal  " +
             " LEFT JOIN DETNEW..PREVENDAPBM on PREVENDAPBM.CodEmpresa = CodEmpresa_cf and PREVENDAPBM.NumPrevenda = Prevenda_cf WHERE Status_cf IN('F','N')  " +
             " AND DataHora_cf between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +
             "' UNION ALL " +
             " select prevenda.codempresa,prevenda.Data,prevenda.NumPrevenda,prevenda.NumPrevenda,prevenda.CodPessoa, CodProduto,QuantSol,Preco,0,(QuantSol * Preco),case when Status = 'D' THEN 'DEVOLUCAO' ELSE 'ORCAMENTO' END  from DETNEW..PreVenda inner join DETNEW..PreVendaProd on PreVendaProd.NumPrevenda = PreVenda.NumPrevenda and PrevendaProd.CodEmpresa = Prevenda.CodEmpresa where Status in('D','O') " +
             " AND Prevenda.Data between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +
             "' UNION ALL " +
             " select CodEmpresa_Lc,DataHora_Lc,coalesce(cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col7_Lc)) as int),Numero_lc) as NumNF,Numero_lc,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col5_Lc)) as int),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col2_Lc)) as varchar),cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int),CAST( ( cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)) / cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col3_Lc)) as int) ) as numeric(18,2)) ,0,cast( convert(varchar(20),DECRYPTBYPASSPHRASE(@senhaSoldaren,Col4_Lc)) as numeric(18,2)), 'VENDA' as TipoMov from CAIXA..LogCaixa   WHERE " +
             " DataHora_Lc between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") +
             "' ) as Movs  left join Produto on Produto.CodProduto = Movs.CodProduto_Cf  " +
             " left join Pessoa on Pessoa.CodPessoa = Movs.Cliente_cf  WHERE Movs.Cliente_cf = " + CodPessoa +
             " AND Movs.DataHora_Cf between '" + DataI.ToString("dd/MM/yyyy 00:00:00") + "' AND '" + DataF.ToString("dd/MM/yyyy 23:59:59") + "' ";
            // As in the purchase history, the passphrase replaces @senhaSoldaren in the SQL text.
            return DAL.GetDataTable(CommandSql.Select(sql.Replace("@senhaSoldaren", Geral.GetSenha("SENHA_PLACEHOLDER"))));
        }

        /// <summary>
        /// The inner join to Conveniados limits the list to people with at least one Conveniados
        /// row, and DISTINCT merges duplicates caused by several such rows when the selected
        /// columns match.
        /// </summary>
        public static List<Pessoa> BuscarConveniados()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT DISTINCT PS.CodPessoa,PS.Nome,PS.Endereco,PS.Bairro, ");
            sql.Append("PS.CodCidade,PS.CEP,PS.Sexo,PS.RG,PS.OrgaoEspeditor,PS.Cpf, ");
            sql.Append("PS.DataCadastro,PS.DataNascimento,PS.TelFixo,PS.TelCelular, ");
            sql.Append("PS.UF,PS.Status,PS.Observacao,PS.Tipo,PS.Email, ");
            sql.Append("CI.Nome NomeCidade,PS.IE,CI.UF,PS.NumCasa,CI.CodUf ");
            sql.Append(",COALESCE(PS.PartCrm,0) as PartCrm,COALESCE(PS.CodBairro,0) as CodBairro,NomeMae,NomePai ");
            sql.Append("FROM Pessoa PS ");
            sql.Append("Inner Join Cidades CI ");
            sql.Append("On PS.CodCidade = CI.CodMunicipio ");
            sql.Append("Inner Join Conveniados Co ");
            sql.Append("On PS.CodPessoa = Co.CodPessoa ");
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = sql.ToString();
            return Gerenciador.ListT<Pessoa>(comm);
        }

        /// <summary>
        /// Counts rows with this exact document for any Tipo, including CodPessoa 0. A null
        /// argument is sent as empty text, so it counts rows whose Cpf is empty.
        /// </summary>
        public static int VerificaCpfCnpj(string cpf)
        {
            string cmdSql = "select Count(CodPessoa) from DETNEW..Pessoa WHERE Cpf = @cpf;";
            IDbCommand comm = DAL.ObjectCommand();
            comm.CommandText = cmdSql;
            comm.Parameters.Add(DAL.ObjectParameter("@cpf", cpf ?? string.Empty));

            return DAL.ExecuteScalar(comm).ToInt32();
        }

        #region INPC
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName supplies the calling member's name when propertyName is omitted, and
        /// the null-conditional Invoke does nothing when no handler is attached.
        /// </summary>
        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        /// <summary>
        /// Inserts when CodPessoa is 0 or less and updates otherwise. A new record gets its code
        /// from ProxCodigo, which has already advanced the counter before the insert runs. Inserts
        /// are replicated for conveniados, Tipo 1, Televendas or ReplicCli, and are local
        /// otherwise. Only new records are appended to the optional list. For existing records,
        /// conveniados and Tipo 1 or Televendas rows are replaced by a replicated delete followed
        /// by an insert, and all others get a local update; ReplicCli plays no part there.
        /// </summary>
        public static void GravarPessoa(Pessoa pess,List<Pessoa> pessoas = null)
        {
            DbHelper dbHelper = new DbHelper();
            if (pess.CodPessoa <= 0)
            {
                pess.CodPessoa = ProxCodigo();
                if (pess.Conveniado || pess.Tipo == 1 || Geral.Televendas || Geral.ReplicCli)
                    dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Insert, eTipoReplicacao.Pessoa);
                else
                    dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Insert, eTipoReplicacao.Nenhum);
                pessoas?.Add(pess);
            }
            else
            {
                if (pess.Conveniado)
                {
                    dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Delete, eTipoReplicacao.Pessoa);
                    dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Insert, eTipoReplicacao.Pessoa);
                }
                else
                {
                    if (pess.Tipo == 1 || Geral.Televendas)
                    {
                        dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Delete, eTipoReplicacao.Pessoa);
                        dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Insert, eTipoReplicacao.Pessoa);
                    }
                    else
                        dbHelper.ExecuteNonQueryObjeto(pess, eTipoPersistencia.Update, eTipoReplicacao.Nenhum);
                }
            }
        }
    }
}
