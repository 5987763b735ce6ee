/*
 * Checks how GerarComando turns an attributed class into parameterized INSERT, UPDATE, DELETE and
 * update-or-insert commands. The table name is the database prefix followed by the class name, a
 * renamed column uses its NOME, and the key column goes into WHERE. An unmapped property never
 * appears, and a NAO_ATUALIZA_NULO column is left out of an UPDATE while its value is null.
 */
using System.Data;
using System.Linq;
using DalviZa.Db;
using Xunit;

namespace DalviZaTests
{
    [DataBase(NOME = "DETNEW..")]
    public class ProdTeste
    {
        [Coluna(CHAVE_PRIMARIA = true)]
        public int CodProduto { get; set; }
        public string Descricao { get; set; }
        [Coluna(NOME = "Preco_Venda")]
        public decimal? Preco { get; set; }
        [Coluna(NAO_MAPEADA = true)]
        public string Calculado { get; set; }
        [Coluna(NAO_ATUALIZA_NULO = true)]
        public int? CodGrupo { get; set; }
    }

    public class DataBaseExtensoesTests
    {
        /// <summary>
        /// CodGrupo stays null, which is what drops it from the UPDATE; the apostrophe in Descricao
        /// travels as a parameter value, not as SQL text.
        /// </summary>
        private static readonly ProdTeste Prod = new ProdTeste { CodProduto = 7, Descricao = "A'B", Preco = 1.5m, Calculado = "x" };

        private static object Param(IDbCommand cmd, string nome) => ((IDataParameter)cmd.Parameters[nome]).Value;

        [Fact]
        public void Insert_usa_parametros_e_ignora_nao_mapeada()
        {
            var cmd = Prod.GerarComando(eTipoPersistencia.Inserir);
            // Calculado is absent, and CodGrupo is inserted even though it is null.
            Assert.Equal("INSERT INTO DETNEW..ProdTeste (CodProduto, Descricao, Preco_Venda, CodGrupo) VALUES (@CodProduto, @Descricao, @Preco_Venda, @CodGrupo)", cmd.CommandText);
            Assert.Equal("A'B", Param(cmd, "@Descricao"));
        }

        [Fact]
        public void Update_altera_nao_chaves_pela_chave_sem_nulos_marcados()
        {
            var cmd = Prod.GerarComando(eTipoPersistencia.UPDATE);
            // CodProduto moves into WHERE, and CodGrupo is left out because it is null.
            Assert.Equal("UPDATE DETNEW..ProdTeste SET Descricao = @Descricao, Preco_Venda = @Preco_Venda WHERE CodProduto = @CodProduto", cmd.CommandText);
            Assert.Equal(7, Param(cmd, "@CodProduto"));
        }

        [Fact]
        public void Delete_usa_so_a_chave()
        {
            var cmd = Prod.GerarComando(eTipoPersistencia.EXCLUIR);
            Assert.Equal("DELETE FROM DETNEW..ProdTeste WHERE CodProduto = @CodProduto", cmd.CommandText);
            // Only the key parameter is added.
            Assert.Single(cmd.Parameters);
        }

        [Fact]
        public void Select_le_colunas_mapeadas_e_banco()
        {
            // GetFields yields the column names after renaming, in property order, without the
            // unmapped one.
            Assert.Equal(new[] { "CodProduto", "Descricao", "Preco_Venda", "CodGrupo" }, Prod.GetFields().Select(c => c.NOME));
            Assert.Equal("DETNEW..", DataBaseExtensoes.GetDatabaseName<ProdTeste>());
        }

        [Fact]
        public void Valor_nulo_vira_DBNull()
        {
            var cmd = new ProdTeste { CodProduto = 1 }.GerarComando(eTipoPersistencia.Inserir);
            // A null property becomes DBNull.Value in its parameter.
            Assert.Equal(System.DBNull.Value, Param(cmd, "@Preco_Venda"));
        }

        [Fact]
        public void Inserir_ou_atualizar_insere_quando_nada_foi_alterado()
        {
            var cmd = Prod.GerarComando(eTipoPersistencia.PersisteInserirAtualizar);
            Assert.StartsWith("UPDATE DETNEW..ProdTeste SET", cmd.CommandText);
            // The UPDATE runs first, and the INSERT runs only when the UPDATE touched no row.
            Assert.Contains("; IF @@ROWCOUNT = 0 INSERT INTO DETNEW..ProdTeste", cmd.CommandText);
            // Four parameters serve both statements: each of the four mapped columns is added
            // once.
            Assert.Equal(4, cmd.Parameters.Count);
        }

        [Fact]
        public void Grafias_de_mesmo_sentido_tem_mesmo_valor()
        {
            // Different spellings of one operation compare as equal values.
            Assert.Equal(eTipoPersistencia.INSERIR, eTipoPersistencia.Insert);
            Assert.Equal(eTipoReplicacao.NAO_REPLICA, eTipoReplicacao.Nenhum);
            Assert.NotEqual(eTipoReplicacao.NAO_REPLICA, eTipoReplicacao.REPLICAR);
        }
    }
}
