/*
 * Holds the NF-e issuing settings stored per company and terminal in the NFeConfig table, and
 * reads, checks and rewrites them. Config picks the row to use: it first counts rows for the given
 * terminal and, when there are none, reads the company's terminal 0 row instead, so terminal 0
 * serves as the company-wide fallback. ExisteConfig runs the same count on its own.
 * UpdateNSURetornoSefaz changes a single column of an existing row, and Gravar replaces a whole
 * row by deleting it and inserting it again. TipoAmbiente and the certificate fields are read by
 * the event sending in NFeEventos.
 */
using System;
using System.Linq;
using System.Text;

namespace EvveTia.Classes.Notas.NFE
{
	using Classes.Config;
	using DalviZa.Db;

	[DataBase(NOME = "DETNEW..")]
    public class NFeConfig
    {
        #region Transporte
        /// <summary>
        /// Passed to ConfigWsUrls.ConfigServico together with the company's UF to pick the event
        /// web-service endpoint.
        /// </summary>
        public string TipoAmbiente { get; set; }
        public string TipoImpDanfe { get; set; }
        public string TipoEmissao { get; set; }
        public string VersaoProc { get; set; }
        public string ProcessoEmissao { get; set; }

        public string SerieCertificado { get ; set ; }

		#endregion

		#region Emissao

		public string NFeSerie { get; set; }
        public string NFeFin { get; set; }
        public string NFeVersao { get; set; }       
        public string NFeVersaoConsSit { get; set; }
        public string NFeVersaoEvento { get; set; }
        public string NFeVersaoDownload { get; set; }
        public string NFeVersaoConsDest { get; set; }

        #endregion
        public int NumBuscaRespWS { get ; set ; }
        public int IntervaloBuscaWS { get ; set ; }
        public int TimeoutWS { get ; set ; }

        public int CodEmpresa { get; set; }
        public int IdTerminal { get; set; }

        /// <summary>
        /// The certificate bytes, this password, IsA3 and SerieCertificado are passed together to
        /// CertificadoDigital.BuscaCertificado when events are signed.
        /// </summary>
        public byte[] CertificadoDigital { get; set; }
        public string SenhaCertificadoDigital { get; set; }
        public bool IsA3 { get; set; }
        /// <summary>
        /// Kept as a string and written back by UpdateNSURetornoSefaz, which does not read the row
        /// first.
        /// </summary>
        public string UltimoNsuRetSefaz { get; set; }

        public static NFeConfig Config(int codEmpresa, int idTerminal = 0)
        {
            String Comando = "Select count(*) from DETNEW..NFeConfig WHere CodEmpresa =" + codEmpresa +
                " AND IdTerminal =" + idTerminal;

            var rslt = new DalviZa.Db.DbHelper().ExecuteScalar(DalviZa.Db.DbHelper.CriarComando(Comando, 120, System.Data.CommandType.Text), false);
            // The scalar is prefixed with "0" before parsing, so a null result reads as 0 and a
            // count of 3 parses from "03" as 3.
            var cont = Convert.ToInt32("0" + rslt?.ToString())>0;

            // With no row for this terminal, the query falls back to terminal 0. This method does
            // not check that a terminal 0 row exists.
            if (!cont) idTerminal = 0;

            StringBuilder sql = new StringBuilder();
            sql.Append("Select ");
            sql.Append("TipoAmbiente,TipoImpDanfe,TipoEmissao,VersaoProc, ");
            sql.Append("SerieCertificado,NFeSerie,NFeFin, ");
            sql.Append("NFeVersao,NFeVersaoConsSit,NFeVersaoEvento, ");
            sql.Append("NFeVersaoDownload,NFeVersaoConsDest,NumBuscaRespWS, ");
            sql.Append("IntervaloBuscaWS,TimeoutWS,ProcessoEmissao, ");
            sql.Append("IdTerminal,CodEmpresa, CertificadoDigital, SenhaCertificadoDigital, IsA3, UltimoNsuRetSefaz ");
            sql.Append("From NFeConfig ");
            sql.Append("Where CodEmpresa = @codEmpresa ");
            sql.Append("And IdTerminal = @idTerminal ");

            var cmd = DbHelper.CriarComando(sql.ToString(), 120, System.Data.CommandType.Text);
            cmd.AddParametros("codEmpresa", codEmpresa);
            cmd.AddParametros("idTerminal", idTerminal);

            return new DbHelper().GetObjeto<NFeConfig>(cmd);
        }

        public static void UpdateNSURetornoSefaz(int codEmpresa, int idTerminal, string ultimoNsuRetSefaz)
        {
            var cmd =
                DbHelper.CriarComando(
                    "UPDATE DETNEW..NFeConfig SET UltimoNsuRetSefaz = @UltimoNsuRetSefaz WHERE CodEmpresa = @codEmpresa And IdTerminal = @idTerminal ",
                    120, System.Data.CommandType.Text);
            cmd.AddParametros("@codEmpresa", codEmpresa);
            cmd.AddParametros("@idTerminal", idTerminal);
            cmd.AddParametros("@UltimoNsuRetSefaz", ultimoNsuRetSefaz);

            new DbHelper().ExecuteNonQuery(cmd);
        }

        public static bool ExisteConfig(int codEmpresa, int idTerminal = 0)
        {
            String comando = "Select count(*) from DETNEW..NFeConfig WHere CodEmpresa =" + codEmpresa +
                " AND IdTerminal =" + idTerminal;

            var rslt = new DbHelper().ExecuteScalar(DbHelper.CriarComando(comando, 120, System.Data.CommandType.Text), false);
            // Uses the same "0"-prefix parsing as Config. Returns true only when the exact
            // terminal has a row; there is no fallback to terminal 0 here.
            return Convert.ToInt32("0" + rslt?.ToString()) > 0;
        }

        /// <summary>
        /// Replaces the row for the company and terminal: the existing row is deleted, then the
        /// object is inserted. Both statements run in one transaction, so a failed insert keeps
        /// the previous row.
        /// </summary>
        public static void Gravar(NFeConfig config)
        {
            DbHelper db = new DbHelper();

            // The command starts with empty text. Its parameters are bound first, and the delete
            // batch is assigned to it afterwards.
            var comando = DbHelper.CriarComando("", 120, System.Data.CommandType.Text);

            StringBuilder sql = new StringBuilder();
            sql.Append("Begin ");
            // The delete runs only when a row exists for the pair, so saving a new
            // company/terminal pair just inserts.
            sql.Append("  If((Select Count(*) From NFeConfig Where CodEmpresa = @CodEmpresa And IdTerminal = @IdTerminal ) > 0)");
            sql.Append("  Delete From NFeConfig Where CodEmpresa = @CodEmpresa And IdTerminal = @IdTerminal ");
            sql.Append("End ");
            comando.AddParametros("@CodEmpresa", config.CodEmpresa);
            comando.AddParametros("@IdTerminal", config.IdTerminal);

            comando.CommandText = sql.ToString();

            // The delete is listed before the insert built from the object's own properties. This
            // makes the new row replace the old one for the same CodEmpresa and IdTerminal instead
            // of being added beside it.
            db.ExecuteNonQueryListaComandos(new[] { comando, config.GerarComando(DalviZa.Db.eTipoPersistencia.Inserir) }, DalviZa.Db.eTipoReplicacao.Nenhum);
        }
    }
}
