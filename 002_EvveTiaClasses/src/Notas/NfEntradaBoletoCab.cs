/*
 * Maps a boleto header row keyed by launch number, company, NF-e key and invoice number, and
 * offers an existence check, an insert and a delete. The insert either runs with mandatory
 * replication to the current store or only hands back the insert command for the caller to run.
 * The delete takes its key values from an NfEntradaCab rather than from a header object.
 */
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using DalviZa;
using DalviZa.Db;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "DETNEW..")]
    public class NfEntradaBoletoCab
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public long NumLanc { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string ChaveNFE { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public string NumNF { get; set; }

        /// <summary>
        /// Existence is decided by the shared Gerenciador from the object's key values.
        /// </summary>
        public static bool ExistBoletoCab(NfEntradaBoletoCab boletoCab)
        {
            return AcessoDados.Gerenciador.ExistsForeignKey(boletoCab);
        }

        /// <summary>
        /// With executeCommand false nothing is written and the caller gets an insert command to
        /// run itself. With true the insert runs, and a newly generated command is still returned.
        /// </summary>
        public static IDbCommand AddBoletoCab(NfEntradaBoletoCab boletoCab,bool executeCommand = true)
        {
            var sql = new DbHelper();
            if(executeCommand)
                sql.ExecuteNonQueryObjeto(boletoCab, eTipoPersistencia.Inserir, eTipoReplicacao.Obrigatorio, new int[] { GerenciadorStatico.NumeroLoja },true);

            return boletoCab.GerarComando(eTipoPersistencia.Inserir);
        }

        /// <summary>
        /// Removes only the header row whose four key values all match the invoice header passed
        /// in.
        /// </summary>
        public static void DeleteCabBoletoNF(NfEntradaCab nfCab)
        {
            var sqlCmd = new StringBuilder();
            sqlCmd.Append("Delete From SoldarenNEW..NfEntradaBoletoCab ");
            sqlCmd.Append("Where NumLanc = @1 ");
            sqlCmd.Append("And CodEmpresa = @2 ");
            sqlCmd.Append("And NumNF = @3 ");
            sqlCmd.Append("And ChaveNfe = @4 ");
            var cmd = DbHelper.CriarComando(sqlCmd.ToString());
            cmd.AddParametros("@1", nfCab.NumLanc);
            cmd.AddParametros("@2", nfCab.CodEmpresa);
            cmd.AddParametros("@3", nfCab.NumNF);
            cmd.AddParametros("@4", nfCab.ChaveNFE);
            new DbHelper().ExecuteNonQuery(cmd, eTipoReplicacao.Obrigatorio, new[] { GerenciadorStatico.NumeroLoja });
        }
    }
}
