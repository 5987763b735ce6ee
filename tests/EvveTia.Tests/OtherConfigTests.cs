/*
 * Three independent checks: cutting a label description into lines of at most 20 characters,
 * adding and then rewriting a key in the program's XML configuration file, and reading back the
 * XML that the recharge error reply writes.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;
using EvveTia.Classes.Config;
using EvveTia.Classes.Recarga;
using Xunit;

namespace EvveTia.Tests
{
    /// <summary>002's configuration helpers: the program's XmlConfigProg.xml and the label text splitter; the recharge error reply's XML.</summary>
    public class OtherConfigTests
    {
        [Fact]
        public void QuebrarFrase_corta_a_descricao_da_etiqueta_em_linhas_de_ate_20()
        {
            // After "SUSP" is cut, the rest starts with a space and its next word runs past the limit.
            var linhas = Function.QuebrarFrase("SUSP AMOXICILINA+CLAVULANATO 250MG", 20, null);
            // Worked case: the second piece is " AMOXICILINA+CLAVULA", which is 20 characters
            // counting the leading space, so the word is cut after 19 letters. Trim removes the
            // space, and empty pieces are filtered out.
            Assert.Equal(new[] { "SUSP", "AMOXICILINA+CLAVULA", "NATO 250MG" },
                         linhas.Select(l => l.Trim()).Where(l => l.Length > 0));
        }

        [Fact]
        public void AlterarChave_grava_a_chave_pedida_e_o_arquivo_continua_legivel()
        {
            string pasta = Path.Combine(Path.GetTempPath(), "xmlconfigprog-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(pasta);
            // The path is static, so it is restored in finally for the tests that follow, even
            // when an assertion fails.
            string antes = PaginaWeb.stringPathXmlConfig;
            PaginaWeb.stringPathXmlConfig = Path.Combine(pasta, "XmlConfigProg.xml");
            try
            {
                File.WriteAllText(PaginaWeb.stringPathXmlConfig,
                    "<Root>\n<ConfigGeral>\n<CodEmpresa>1</CodEmpresa>\n<CodTerminal>2</CodTerminal>\n<VersaoAtual>300</VersaoAtual>\n</ConfigGeral>\n</Root>\n");

                // The first call adds the key, the second rewrites it in place.
                PaginaWeb.AlterarChave("UrlWsPbm", "http://127.0.0.1/ws?loja=1&terminal=2");
                PaginaWeb.AlterarChave("UrlWsPbm", "http://127.0.0.1/ws?loja=1&terminal=3");

                var xml = XDocument.Load(PaginaWeb.stringPathXmlConfig);
                // The ampersand in the URL comes back as a plain character after the trip through
                // the file.
                Assert.Equal("http://127.0.0.1/ws?loja=1&terminal=3", xml.XPathSelectElement("Root/ConfigGeral/UrlWsPbm").Value);
                // VersaoAtual still reads 300 through GetPageGeral, so the two writes left the
                // other elements in place.
                Assert.Equal("300", PaginaWeb.GetPageGeral().ValorGen);
            }
            finally
            {
                PaginaWeb.stringPathXmlConfig = antes;
                Directory.Delete(pasta, true);
            }
        }

        [Fact]
        public void CellcardRErro_le_o_xml_que_ele_mesmo_grava()
        {
            var lido = cellcardRErro.Deserialize(new cellcardRErro { codigo = "12", mensagem = "Saldo insuficiente" }.Serialize());
            Assert.Equal("12", lido.codigo);
            Assert.Equal("Saldo insuficiente", lido.mensagem);
        }
    }
}
