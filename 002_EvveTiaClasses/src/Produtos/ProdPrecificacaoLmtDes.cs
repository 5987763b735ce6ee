/*
 * Tracks a monthly discount allowance per company: LimiteDes is the limit, LimiteUti the amount
 * used and DataUltDes the date of last use. Buscar first inserts zeroed rows for companies that
 * lack one, then lists all rows. SolicitaCredito resets the used amount when a new month begins,
 * compares the request with what remains, and either shows a blocking message and refuses or adds
 * the request to LimiteUti. Gravar writes new limits only.
 */
using System;
using System.Collections.Generic;
using System.Data;
using DalviZa.Db;
using System.Text;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;
using DalviZa.Mensagens;

namespace EvveTia.Classes.Produtos
{

    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacaoLmtDes
    {

        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public float LimiteDes { get; set; }
        public float LimiteUti { get; set; }
        public DateTime DataUltDes { get; set; }

        public Boolean Existe(int CodEmpresa)
        {
            // Prefixing "0" turns a null scalar into "0", so a company with no row counts as not
            // existing; "150" becomes "0150", which reads as 150, and the result is true only for
            // a limit above 0.
            double valor= Convert.ToDouble("0" + new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select LimiteDes from DETNEW..ProdPrecificacaoLmtDes Where CodEmpresa ="+CodEmpresa.ToString()),false)?.ToString());
            return (valor > 0);
        }

        public List<ProdPrecificacaoLmtDes> Buscar()
        {
            // Each EmpresaNf company not yet present gets a row with limit 0, used 0 and the
            // current date, so the list covers all companies.
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("INSERT INTO DETNEW..ProdPrecificacaoLmtDes(CodEmpresa,LimiteDes,LimiteUti,DataUltDes) SELECT CodEmpresa,0,0,getdate() from DETNEW..EMPRESANF WHERE CodEmpresa not in(Select CodEmpresa FROM  DETNEW..ProdPrecificacaoLmtDes)"), eTipoReplicacao.INSERT, null, true);
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodEmpresa,LimiteDes, LimiteUti,DataUltDes ");
            SbSql.Append("From  DETNEW..ProdPrecificacaoLmtDes ");
            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            return Gerenciador.ListT<ProdPrecificacaoLmtDes>(Cmd);
        }

        public bool SolicitaCredito(int CodEmpresa, decimal Valor)
        {
            // Used is reset on the first request made in a new month, whatever the day.
            {
                DateTime dataUltDes = Convert.ToDateTime(new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select DataUltDes from DETNEW..ProdPrecificacaoLmtDes Where CodEmpresa =" + CodEmpresa.ToString()),false));
                // Last use in month 12 with the request in month 1 fails the month test, but the
                // lower year still triggers the reset.
                if (dataUltDes.Month < DateTime.Now.Month || dataUltDes.Year < DateTime.Now.Year)
                {
                    new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..ProdPrecificacaoLmtDes set DataUltDes = getdate(),LimiteUti = 0 WHere CodEmpresa = " + CodEmpresa.ToString()), eTipoReplicacao.UPDATE, new int[] { CodEmpresa }, true);
                }
            }
          
            // A limit of 500 with 320 used gives "0180.00", which reads as 180; a negative
            // remainder like "-20.00" becomes "0-20.00", and the Replace turns it back into
            // "-20.00".
            Decimal valor= Convert.ToDecimal(("0" + new DbHelper().ExecuteScalar(DbHelper.CriarComando("Select (LimiteDes - LimiteUti) from DETNEW..ProdPrecificacaoLmtDes Where CodEmpresa =" + CodEmpresa.ToString()), false)?.ToString()).Replace("0-", "-"));
            // Only a request larger than the remainder is refused; an equal amount is granted.
            if (valor < Valor)
            {
                Geral.Geral.Message.Show("Desconto excede o limite mensal para a sua loja! Valor Restante R$ "+ valor.ToString("F"),TipoMensagem.Bloqueio);
                return false;
            }

            // Valor is written with two decimals and a dot, so 12,5 becomes 12.50; updating
            // DataUltDes as well stops the next call in the same month from resetting the used
            // amount.
            new DbHelper().ExecuteNonQuery(DbHelper.CriarComando("UPDATE DETNEW..ProdPrecificacaoLmtDes set DataUltDes = getdate(),LimiteUti =(LimiteUti + " + (Valor).ToString("F").Replace(",", ".") + ") WHere CodEmpresa = " + CodEmpresa.ToString()), eTipoReplicacao.UPDATE, new int[] { CodEmpresa }, true);
            return true;
        }


        public void Gravar(List<ProdPrecificacaoLmtDes> lstLmt)
        {
            StringBuilder SbSql = new StringBuilder();
            foreach (ProdPrecificacaoLmtDes x in lstLmt)
            {
                 // Only LimiteDes is written, so the used amount and the date stay as they are.
                 SbSql.Append("UPDATE DETNEW..ProdPrecificacaoLmtDes SET LimiteDes =" + Convert.ToDouble(x.LimiteDes).ToString("F").Replace(",", ".") + " WHERE Codempresa =" + x.CodEmpresa.ToString() + ";");
            }
            // An empty list sends nothing to the database.
            if (SbSql.Length > 0)
            {
                new DbHelper().ExecuteNonQuery(DbHelper.CriarComando(SbSql.ToString(),120), eTipoReplicacao.INSERT, null, true);
            }
        }
    }
}
