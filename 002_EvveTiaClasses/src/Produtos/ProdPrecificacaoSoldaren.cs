/*
 * Maps per-company pricing settings for each pricing code. The settings are a discount, an
 * additional discount, a maximum discount, an overprice and two flags that start as true on new
 * objects. The two Buscar overloads run the same select, one limited to a single company. Delete
 * returns a command for the caller to run rather than executing it.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using EvveTia.Classes.AcessoDados;
using DalviZa.Db;
using EvveTia.Classes.Geral;
using EvveTia.Classes.Config;
using DalviZa.Mensagens;

namespace EvveTia.Classes.Produtos
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdPrecificacaoSoldaren
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodPrecificacao { get; set; }
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodEmpresa { get; set; }
        public float Desconto { get; set; }
        public float descadic { get; set; }
        public float DescMax { get; set; }
        public float Overprice { get; set; }
        public bool PermiteAtualizarPrecoFabrica { get; set; } = true;
        public bool PermiteAtualizarPrecoMaximo { get; set; } = true;

        public static List<ProdPrecificacaoSoldaren> Buscar(int loja)
        {
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodEmpresa, CodPrecificacao, Desconto, descadic, DescMax, Overprice,PermiteAtualizarPrecoMaximo, PermiteAtualizarPrecoFabrica ");
            // The company code is written into the text, so loja 4 gives "where CodEmpresa = 4".
            SbSql.Append(string.Format("From ProdPrecificacaoSoldaren where CodEmpresa = {0}", loja));

            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            return Gerenciador.ListT<ProdPrecificacaoSoldaren>(Cmd);
        }
        public static List<ProdPrecificacaoSoldaren> Buscar()
        {
            StringBuilder SbSql = new StringBuilder();
            SbSql.Append("Select CodEmpresa, CodPrecificacao, Desconto, descadic, DescMax, Overprice,PermiteAtualizarPrecoMaximo, PermiteAtualizarPrecoFabrica ");
            SbSql.Append("From ProdPrecificacaoSoldaren ");

            IDbCommand Cmd = DAL.ObjectCommand();
            Cmd.CommandText = SbSql.ToString();
            return Gerenciador.ListT<ProdPrecificacaoSoldaren>(Cmd);
        }
        /// <summary>
        /// The command removes the pricing code's rows for every company, and precificacao must not
        /// be null since its CodPrecificacao is read.
        /// </summary>
        public static IDbCommand Delete(ProdPrecificacao precificacao)
        {
            return DbHelper.CriarComando("Delete From DETNEW..ProdPrecificacaoSoldaren Where CodPrecificacao = " + precificacao.CodPrecificacao.ToString());
        }

    }
}
