/*
 * Holds the carrier data of an incoming invoice, mapped to the NFEntradaTransporte table in
 * DETNEW. Some properties carry NF-e XML field names through Coluna. Three static helpers work on
 * rows found by invoice key. FindCodPessoa reads a person code. FreteValor reads the freight
 * value. UpdateValorFrete builds, but does not run, a parameterised update of that value.
 */
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Config;
using DalviZa.Db;
using System;
using System.Data;
using System.Text;

namespace EvveTia.Classes.Notas
{
    [DataBase(NOME = "DETNEW..")]
    public class NFEntradaTransporte
    {
        public int CodEmpresa { get; set; }
        public Int64 CodPessoa { get; set; }
        public string ChaveNFE { get; set; }
        public string ModFrete { get; set; }

        [Coluna(CAMPO_NFE = "CNPJ")]
        public string CNPJ { get; set; }

        [Coluna(CAMPO_NFE = "xNome")]
        public string NomeTransportadora { get; set; }

        [Coluna(CAMPO_NFE = "IE")]
        public string InscricaoEstadual { get; set; }

        [Coluna(CAMPO_NFE = "xEnder")]
        public string Endereco { get; set; }

        [Coluna(CAMPO_NFE = "xMun")]
        public string Municipio { get; set; }

        [Coluna(CAMPO_NFE = "UF")]
        public string UF { get; set; }

        public Int64 NumLanc { get; set; }
        public decimal ValorFrete { get; set; }

        /// <summary>
        /// Strings start empty and ModFrete starts at "0", so a new instance has no null text
        /// fields. CodPessoa keeps its default of 0.
        /// </summary>
        public NFEntradaTransporte()
        {
            CodEmpresa = 0;
            NumLanc = 0;
            ChaveNFE = string.Empty;
            ModFrete = "0";
            CNPJ = string.Empty;
            NomeTransportadora = string.Empty;
            InscricaoEstadual = string.Empty;
            Endereco = string.Empty;
            Municipio = string.Empty;
            UF = string.Empty;
            ValorFrete = 0.0M;
        }

        /// <summary>
        /// Takes the largest CodPessoa among rows with this key, and IsNull makes it 0 when none
        /// match. A null key is sent as an empty string, so it only matches rows whose key is
        /// empty.
        /// </summary>
        public static int FindCodPessoa(string chaveNFe)
        {
            var cm = CommandSql.Select("SELECT Isnull(Max(CodPessoa),0)  from NFEntradaTransporte Where ChaveNFE = @chaveNFe");
            cm.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe ?? string.Empty));
            return Convert.ToInt32(DAL.ExecuteScalar(cm));
        }

        /// <summary>
        /// Only returns the command, so the caller must execute it. It updates every row with that
        /// key. Unlike FindCodPessoa, a null key is passed through unchanged.
        /// </summary>
        public static IDbCommand UpdateValorFrete(decimal valorFrete, string chaveNFe)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Update NFEntradaTransporte Set ");
            sql.Append("ValorFrete = @valorFrete ");
            sql.Append("Where ChaveNFe = @chaveNFe ");
            var cm = DalviZa.Db.DbHelper.CriarComando(sql.ToString(), 120, CommandType.Text);
            cm.AddParametros("@valorFrete", valorFrete);
            cm.AddParametros("@chaveNFe", chaveNFe);
            return cm;
        }

        /// <summary>
        /// IsNull turns a stored NULL freight into 0. If the DAL returns null when no row matches,
        /// Convert.ToDecimal also yields 0.
        /// </summary>
        public static decimal FreteValor(string chaveNFe)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("Select Isnull(ValorFrete,0) ");
            sql.Append("From NFEntradaTransporte ");
            sql.Append("Where ChaveNFe = @chaveNFe ");

            var cm = DAL.ObjectCommand();
            cm.CommandText = sql.ToString();
            cm.Parameters.Add(DAL.ObjectParameter("@chaveNFe", chaveNFe));
            return Convert.ToDecimal(DAL.ExecuteScalar(cm));

        }
    }
}
