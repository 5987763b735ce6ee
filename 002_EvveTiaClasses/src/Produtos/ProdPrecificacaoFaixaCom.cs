/*
 * Maps commission values per price range, keyed by pricing code and Faixa. Buscar lists every row
 * through Gerenciador. Delete does not touch the database itself; it returns a command for the
 * caller to run.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using DalviZa.Mensagens;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacaoFaixaCom
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPrecificacao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public float Faixa { get; set; }
        public float Comissao { get; set; }


        public static List<ProdPrecificacaoFaixaCom> Buscar()
        {
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodPrecificacao,Faixa,Comissao ");
            SbSql.Append("From DETNEW..ProdPrecificacaoFaixaCom ");

            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            return Gerenciador.ListT<ProdPrecificacaoFaixaCom>(Cmd);
        }
        /// <summary>
        /// Produces "DELETE ... WHERE CodPrecificacao = 12" for code 12, which removes every range
        /// of that pricing code once the caller executes it.
        /// </summary>
        public static IDbCommand Delete(int CodPrecificacao)
        {
            return DbHelper.CriarComando("DELETE FROM DETNEW..ProdPrecificacaoFaixaCom WHERE CodPrecificacao = " + CodPrecificacao.ToString());
        }

    }
}
