using System;
using DalviZa.Db;

namespace EvveTia.Classes.Convenio
{
    /// <summary>A purchase (authorisation) of a convênio member, a row of Historico..ComprasConvenio.</summary>
    [DataBase(NOME = "Historico..", TABELA = "ComprasConvenio")]
    public class ComprasConvenio
    {
        private readonly DALConvenio dal;

        public ComprasConvenio() { }

        public ComprasConvenio(DALConvenio dal) { this.dal = dal; }

        [Coluna(CHAVE_PRIMARIA = true)]
        public int Autorizacao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public int CodPessoa { get; set; }
        public int Terminal { get; set; }
        public DateTime Data { get; set; }
        public DateTime DataVencimento { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int Parcela { get; set; }
        public int TotParc { get; set; }
        public decimal Valor { get; set; }
        public string Status { get; set; }
        public int Loja { get; set; }

        /// <summary>The next authorisation number (highest so far plus one).</summary>
        public static int ProxAutorizacao()
        {
            return Convert.ToInt32(new DbHelper().ExecuteScalar(DbHelper.CriarComando(
                "SELECT COALESCE(MAX(Autorizacao),0)+1 FROM Historico..ComprasConvenio")));
        }

        /// <summary>Sets Conveniados.Compras of the member to the sum of their open purchases (status A or P).</summary>
        public static void AtualizaSaldoConveniado(int codPessoa)
        {
            var cmd = DbHelper.CriarComando("UPDATE DETNEW..Conveniados SET Compras = (SELECT COALESCE(SUM(Valor),0) " +
                "FROM Historico..ComprasConvenio WHERE CodPessoa = @cod AND Status IN ('A','P')) WHERE CodPessoa = @cod");
            cmd.AddParametros("@cod", codPessoa);
            new DbHelper().ExecuteNonQuery(cmd);
        }
    }
}
