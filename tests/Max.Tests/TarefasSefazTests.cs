using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Threading.Tasks;
using EvveTia.Classes.AcessoDados;
using Max.Desktop.Dados;
using Max.Desktop.Forms;
using Max.Desktop.Processos;
using Max.Desktop.Utils;
using NFeLib.NFE.Utils;
using NFeLib.NFE.WebServices;
using Xunit;

namespace Max.Tests
{
    /// <summary>The loop's jobs against the tax authority's stand-in on 127.0.0.1.</summary>
    public class TarefasSefazTests
    {
        /// <summary>
        /// Default namespace given to every fixture root: nfeProc, retDistDFeInt, resNFe and
        /// retEnvEvento.
        /// </summary>
        private const string Ns = "http://www.portalfiscal.inf.br/nfe";
        /// <summary>
        /// Chave1 is used for the summary document and the event test; Chave2 is used for the full
        /// processed note.
        /// </summary>
        private const string Chave1 = "35240311222333000181550010000000011000000010";
        private const string Chave2 = "35240311222333000181550010000000021000000020";

        public TarefasSefazTests() => Ambiente.Iniciar();

        private static string Zip(string xml)
        {
            var saida = new MemoryStream();
            // The GZipStream must be disposed before ToArray runs, so that its final block is
            // written into saida. ToArray still works after disposal closes the MemoryStream.
            using (var gz = new GZipStream(saida, CompressionMode.Compress)) { var b = Encoding.UTF8.GetBytes(xml); gz.Write(b, 0, b.Length); }
            return Convert.ToBase64String(saida.ToArray());
        }

        /// <summary>
        /// Processed note for the given key, with emitter CNPJ 11222333000181, IE 123, vNF 10.50
        /// and dhEmi in March 2024. The CPF test rewrites the CNPJ element, and the download test
        /// expects the saved file under a 03-2024 folder.
        /// </summary>
        private static string ProcNFe(string chave) =>
            $"<nfeProc versao=\"4.00\" xmlns=\"{Ns}\"><NFe><infNFe Id=\"NFe{chave}\" versao=\"4.00\"><ide><tpNF>1</tpNF><dhEmi>2024-03-15T10:00:00-03:00</dhEmi></ide>" +
            "<emit><CNPJ>11222333000181</CNPJ><xNome>Fornecedor</xNome><IE>123</IE></emit><total><ICMSTot><vNF>10.50</vNF></ICMSTot></total></infNFe></NFe>" +
            $"<protNFe versao=\"4.00\"><infProt><chNFe>{chave}</chNFe><dhRecbto>2024-03-15T10:05:00-03:00</dhRecbto><digVal>abc=</digVal></infProt></protNFe></nfeProc>";

        /// <summary>
        /// cStat is 138 when documents are passed and 137 when none are; maxNSU is fixed at 2. The
        /// root starts with "&lt;retDistDFeInt", so SefazLocal wraps it in the distribution
        /// service's response element.
        /// </summary>
        private static string Lote(string ultNSU, params string[] docs) =>
            $"<retDistDFeInt versao=\"1.01\" xmlns=\"{Ns}\"><tpAmb>2</tpAmb><verAplic>1</verAplic><cStat>{(docs.Length > 0 ? "138" : "137")}</cStat><xMotivo>ok</xMotivo>" +
            $"<dhResp>2024-03-15T10:10:00-03:00</dhResp><ultNSU>{ultNSU}</ultNSU><maxNSU>000000000000002</maxNSU>" + (docs.Length > 0 ? "<loteDistDFeInt>" + string.Concat(docs) + "</loteDistDFeInt>" : "") + "</retDistDFeInt>";

        /// <summary>
        /// Download and event parameters: CNPJ 99888777000166, UF SP, environment 2, and a
        /// certificate valid from yesterday for a year, loaded with "123".
        /// </summary>
        private static ParamDowXmlNFe Parametros(string chave) => new ParamDowXmlNFe
        {
            ChaveNFe = chave, CnpjEmpresa = "99888777000166", CodigoUf = "SP", TipoAmbiente = "2",
            CertificadoDigital = Util.ValidaArquivoCertDigital(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)), "123")
        };

        /// <summary>
        /// The first request gets a summary at NSU 1 and a full note at NSU 2, and the next request
        /// gets an empty batch at NSU 2. So Importar must send exactly two requests, the second
        /// resuming from NSU 2. Gravar is expected to raise SqlException.
        /// </summary>
        [Fact]
        public void ConsultaPorNSU_LeResumosENotasEGravacaoChegaAoSqlServer()
        {
            ConfigGeralTests.Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            // Summary of Chave1 carrying the same emitter, value and dates as ProcNFe.
            var res = $"<resNFe versao=\"1.01\" xmlns=\"{Ns}\"><chNFe>{Chave1}</chNFe><CNPJ>11222333000181</CNPJ><xNome>Fornecedor</xNome><IE>123</IE>" +
                "<dhEmi>2024-03-15T10:00:00-03:00</dhEmi><tpNF>1</tpNF><vNF>10.50</vNF><digVal>abc=</digVal><dhRecbto>2024-03-15T10:05:00-03:00</dhRecbto><nProt>1</nProt><cSitNFe>1</cSitNFe></resNFe>";
            var param = Parametrizacao.Consulta();
            // The branch is chosen by the ultNSU text in the request body, not by a request count.
            using (var sefaz = new SefazLocal(p => p.Contains("<ultNSU>000000000000000</ultNSU>")
                ? Lote("000000000000002", $"<docZip NSU=\"000000000000001\" schema=\"resNFe_v1.01.xsd\">{Zip(res)}</docZip>", $"<docZip NSU=\"000000000000002\" schema=\"procNFe_v4.00.xsd\">{Zip(ProcNFe(Chave2))}</docZip>")
                : Lote("000000000000002")))
            {
                var importar = new ImportarNFeDestinadas(param, Util.ValidaArquivoCertDigital(param.CertDig, param.SenhaCertDig), param.UltimoNsuRetSefaz);
                importar.Importar();

                // An empty GetErros string means no step recorded a failure.
                Assert.Equal("", importar.GetErros);
                Assert.Equal(2, sefaz.Pedidos.Count);
                // The first request must carry distDFeInt inside nfeDistDFeInteresse/nfeDadosMsg.
                Assert.Contains("<nfeDistDFeInteresse xmlns=\"http://www.portalfiscal.inf.br/nfe/wsdl/NFeDistribuicaoDFe\"><nfeDadosMsg><distDFeInt", sefaz.Pedidos[0]);
                Assert.Contains("<ultNSU>000000000000002</ultNSU>", sefaz.Pedidos[1]);
                // The summary and the full note both become entries, in the order of their docZip
                // elements.
                Assert.Equal(new[] { Chave1, Chave2 }, importar.ListaNFeDest.ConvertAll(n => n.chNFe));
                // 10.50 from the vNF element of the second entry, read as a decimal.
                Assert.Equal(10.50m, importar.ListaNFeDest[1].vNF);
                Assert.Equal("000000000000002", importar.GetUltimoNsuRetornado);
                Assert.Throws<System.Data.SqlClient.SqlException>(() => new NotaDestinadaServico(1).Gravar(importar.ListaNFeDest, "NAO"));
            }
        }

        [Fact]
        public void ConsultaPorNSU_SemServicoAvisaEDocZipIlegivelEPulado()
        {
            ConfigGeralTests.Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            var param = Parametrizacao.Consulta();
            var cert = Util.ValidaArquivoCertDigital(param.CertDig, param.SenhaCertDig);
            var semServico = new ImportarNFeDestinadas(param, cert, param.UltimoNsuRetSefaz);
            semServico.Importar();
            Assert.StartsWith("Erro de Comunicação", semServico.GetErros);

            using (new SefazLocal(p => p.Contains("<ultNSU>000000000000000</ultNSU>")
                ? Lote("000000000000001", "<docZip NSU=\"000000000000001\" schema=\"resNFe_v1.01.xsd\">AAAA</docZip>") : Lote("000000000000001")))
            {
                var importar = new ImportarNFeDestinadas(param, cert, param.UltimoNsuRetSefaz);
                importar.Importar();
                Assert.Empty(importar.ListaNFeDest);
                Assert.Equal("000000000000001", importar.GetUltimoNsuRetornado);
            }
        }

        [Fact]
        public void ConsultaPorNSU_NotaDeEmitenteComCpfEntraNaLista()
        {
            ConfigGeralTests.Parametrizar(Ambiente.Certificado(DateTime.Now.AddDays(-1), DateTime.Now.AddYears(1)));
            var param = Parametrizacao.Consulta();
            // Replaces the emitter's CNPJ element with a CPF element; everything else in the note
            // stays as ProcNFe built it.
            var nota = ProcNFe(Chave2).Replace("<CNPJ>11222333000181</CNPJ>", "<CPF>12345678909</CPF>");
            using (new SefazLocal(p => p.Contains("<ultNSU>000000000000000</ultNSU>")
                ? Lote("000000000000002", $"<docZip NSU=\"000000000000002\" schema=\"procNFe_v4.00.xsd\">{Zip(nota)}</docZip>") : Lote("000000000000002")))
            {
                var importar = new ImportarNFeDestinadas(param, Util.ValidaArquivoCertDigital(param.CertDig, param.SenhaCertDig), param.UltimoNsuRetSefaz);
                importar.Importar();
                var lida = Assert.Single(importar.ListaNFeDest);
                Assert.Equal(Chave2, lida.chNFe);
                // IE is read from the emitter block even though the emitter has no CNPJ.
                Assert.Equal("123", lida.IE);
                Assert.Equal("000000000000002", importar.GetUltimoNsuRetornado);
            }
        }

        [Fact]
        public void DownloadXml_CarregaCadastrosNoSqlServerESalvaANotaBaixadaNaPastaDoMes()
        {
            var frm = new FrmDownloadXmlNFe();
            ((Task)Ambiente.Chamar(frm, "DownloadXml", new List<string> { Chave2 }, "Banco de Dados")).Wait();
            var cmd = PersistenciaDbLocal.ObjectCommand("Select Texto From LogErros Where Documento = @Documento");
            cmd.Parameters.Add(PersistenciaDbLocal.ObjectParameter("@Documento", "DownloadCarregarCad"));
            // At least one LogErros row must exist under the document name DownloadCarregarCad.
            Assert.NotEmpty(PersistenciaDbLocal.GetDataTable(cmd).Rows);

            // Every request gets the same batch holding Chave2's note, whatever its body.
            using (var sefaz = new SefazLocal(p => Lote("000000000000002", $"<docZip NSU=\"000000000000002\" schema=\"procNFe_v4.00.xsd\">{Zip(ProcNFe(Chave2))}</docZip>")))
            {
                var download = new DownloadXmlNFe(Parametros(Chave2));
                download.Download().Wait();
                // The download request must name the key it asks for.
                Assert.Contains(Chave2, sefaz.Pedidos[0]);
                Assert.Equal("", download.GetErros);
                Util.SalvarXmlDisco(download.XmlRetornoSefaz, Chave2 + "-procNFe.xml");
            }
            // The path is relative to the working directory, with the month folder matching the
            // note's dhEmi.
            Assert.Contains(Chave2, File.ReadAllText(Path.Combine("XmlNFe", "03-2024", Chave2 + "-procNFe.xml")));
        }

        [Fact]
        public void RegistrarEvento_EnviaCienciaAssinadaELeORetorno()
        {
            // The reply has a lot cStat of 128 and an event cStat of 135. It does not start with
            // retDistDFeInt, so SefazLocal wraps it in nfeResultMsg.
            var retorno = $"<retEnvEvento versao=\"1.00\" xmlns=\"{Ns}\"><idLote>1</idLote><tpAmb>2</tpAmb><verAplic>1</verAplic><cOrgao>91</cOrgao><cStat>128</cStat><xMotivo>Lote processado</xMotivo>" +
                $"<retEvento versao=\"1.00\"><infEvento><tpAmb>2</tpAmb><cStat>135</cStat><xMotivo>Evento registrado</xMotivo><chNFe>{Chave1}</chNFe><nProt>1</nProt></infEvento></retEvento></retEnvEvento>";
            using (var sefaz = new SefazLocal(p => retorno))
            {
                var evento = new RegistrarEventoNFe(Parametros(Chave1), "1");
                evento.Registrar();
                // The event Id sent must embed Chave1 between the literal prefix and suffix shown,
                // and the request must carry an XML signature.
                Assert.Contains($"Id=\"ID210210{Chave1}01\"", sefaz.Pedidos[0]);
                Assert.Contains("<SignatureValue>", sefaz.Pedidos[0]);
                // RetornoSefaz.cStat holds the lot status, 128, not the event's 135.
                Assert.Equal("128", evento.RetornoSefaz.cStat.ToString());
            }
        }

        /// <summary>
        /// Builds the command with DAL, attaches the parameters, and returns the literal SQL that
        /// ConvertIDbCommandToStringSql renders from it.
        /// </summary>
        private static string Script(string sql, params IDbDataParameter[] parametros)
        {
            var cmd = DAL.ObjectCommand(sql);
            foreach (var p in parametros) cmd.Parameters.Add(p);
            return Util.ConvertIDbCommandToStringSql(cmd);
        }

        [Fact]
        public void ScriptDeReplicacao_LevaValoresNulosComoNULL()
        {
            // Both DBNull parameters render as NULL, whether typed DateTime or untyped. The
            // expected text also shows the insert rewritten with " VALUES(" and ended with "; ".
            Assert.Equal("Insert Into SNGPC..RecImsCab(CodEmpresa,DataPresc,ConselhoPresc) VALUES(1,NULL,NULL); ",
                Script("Insert Into SNGPC..RecImsCab(CodEmpresa,DataPresc,ConselhoPresc)Values(@CodEmpresa,@DataPresc,@ConselhoPresc)",
                    DAL.ObjectParameter("@CodEmpresa", 1), DAL.ObjectParameter("@DataPresc", DBNull.Value, SqlDbType.DateTime), DAL.ObjectParameter("@ConselhoPresc", DBNull.Value)));
        }

        [Fact]
        public void ScriptDeReplicacao_SubstituiOParametroQueFechaOComando()
        {
            // @NumLanc ends the command with nothing after it and must still be replaced, giving
            // 5. Strings are quoted, as in 'CRM', and numbers are left bare.
            Assert.Equal("Update SNGPC..RecImsCab Set ConselhoPresc='CRM' Where NumLanc = 5 ",
                Script("Update SNGPC..RecImsCab Set ConselhoPresc=@ConselhoPresc Where NumLanc = @NumLanc",
                    DAL.ObjectParameter("@ConselhoPresc", "CRM"), DAL.ObjectParameter("@NumLanc", 5)));
        }
    }
}
