/*
 * Builds and parses NF-e XML. Serializar and DeserializarNFe convert between objects and XML in
 * the portal's default namespace. EventoNFe and NFeEventoCancelamento fill an evento object, and
 * NFeEventoInutilizacao fills an inutNFe request. GeraXMLEventoNFe writes an evento to XML by
 * hand, and GeraLoteEventoNFe wraps such XML in an envEvento batch with a 15-digit idLote, so the
 * three steps can be chained. Modulo11 computes the check digit for a 43-digit access key. The
 * methods share no state; each works only from its arguments and the configuration passed in.
 */
using EvveTia.Classes.Config;
using NFeLib.NFE.BaseNF.Servicos.Inutilizacao;
using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
using NFeLib.NFE.Utils;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;

namespace EvveTia.Classes.Notas.NFE.FuncoesDiversas
{
    using NFeLib.NFE.BaseNF.Servicos.Inutilizacao;
    using NFeLib.NFE.BaseNF.Servicos.RecepcaoEvento;
    public sealed class FuncoesNFe
    {
        public static CultureInfo ptBR = new CultureInfo("pt-BR");

        /// <summary>
        /// METODO RESPONSAVEL POR SERIALIZAR O XML DA NFE
        /// </summary>
        /// <param name="strUrl">Namespace padrao do XML</param>
        public static XmlDocument Serializar(object objectToSerialize, string strUrl = null)
        {
            var nameSpaces = new System.Xml.Serialization.XmlSerializerNamespaces();
            // A null strUrl falls back to the NF-e portal namespace; an empty string is kept as
            // given.
            if (strUrl == null)
                strUrl = "http://www.portalfiscal.inf.br/nfe";
            // The empty prefix makes strUrl the default namespace, so elements are written without
            // a prefix.
            nameSpaces.Add("", strUrl);
            var stream = (System.IO.Stream)new System.IO.MemoryStream();
            var doc = new System.Xml.XmlDocument();
            var writer = System.Xml.XmlWriter.Create(stream);
            // The serializer is built from the runtime type, so a derived object is serialized
            // with its own members; a null object throws here.
            var MySerializer = new System.Xml.Serialization.XmlSerializer(objectToSerialize.GetType());
            MySerializer.Serialize(writer, RuntimeHelpers.GetObjectValue(objectToSerialize), nameSpaces);
            writer.Flush();
            stream.Flush();
            // The stream is rewound so Load reads the XML from its start rather than from the end
            // where the writer stopped.
            stream.Position = 0L;
            doc.Load(stream);
            return doc;
        }

        /// <summary>
        /// Metodo responsavel por Desserealizar a nfe
        /// Funciona espeficamente para o modelo de NFe
        /// </summary>
        public static T DeserializarNFe<T>(string xml) where T : class, new()
        {
            System.Xml.Serialization.XmlSerializer ser = null;
            XmlDocument doc = new XmlDocument();
            var t = default(T);
            // This instance is only used for its type and is replaced by the deserialized object;
            // a root element that does not match T makes Deserialize throw, and the exception is
            // not caught.
            t = new T();
            System.IO.StringReader reader = new System.IO.StringReader(xml);
            ser = new System.Xml.Serialization.XmlSerializer(t.GetType());
            t = (T)ser.Deserialize(reader);

            return t;
        }

        public static XmlDocument GeraXMLEventoNFe(evento eventoRef)
        {
            // Any failure, including a null CNPJ or a null soldarenEvento, returns null, so callers
            // must check for null.
            try
            {
                XmlWriterSettings xwSettings = new XmlWriterSettings
                {
                    Indent = true,
                    IndentChars = "",
                    NewLineOnAttributes = false,
                    OmitXmlDeclaration = false,
                    Encoding = Encoding.UTF8
                };
                System.IO.Stream stream = new System.IO.MemoryStream();
                var writer = XmlWriter.Create(stream, xwSettings);
                writer.WriteStartDocument();
                // The element is created in the portal namespace, and the explicit xmlns attribute
                // below repeats the same value, which the writer accepts because they match.
                writer.WriteStartElement("evento", "http://www.portalfiscal.inf.br/nfe");
                writer.WriteAttributeString("versao", "1.00");
                writer.WriteAttributeString("xmlns", "http://www.portalfiscal.inf.br/nfe");
                writer.WriteStartElement("infEvento");
                writer.WriteAttributeString("Id", eventoRef.infEvento.Id);
                writer.WriteElementString("cOrgao", eventoRef.infEvento.cOrgao);
                writer.WriteElementString("tpAmb", eventoRef.infEvento.tpAmb);
                // A non-empty CNPJ is written; otherwise CPF is written in its place, so the event
                // carries exactly one of the two.
                if (eventoRef.infEvento.CNPJ.Length > 0)
                {
                    writer.WriteElementString("CNPJ", eventoRef.infEvento.CNPJ);
                }
                else
                {
                    writer.WriteElementString("CPF", eventoRef.infEvento.CPF);
                }
                writer.WriteElementString("chNFe", eventoRef.infEvento.chNFe);
                writer.WriteElementString("dhEvento", eventoRef.infEvento.dhEvento);
                writer.WriteElementString("tpEvento", eventoRef.infEvento.tpEvento);
                writer.WriteElementString("nSeqEvento", eventoRef.infEvento.nSeqEvento);
                writer.WriteElementString("verEvento", eventoRef.infEvento.verEvento);
                writer.WriteStartElement("soldarenEvento");
                writer.WriteAttributeString("versao", eventoRef.infEvento.soldarenEvento.versao);
                writer.WriteElementString("descEvento", eventoRef.infEvento.soldarenEvento.descEvento);
                // Each optional child is written only when set, so a cancellation built by
                // NFeEventoCancelamento gets nProt and xJust but not xCorrecao or xCondUso.
                if (eventoRef.infEvento.soldarenEvento.xCorrecao != null)
                    writer.WriteElementString("xCorrecao", eventoRef.infEvento.soldarenEvento.xCorrecao);
                if (eventoRef.infEvento.soldarenEvento.xCondUso != null)
                    writer.WriteElementString("xCondUso", eventoRef.infEvento.soldarenEvento.xCondUso);
                if (eventoRef.infEvento.soldarenEvento.nProt != null)
                    writer.WriteElementString("nProt", eventoRef.infEvento.soldarenEvento.nProt);
                if (eventoRef.infEvento.soldarenEvento.xJust != null)
                    writer.WriteElementString("xJust", eventoRef.infEvento.soldarenEvento.xJust);

                // These close soldarenEvento, infEvento and evento, in that order.
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.Flush();
                stream.Flush();
                // The stream is rewound before loading, since the writer leaves it positioned at
                // the end.
                stream.Position = 0L;
                XmlDocument doc = new XmlDocument();
                doc.Load(stream);
                writer.Close();
                return doc;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// The root element of the caller's XML is spliced in as raw text, so its XML declaration
        /// is left out.
        /// </summary>
        public static XmlDocument GeraLoteEventoNFe(XmlDocument xmlEventos, int numLote)
        {
            var builder = new StringBuilder();

            builder.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
            builder.Append("<envEvento versao =\"1.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\">");
            // The lot number is zero-padded to 15 digits, so 42 becomes 000000000000042; a
            // negative number keeps its minus sign in front of the padded digits.
            builder.AppendFormat("<idLote>{0}</idLote>", numLote.ToString("000000000000000"));
            builder.Append(xmlEventos.DocumentElement.OuterXml);
            builder.Append("</envEvento>");

            var document = new XmlDocument();
            document.LoadXml(builder.ToString());

            return document;
        }

        /// <summary>
        /// Builds the same envelope with only idLote and no events inside.
        /// </summary>
        public static XmlDocument GeraLoteEventoNFe(int numLote)
        {
            var builder = new StringBuilder();

            builder.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
            builder.Append("<envEvento versao =\"1.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\">");
            builder.AppendFormat("<idLote>{0}</idLote>", numLote.ToString("000000000000000"));
            builder.Append("</envEvento>");

            var document = new XmlDocument();
            document.LoadXml(builder.ToString());

            return document;
        }

        public static evento EventoNFe(NFeConfig configNFe, string chaveNFe, string codigoUF, string cnpjEmpresa, string seqEvento,
            string descricaoEvento, TipoEvento tipoEvento)
        {
            // The numeric value of the TipoEvento member becomes both tpEvento and part of the Id.
            string strNenvEven = ((int)tipoEvento).ToString();

            var evento = new evento()
            {
                infEvento = new infEventoEnv() { nSeqEvento = seqEvento },
                versao = configNFe.NFeVersaoEvento
            };

            // Id is "ID", then tpEvento, then the key, then the sequence padded to two digits, so
            // seqEvento "1" ends the Id with 01; a sequence longer than two characters is kept
            // whole.
            evento.infEvento.Id = "ID" + strNenvEven + chaveNFe + evento.infEvento.nSeqEvento.PadLeft(2, '0');
            evento.infEvento.cOrgao = codigoUF;
            evento.infEvento.tpAmb = configNFe.TipoAmbiente;
            evento.infEvento.CNPJ = cnpjEmpresa;
            evento.infEvento.chNFe = chaveNFe;
            evento.infEvento.dhEvento = Parametrizacao.DataFormatoUTCServidor();
            evento.infEvento.tpEvento = strNenvEven;
            evento.infEvento.verEvento = configNFe.NFeVersaoEvento;
            evento.infEvento.soldarenEvento.versao = configNFe.NFeVersaoEvento;
            evento.infEvento.soldarenEvento.descEvento = descricaoEvento;
            // Both correction fields are cleared, so GeraXMLEventoNFe writes only descEvento under
            // soldarenEvento unless a caller sets more.
            evento.infEvento.soldarenEvento.xCorrecao = null;
            evento.infEvento.soldarenEvento.xCondUso = null;

            return evento;
        }
        /// <summary>
        /// Pedido de inutilizacao de numeracao da NFe
        /// </summary>
        public static inutNFe NFeEventoInutilizacao(NFeConfig configNFe, NFeInutilizadas inut, string codigoUF, string cnpjEmpresa)
        {
            var InutNfe = new inutNFe
            {
                versao = configNFe.NFeVersao,
                infInut = new infInutEnv
                {
                    Id = "ID" + codigoUF +
                         inut.Ano +
                         cnpjEmpresa +
                         inut.ModeloNf +
                         inut.Serie.ToString().PadLeft(3, '0') +
                         inut.NumInicial.ToString().PadLeft(9, '0') +
                         inut.NumFinal.ToString().PadLeft(9, '0'),
                    tpAmb = configNFe.TipoAmbiente,
                    xServ = "INUTILIZAR",
                    cUF = codigoUF,
                    ano = inut.Ano.ToString(),
                    CNPJ = cnpjEmpresa,
                    mod = inut.ModeloNf,
                    serie = inut.Serie.ToString(),
                    nNFIni = inut.NumInicial.ToString(),
                    nNFFin = inut.NumFinal.ToString(),
                    xJust = inut.Motivo
                }
            };

            return InutNfe;
        }
        /// <summary>
        /// Evento de pedido de Cancelamento da NFe
        /// </summary>
        public static evento NFeEventoCancelamento(NFeConfig configNFe, string chaveNFe, string codigoUF, string cnpjEmpresa, string numProtAut, string motivoCancelamento)
        {
            var evento = new evento()
            {
                infEvento = new infEventoEnv() { nSeqEvento = "1" },
                versao = configNFe.NFeVersaoEvento
            };

            evento.infEvento.Id = "ID110111" + chaveNFe + evento.infEvento.nSeqEvento.PadLeft(2, '0');
            evento.infEvento.cOrgao = codigoUF;
            evento.infEvento.tpAmb = configNFe.TipoAmbiente;
            evento.infEvento.CNPJ = cnpjEmpresa;
            evento.infEvento.chNFe = chaveNFe;
            evento.infEvento.dhEvento = Parametrizacao.DataFormatoUTCServidor();
            evento.infEvento.tpEvento = "110111";
            evento.infEvento.verEvento = configNFe.NFeVersaoEvento;
            // Here the event version is the literal 1.00, unlike EventoNFe, which takes it from
            // the configuration.
            evento.infEvento.soldarenEvento.versao = "1.00";
            evento.infEvento.soldarenEvento.descEvento = "Cancelamento";
            evento.infEvento.soldarenEvento.nProt = numProtAut;
            evento.infEvento.soldarenEvento.xJust = motivoCancelamento;
            evento.infEvento.soldarenEvento.descEvento = "Cancelamento";
            evento.infEvento.soldarenEvento.xCorrecao = null;
            evento.infEvento.soldarenEvento.xCondUso = null;

            return evento;
        }

        /// <summary>
        /// Calcula o digito verificador do codigo de barras da NFe e NFCe
        /// </summary>
        public static int Modulo11(string chaveNFe)
        {
            // Only a key of exactly 43 characters is accepted, the same length as the weight
            // string, so each index below is valid in both strings.
            if (chaveNFe.Length != 43) throw new Exception("Chave inválida, não é possível calcular o digito verificador");

            string peso = "4329876543298765432987654329876543298765432";
            int calc = 0;

            for (int i = 0; i <= chaveNFe.Length - 1; i++)
            {
                // Each character must be a digit; anything else makes Convert.ToInt32 throw a
                // FormatException.
                int nn = Convert.ToInt32(chaveNFe[i].ToString());
                int pp = Convert.ToInt32(peso[i].ToString());
                // The sum adds each key digit times the weight digit at the same position.
                calc = calc + (pp * nn);
            }

            int resto = calc % 11;
            // The result is 11 minus the remainder: a remainder of 2 gives 9, and a remainder of 5
            // gives 6.
            var dg = 11 - resto;

            // Remainders 0 and 1 give 11 and 10, which do not fit in one digit, so the check digit
            // becomes 0.
            if (dg == 0 || dg > 9)
            {
                return 0;
            }

            return dg;
        }
    }
}
