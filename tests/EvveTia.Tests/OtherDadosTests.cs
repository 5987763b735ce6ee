/*
 * Most tests point the data layers at SemServidor and pass when the call fails with SqlException,
 * which shows the SQL was built and a connection attempted. The command-builder tests inspect the
 * generated text without connecting. The convênio test lays out a C:\SOLDAREN folder under a
 * temporary directory and switches the working directory, which is another reason the collection
 * runs without parallelism.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.InteropServices;
using DalviZa.Db;
using EvveTia.Classes.AcessoDados;
using EvveTia.Classes.Cadastros;
using EvveTia.Classes.Caixa;
using EvveTia.Classes.Config;
using EvveTia.Classes.Convenio;
using EvveTia.Classes.Geral;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>These tests set the data layers' static connection strings (and one the working folder): they run on their own.</summary>
    [CollectionDefinition("Other", DisableParallelization = true)]
    public class OtherColecao { }

    /// <summary>Entity CRUD and the convênio data layer, against a SQL Server port where nothing listens.</summary>
    [Collection("Other")]
    public class OtherDadosTests
    {
        /// <summary>
        /// Loopback port 1 with a two-second connect timeout, so each connection attempt fails
        /// quickly with SqlException.
        /// </summary>
        public const string SemServidor = "Data Source=127.0.0.1,1;Initial Catalog=soldarenNEW;User Id=u;Password=p;Connect Timeout=2";

        [DllImport("libc")]
        private static extern int symlink(string alvo, string nome);

        /// <summary>
        /// Sets exactly seven properties. Insert writes just these, so this object fixes both the
        /// expected column list and the seven parameters.
        /// </summary>
        private static RecImsCab Lancamento() => new RecImsCab
        {
            CodEmpresa = 1, NumLanc = 5, CodVendedor = 3, ConselhoPresc = "CRM",
            DataLanc = DateTime.Today, HoraLanc = DateTime.Now, DataPresc = DateTime.Today
        };

        [Fact]
        public void Gravar_entidades_monta_o_sql_e_chega_a_conexao()
        {
            DAL.StringConnection = SemServidor;
            DataBaseHelper.UrlBanco = SemServidor;
            // An empty item list is enough for the save to reach the connection.
            Assert.Throws<SqlException>(() => RecImsCab.GravarLanc(Lancamento(), new List<RecImsItens>()));
            Assert.Throws<SqlException>(() => Transferencia.AlterarStatusLocal(new Transferencia { CodOrigem = 1, CodDestino = 2, CodProduto = 9, Id = 1 }));
            var faixas = new System.Data.DataTable();
            faixas.Columns.Add("VendasAcimaIgual", typeof(decimal));
            faixas.Columns.Add("GeraPontos", typeof(int));
            faixas.Rows.Add(100m, 2);
            Assert.Throws<SqlException>(() => EvveTia.Classes.Beneficios.BeneficioFaixaPontuacao.GravarFaixasPontuacao(faixas.Rows, 3));
        }

        [Fact]
        public void Insert_leva_so_as_colunas_com_valor_em_ordem_de_nome()
        {
            // Columns come in alphabetical order of property name, each with a parameter of the
            // same name.
            var cmd = CommandSql.Insert(Lancamento());
            Assert.Equal("Insert Into SNGPC..RecImsCab(CodEmpresa,CodVendedor,ConselhoPresc,DataLanc,DataPresc,HoraLanc,NumLanc)" +
                         "Values(@CodEmpresa,@CodVendedor,@ConselhoPresc,@DataLanc,@DataPresc,@HoraLanc,@NumLanc)", cmd.CommandText);
            Assert.Equal(7, cmd.Parameters.Count);
        }

        [Fact]
        public void Update_grava_as_colunas_comuns_e_filtra_pela_chave()
        {
            // CodEmpresa and NumLanc are the key and go to the Where clause. The Set list follows
            // a different order from Insert's, and the text ends with a space.
            var cmd = CommandSql.Update(Lancamento());
            Assert.Equal("Update SNGPC..RecImsCab Set DataLanc=@DataLanc,HoraLanc=@HoraLanc,DataPresc=@DataPresc,ConselhoPresc=@ConselhoPresc,CodVendedor=@CodVendedor " +
                         "Where CodEmpresa = @CodEmpresa And NumLanc = @NumLanc ", cmd.CommandText);
        }

        [Fact]
        public void Detalhe_do_cupom_aceita_so_a_lista_de_excecoes_entre_aspas()
        {
            DAL.StringConnection = SemServidor;
            // The exception list has to be quoted entries of code;value. The quoted form reaches
            // SQL Server, while the bare "3;10.00" is rejected with ArgumentException.
            Assert.Throws<SqlException>(() => Pdv.DetalhaFormaPagtoCupom(1, "123", DateTime.Today, "'3;10.00','5;2.50'", "ECF1"));
            Assert.Throws<ArgumentException>(() => Pdv.DetalhaFormaPagtoCupom(1, "123", DateTime.Today, "3;10.00", "ECF1"));
        }

        [Fact]
        public void Importacao_do_txt_da_ABCFarma_mostra_a_falha_ao_gravar()
        {
            DataBaseHelper.UrlBanco = SemServidor;
            var arquivo = Path.GetTempFileName();
            // One semicolon-separated product line is enough for the import to read the file and
            // then fail when saving.
            File.WriteAllText(arquivo, "1;M;10;LAB;DIPIRONA;500MG;1;1;0;01/01/2024;;7891234567890;;N;DIPIRONA;;12,50;10,00\n");
            try { Assert.Throws<SqlException>(() => AbcFarma.GetImportarAbcFarmaTXT(arquivo)); }
            finally { File.Delete(arquivo); }
        }

        [Fact]
        public void Convenio_le_o_SitePBM_e_as_consultas_chegam_a_conexao()
        {
            // DALConvenio reads C:\SOLDAREN\SitePBM.xml, laid out below the working folder as 022's
            // config/instalar.sh does: the file opens through MONO_IOMAP, File.Exists needs the backslash name.
            var xml = "<Atualizador><Conexao>" +
                      Criptografia.EncryptPassword("Provider=SQLOLEDB.1;Data Source=127.0.0.1,1;Initial Catalog=Outra;User Id=u;Password=p;Connect Timeout=2") +
                      "</Conexao><sqlProdutos>http://127.0.0.1:1/SNGPC/ws/WsSNGPC.asmx</sqlProdutos><sqlProdCbar /><CodEmpresa>4</CodEmpresa></Atualizador>";
            var pasta = Path.Combine(Path.GetTempPath(), "evvetia-convenio-" + Guid.NewGuid().ToString("N"));
            // On Unix this creates a folder literally named "C:" with SOLDAREN inside it, below
            // pasta.
            Directory.CreateDirectory(Path.Combine(pasta, "C:/SOLDAREN"));
            File.WriteAllText(Path.Combine(pasta, "C:/SOLDAREN/SitePBM.xml"), xml);
            // A link named "C:\SOLDAREN" inside pasta. Its relative target resolves against pasta,
            // so the backslash name leads to the same folder.
            symlink("C:/SOLDAREN", Path.Combine(pasta, "C:\\SOLDAREN"));
            var antes = Directory.GetCurrentDirectory();
            // The constructor finds the file relative to the working directory, which is put back
            // in finally even if the constructor throws.
            Directory.SetCurrentDirectory(pasta);
            DALConvenio dal;
            try { dal = new DALConvenio(); }
            finally { Directory.SetCurrentDirectory(antes); }

            // CodEmpresa 4 from the file becomes the current store.
            Assert.Equal(4, dal.LojaAtual);
            // Worked case: the decrypted string loses its Provider part and its Initial Catalog of
            // Outra, and gains Initial Catalog=soldarenNEW at the end.
            Assert.Equal("Data Source=127.0.0.1,1;User Id=u;Password=p;Connect Timeout=2;Initial Catalog=soldarenNEW", DataBaseHelper.UrlBanco);
            Assert.Throws<SqlException>(() => dal.Conveniados.Buscar(7L));
            // Saving an existing member that cannot reach the database reports the failure.
            Assert.False(dal.Conveniados.Gravar(new Conveniados { CodPessoa = 7 }));
            Assert.Throws<SqlException>(() => dal.Convenio.Listar());
            Assert.Throws<SqlException>(() => dal.ComprasConvenio.BuscaCompras(7, DateTime.Today.AddDays(-30), DateTime.Today, "%"));
            Assert.Throws<SqlException>(() => dal.ComprasConvenio.BuscaAutorizacoesFaturasAnaliticaAbertasEPendentes("7"));
            string numero = null;
            Assert.Throws<SqlException>(() => dal.ComprasConvenio.GravarCompraForc(new ComprasConvenio { CodPessoa = 7, TotParc = 2, Valor = 10m }, DateTime.Today, out numero));
        }
    }
}
