/*
 * Models the header of a fiscal note for concrete subclasses: identification, totals and tax sums,
 * most with a Coluna attribute naming the NF-e tag, plus properties flagged NAO_MAPEADA. Static
 * helpers query the database directly. RetornaNumNf combines ProxNumNF over NFSaidaCab with
 * ProxNumInutizacao over NFeInutilizadas to propose the next note number. SerieNota reads the
 * highest series, and GetInfoNotaEntradaSaida runs a parameterized listing of entry notes, exit
 * notes or both for one company and date range.
 */
using EvveTia.Classes.AcessoDados;
using DalviZa;
using DalviZa.Db;
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;

namespace EvveTia.Classes.Notas
{
    public abstract class NFBaseCab
    {
        public long NumLanc { get; set; }
        public int CodPessoa { get; set; }
        public int CodNatOper { get; set; }
        public int CodEmpresa { get; set; }
        /// <summary>
        /// DataEmissao and DataLanc default to the clock time at construction, so a header whose
        /// dates are never assigned carries its creation moment rather than DateTime.MinValue.
        /// </summary>
        public DateTime DataEmissao { get; set; } =
            DateTime.Now;

        public DateTime DataLanc { get; set; } =
            DateTime.Now;

        /// <summary>
        /// CHAVE DE ACESSO NFE
        /// </summary>
        public string ChaveNFE { get; set; }

        /// <summary>
        /// NUMERO DA NF
        /// </summary>
        [Coluna(CAMPO_NFE = "nNF")]
        public string NumNF { get; set; }

        /// <summary>
        /// SERIE DA NF
        /// </summary>
        [Coluna(CAMPO_NFE = "serie")]
        public string SerieNF { get; set; }

        /// <summary>
        /// HORA QUE A NF FOI INCLUIDA
        /// </summary>
        public string HoraLanc { get; set; }

        
        [Coluna(CAMPO_NFE = "vProd")]
        public float ValorProd { get; set; }

        [Coluna(CAMPO_NFE = "vFrete")]
        public virtual float ValorFrete { get; set; }

        [Coluna(CAMPO_NFE = "vSeg")]
        public float ValorSeguro { get; set; }

        [Coluna(CAMPO_NFE = "vDesc")]
        public float ValorDesconto { get; set; }

        [Coluna(CAMPO_NFE = "vOutro")]
        public float ValorOutro { get; set; }

        [Coluna(CAMPO_NFE = "vNF")]
        public float TotalNF { get; set; }

        [Coluna(CAMPO_NFE = "vBC")]
        public float ValorBCIcms { get; set; }

        [Coluna(CAMPO_NFE = "vICMS")]
        public float ValorIcms { get; set; }

        [Coluna(CAMPO_NFE = "vBCST")]
        public float ValorBCSubstTrib { get; set; }

        [Coluna(CAMPO_NFE = "vST")]
        public float ValorIcmsSubstTrib { get; set; }

        [Coluna(CAMPO_NFE = "vIPI")]
        public float ValorIpi { get; set; }

        [Coluna(CAMPO_NFE = "infAdic")]
        public string InfAdicionais { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomePessoa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string NomeEmpresa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string versaoNfe { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual string NatOperacao { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CodMunicipio { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public int DvChave { get; set; }

        /// <summary>
        /// Recomputed on each read as ValorSeguro + ValorOutro + ValorFrete, for example 10 + 2.5 +
        /// 7.5 = 20. Since ValorFrete is virtual, a subclass override of it changes this sum too.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public float ValorAcrescimo
        {
            get { return ValorSeguro + ValorOutro + ValorFrete; }
        }

        public string Status { get; set; }

        public int TipoNF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual float ValorPis { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual float ValorCofins { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string ModeloNF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string IndicadorEmitenteNF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CNPJCPF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual string CodSituacaoNF { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string TipoOperacao { get; set; }

        
        [Coluna(NAO_MAPEADA = true)]
        public virtual int RegimeTrib { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual string SignatureAut { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string CpfPessoa { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public float ValorTotTributo { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public virtual string TipoEmissao { get; set; }

        [Coluna(NAO_MAPEADA = true)]
        public string JustContigencia { get; set; }


        #region TAG FCP - NFE V4.0.
        [Coluna(CAMPO_NFE = "vFCP")]
        public virtual float ValorFCP { get; set; }
        public virtual float ValorBCSubstTribFCP { get; set; }
        
        [Coluna(CAMPO_NFE ="vFCPST")]
        public virtual float ValorSubstTribFCP { get; set; }
        #endregion
        /// <summary>
        /// Reads the company's highest NUMNF in NFSaidaCab, cast to numeric, and adds one. COALESCE
        /// gives a company with no notes 0 + 1 = 1. Past nine digits the number wraps: a last note
        /// of 999999999 gives 1, not 1000000000.
        /// </summary>
        private  static long ProxNumNF(int codEmpresa)
        {
            long retorno = Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(NUMNF as numeric)),0)+1 from NFSaidaCab Where CodEmpresa =" + codEmpresa)));
            if (retorno > 999999999)
                retorno = 1;
            return retorno;
        }
        /// <summary>
        /// Same rule over NFeInutilizadas: it takes the highest NumFinal for the company (matched
        /// on CodLoja) among rows with ModeloNf 55. It starts at 1 the same way and also wraps to 1
        /// above 999999999.
        /// </summary>
        private  static long ProxNumInutizacao(int codEmpresa)
        {
            long retorno = Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(NumFinal as numeric)),0)+1 from NFeInutilizadas Where CodLoja =" + codEmpresa + " AND ModeloNf = 55")));
            if (retorno > 999999999)
                retorno = 1;
            return retorno;
        }

        /// <summary>
        /// Returns the larger of the two candidates, so the number clears both issued notes and
        /// inutilized ranges. For example, a last note of 120 and a range ending at 150 give 121
        /// and 151, and 151 is returned. On a tie both values are equal, so either branch yields
        /// the same text.
        /// </summary>
        public static string RetornaNumNf(int CodEmpresa)
        {
            long proxNf = ProxNumNF(CodEmpresa);
            long proxInut = ProxNumInutizacao(CodEmpresa);

            if (proxNf > proxInut)
            {
                return proxNf.ToString();
            }
            else
            {
                return proxInut.ToString();
            }
        }

        /// <summary>
        /// Returns the highest numeric SerieNF among the company's exit notes with no increment, or
        /// 0 when there are none.
        /// </summary>
        public static string SerieNota(int codEmpresa)
        {
            return Convert.ToInt64(DAL.ExecuteScalar(CommandSql.Select("SELECT COALESCE(MAX(CAST(SerieNF as numeric)),0) from NFSaidaCab Where CodEmpresa =" + codEmpresa))).ToString();
        }

        #region QUERYS
        /// <summary>
        /// Lists header columns joined to pessoa and EmpresaNf, building display labels as code + '
        /// - ' + name. It has no WHERE clause, so any filter must be appended by the caller.
        /// </summary>
        [Coluna(NAO_MAPEADA = true)]
        public string BaseQuery => @"select ChaveNFE,NumLanc,NumNF,SerieNF,DataLanc,DataEmissao,cab.Status, " +
            "CAST(emp.CodEmpresa  as varchar(max)) +' - '+emp.RazaoSocial empresa, " +
            "CAST(pes.CodPessoa  as varchar(max)) +' - '+pes.Nome pessoa, pes.CodPessoa, emp.CodEmpresa " +
            "from DETNEW..[TABELA_NOTA] cab " +
            "inner join detnew..pessoa pes on pes.CodPessoa = cab.CodPessoa " +
            "inner join detnew..EmpresaNf emp on emp.CodEmpresa = cab.CodEmpresa ";

        private static string QUERY_BASE_NFENTRADA => @"select ChaveNFE,NumLanc,NumNF,SerieNF,DataLanc,DataEmissao,case cab.Status when 'F' then 'Finalizada' else 'Aberta' END Status, " +
           "CAST(emp.CodEmpresa  as varchar(max)) +' - '+emp.RazaoSocial Empresa, " +
           "CAST(pes.CodPessoa  as varchar(max)) +' - '+pes.Nome Pessoa, pes.CodPessoa, emp.CodEmpresa,'ENTRADA' Tipo " +
           "from DETNEW..NfEntradaCab cab " +
           "inner join detnew..pessoa pes on pes.CodPessoa = cab.CodPessoa " +
           "inner join detnew..EmpresaNf emp on emp.CodEmpresa = cab.CodEmpresa " +
           "where cab.DataEmissao between @p0 and @p1 and cab.CodEmpresa = @p2 ";

        private static string QUERY_BASE_NFSAIDA => @"select ChaveNFE,NumLanc,NumNF,SerieNF,DataLanc,DataEmissao,case cab.Status when 'F' then 'Finalizada' else 'Aberta' END Status, " +
           "CAST(emp.CodEmpresa  as varchar(max)) +' - '+emp.RazaoSocial Empresa, " +
           "CAST(pes.CodPessoa  as varchar(max)) +' - '+pes.Nome Pessoa, pes.CodPessoa, emp.CodEmpresa,'SAIDA' Tipo " +
           "from DETNEW..NfSaidaCab cab " +
           "inner join detnew..pessoa pes on pes.CodPessoa = cab.CodPessoa " +
           "inner join detnew..EmpresaNf emp on emp.CodEmpresa = cab.CodEmpresa where cab.DataEmissao between @p0 and @p1 and cab.CodEmpresa = @p2 ";

        
        [Coluna(NAO_MAPEADA = true)]
        public TipoNota Tipo { get; set; }

        /// <summary>
        /// TODAS runs both queries, ENTRADA only the entry query, and any other value the exit
        /// query. The range is widened to whole days: a start at 14:30 becomes 00:00:00 of that
        /// day, and an end at 09:00 becomes 23:59:59 of its day.
        /// </summary>
        public static DataTable GetInfoNotaEntradaSaida(TipoNota tipo, DateTime inicial, DateTime final, int codEmpresa)
        {
            IDbCommand comm = DbHelper.CriarComando();
            comm.CommandText = tipo == TipoNota.TODAS ? QUERY_BASE_NFENTRADA + " UNION ALL " + QUERY_BASE_NFSAIDA :
                              (tipo == TipoNota.ENTRADA ? QUERY_BASE_NFENTRADA : QUERY_BASE_NFSAIDA);
            comm.AddParametros("@p0", new DateTime(inicial.Year, inicial.Month, inicial.Day, 0, 0, 0));
            comm.AddParametros("@p1", new DateTime(final.Year, final.Month, final.Day, 23, 59, 59));
            comm.AddParametros("@p2", codEmpresa);

            DbHelper db = new DbHelper();
            return db.GetDataTable(comm, false);
        }

        #endregion
    }
}
