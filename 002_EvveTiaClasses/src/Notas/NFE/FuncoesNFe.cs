/*
 * Converts NF-e objects to and from XML and builds the event messages sent for an NF-e. Serializar
 * and DeserializarNFe move whole objects through XmlSerializer, while the event path is written by
 * hand: EventoNFe or NFeEventoCancelamento fill an evento, GeraXMLEventoNFe writes it element by
 * element, and GeraLoteEnventoNFe wraps that document in an envEvento batch with a numbered
 * idLote. Modulo11 computes the check digit for a 43-digit key. No state is kept between calls
 * apart from the static culture.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using EvveTia.Classes.Config;

namespace EvveTia.Classes.Notas.NFE
{

    /// <summary>
    /// Classe que agrupa métodos usados 
    /// pelo sistema de Nota fiscal eletronica 
    /// </summary>
    public sealed class FuncoesNFe
    {
        //Cria uma instancia do idioma pt-BR (Brasil)
        public static CultureInfo ptBR = new CultureInfo("pt-BR");

        /// <summary>
        /// Serializes any object XmlSerializer can handle into an XmlDocument; when strUrl is null
        /// the NF-e namespace is used as the default namespace.
        /// </summary>
        public static XmlDocument Serializar(object objectToSerialize, string strUrl = null)
        {
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            if (strUrl == null) strUrl = "http://www.portalfiscal.inf.br/nfe"; ;
            // Mapping the empty prefix makes strUrl the default namespace, so elements are written
            // without a prefix and the xsi and xsd declarations the serializer adds by default are
            // left out.
            ns.Add("", strUrl);
            
            //Cria uma stream em memória para armazenar o XML  serializado
            Stream stream = new MemoryStream();

            XmlDocument xmlDoc = new System.Xml.XmlDocument();
            XmlWriter writer = XmlWriter.Create(stream);

            // The type comes from the instance, so a null objectToSerialize fails here with
            // NullReferenceException.
            XmlSerializer serializer = new XmlSerializer(objectToSerialize.GetType());
            serializer.Serialize(writer, objectToSerialize, ns);

            writer.Flush();
            stream.Flush();
            // Rewinding is required; without it Load would start reading at the end of the stream
            // and find no root element.
            stream.Position = 0;

            xmlDoc.Load(stream);
            return xmlDoc;
        }

        /// <summary>
        /// Desserializa uma string que contém o xml da nfe passada.
        /// </summary>
        /// <param name="xml">String que contém o xml da NFe</param>
        /// <typeparam name="T">Objeto nfe</typeparam>
        /// <returns></returns>
        public static T DeserializarNFe<T>(string xml) where T : class, new()
        {

            XmlSerializer serializer = null;
            XmlDocument xmlDoc = new XmlDocument();
            T nfe = null;
            ;

            // The instance is built only to read its runtime type, which equals typeof(T) because
            // it is constructed as exactly T.
            nfe = new T();

            StringReader stringReader = new StringReader(xml);
            serializer = new XmlSerializer(nfe.GetType());

            XmlReaderSettings readerSettings = new XmlReaderSettings();
            // DTD processing is skipped and no resolver is set, so DOCTYPE declarations are
            // ignored and no external entity is fetched while reading.
            readerSettings.DtdProcessing = DtdProcessing.Ignore;
            readerSettings.XmlResolver = null;
            XmlReader xmlReader = XmlReader.Create(stringReader, readerSettings);

            // Throws InvalidOperationException when the root element or namespace does not match
            // T's XML mapping; the cast cannot fail because the serializer was built for T.
            nfe = (T)serializer.Deserialize(xmlReader);


            return nfe;


        }
        /// <summary>
        /// Writes an evento by hand in the fixed element order below instead of using
        /// XmlSerializer; any exception, including a null CNPJ, returns null rather than throwing,
        /// so callers must check the result.
        /// </summary>
        public static XmlDocument GeraXMLEventoNFe(evento eventoRef)
        {
            try
            {

                //Adicionar o cabeçalho aqui para trabalhar melhor com UTF-8
                XmlWriterSettings xmlSettings = new XmlWriterSettings();
                xmlSettings.Indent = true;
                // Indent with empty IndentChars puts each element on its own line without leading
                // spaces.
                xmlSettings.IndentChars = "";
                xmlSettings.NewLineOnAttributes = false;
                xmlSettings.OmitXmlDeclaration = false;
                xmlSettings.Encoding = Encoding.UTF8;
                Stream stream = new MemoryStream();
                XmlWriter xmlWriter = XmlWriter.Create(stream, xmlSettings);
                //Do root
                xmlWriter.WriteStartDocument();
                xmlWriter.WriteStartElement("evento", "http://www.portalfiscal.inf.br/nfe");
                xmlWriter.WriteAttributeString("versao", "1.00");
                // This xmlns attribute repeats the namespace already given to WriteStartElement;
                // the writer accepts it because the two agree, and child elements inherit it.
                xmlWriter.WriteAttributeString("xmlns", "http://www.portalfiscal.inf.br/nfe");
                //Write elements andsub elements
                xmlWriter.WriteStartElement("infEvento");
                xmlWriter.WriteAttributeString("Id", eventoRef.infEvento.Id);
                xmlWriter.WriteElementString("cOrgao", eventoRef.infEvento.cOrgao);
                xmlWriter.WriteElementString("tpAmb", eventoRef.infEvento.tpAmb);
                // A non-empty CNPJ wins; CPF is written only when CNPJ is empty.
                if (eventoRef.infEvento.CNPJ.Length > 0)
                    xmlWriter.WriteElementString("CNPJ", eventoRef.infEvento.CNPJ);
                else
                    xmlWriter.WriteElementString("CPF", eventoRef.infEvento.CPF);
                xmlWriter.WriteElementString("chNFe", eventoRef.infEvento.chNFe);
                xmlWriter.WriteElementString("dhEvento", eventoRef.infEvento.dhEvento);
                xmlWriter.WriteElementString("tpEvento", eventoRef.infEvento.tpEvento);
                xmlWriter.WriteElementString("nSeqEvento", eventoRef.infEvento.nSeqEvento);
                xmlWriter.WriteElementString("verEvento", eventoRef.infEvento.verEvento);
                xmlWriter.WriteStartElement("soldarenEvento");
                xmlWriter.WriteAttributeString("versao", eventoRef.infEvento.soldarenEvento.versao);
                xmlWriter.WriteElementString("descEvento", eventoRef.infEvento.soldarenEvento.descEvento);
                // Optional children are written only when non-null, which is how the cancellation
                // builder gets nProt and xJust into the output while the nulls set by EventoNFe
                // drop xCorrecao and xCondUso.
                if (eventoRef.infEvento.soldarenEvento.xCorrecao != null) xmlWriter.WriteElementString("xCorrecao", eventoRef.infEvento.soldarenEvento.xCorrecao);
                if (eventoRef.infEvento.soldarenEvento.xCondUso != null) xmlWriter.WriteElementString("xCondUso", eventoRef.infEvento.soldarenEvento.xCondUso);
                if (eventoRef.infEvento.soldarenEvento.nProt != null) xmlWriter.WriteElementString("nProt", eventoRef.infEvento.soldarenEvento.nProt);
                if (eventoRef.infEvento.soldarenEvento.xJust != null) xmlWriter.WriteElementString("xJust", eventoRef.infEvento.soldarenEvento.xJust);
                // These three calls close soldarenEvento, infEvento and evento, in that order.
                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndElement();

                // Flushing first moves the buffered bytes into the stream; the rewind then lets
                // Load parse from the first byte.
                xmlWriter.Flush();
                stream.Flush();
                stream.Position = 0;
                XmlDocument xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.Load(stream);
                xmlWriter.Close();
                return xmlDoc;
            }
            catch (Exception)
            {
                return null;
            }

        }

        /// <summary>
        /// Wraps the root element of xmlEventos in an envEvento batch; only DocumentElement is
        /// copied, so its XML declaration is dropped. Malformed content makes LoadXml throw.
        /// </summary>
        public static XmlDocument GeraLoteEnventoNFe(XmlDocument xmlEventos, int numLote)
        {
            StringBuilder strXML = new StringBuilder();
            strXML.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
            strXML.Append("<envEvento versao =\"1.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\">");
            // idLote is zero-padded to 15 digits: numLote 42 becomes 000000000000042.
            strXML.AppendFormat("<idLote>{0}</idLote>", numLote.ToString("000000000000000"));
            strXML.Append(xmlEventos.DocumentElement.OuterXml);
            strXML.Append("</envEvento>");
            XmlDocument xmlRet = new System.Xml.XmlDocument();
            xmlRet.LoadXml(strXML.ToString());
            return xmlRet;
        }

        /// <summary>
        /// Builds the same envelope with no event inside, holding only versao and idLote.
        /// </summary>
        public static XmlDocument GeraLoteEventoNFe(int numLote)
        {
            StringBuilder strXML = new StringBuilder();
            strXML.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
            strXML.Append("<envEvento versao =\"1.00\" xmlns=\"http://www.portalfiscal.inf.br/nfe\">");
            strXML.AppendFormat("<idLote>{0}</idLote>", numLote.ToString("000000000000000"));
            strXML.Append("</envEvento>");
            XmlDocument xmlRet = new System.Xml.XmlDocument();
            xmlRet.LoadXml(strXML.ToString());
            return xmlRet;
        }

        /// <summary>
        /// Fills a generic event of the given type. seqEvento must be non-null, and xCorrecao and
        /// xCondUso are cleared so GeraXMLEventoNFe omits them.
        /// </summary>
        public static evento EventoNFe(NFeConfig configNFe, string chaveNFe, string codigoUF, string cnpjEmpresa,
            string seqEvento, string descricaoEvento, TipoEvento tipoEvento)
        {
            // The enum's numeric value is the event code, used both in tpEvento and in the Id.
            string tpEvento = ((int)tipoEvento).ToString();

            evento eventoExt = new evento();
            eventoExt.infEvento = new infEvento();
            eventoExt.infEvento.nSeqEvento = seqEvento;
            eventoExt.versao = configNFe.NFeVersaoEvento;
            // The Id joins ID, the event code, the key and the sequence padded to two digits:
            // seqEvento 3 puts 03 at the end. PadLeft never truncates, so 123 stays three digits.
            eventoExt.infEvento.Id = "ID" + tpEvento + chaveNFe + eventoExt.infEvento.nSeqEvento.PadLeft(2, '0');
            eventoExt.infEvento.cOrgao = codigoUF;
            eventoExt.infEvento.tpAmb = configNFe.TipoAmbiente;
            eventoExt.infEvento.CNPJ = cnpjEmpresa;
            eventoExt.infEvento.chNFe = chaveNFe;
            eventoExt.infEvento.dhEvento = Parametrizacao.DataFormatoUTCServidor();
            //Preencher o tipo de evento, se é cancelamento, Carta de correção.
            eventoExt.infEvento.tpEvento = tpEvento;
            eventoExt.infEvento.verEvento = configNFe.NFeVersaoEvento;
            eventoExt.infEvento.soldarenEvento.versao = configNFe.NFeVersaoEvento;
            eventoExt.infEvento.soldarenEvento.descEvento = descricaoEvento;
            eventoExt.infEvento.soldarenEvento.xCorrecao = null;
            eventoExt.infEvento.soldarenEvento.xCondUso = null;
            return eventoExt;
        }

        /// <summary>
        /// Builds the cancellation event with fixed code 110111 and sequence 1; nProt and xJust are
        /// filled from the arguments so both appear in the written XML.
        /// </summary>
        public static evento NFeEventoCancelamento(NFeConfig configNFe, string chaveNFe, string codigoUF, string cnpjEmpresa,
            string numProtAut, string motivoCancelamento)
        {
            evento eventoCancelamento = new evento();
            eventoCancelamento.infEvento.nSeqEvento = "1";
            eventoCancelamento.versao = configNFe.NFeVersaoEvento;
            // nSeqEvento is always 1 here, so this Id always ends in 01.
            eventoCancelamento.infEvento.Id = "ID110111" + chaveNFe + eventoCancelamento.infEvento.nSeqEvento.PadLeft(2, '0');
            eventoCancelamento.infEvento.cOrgao = codigoUF;
            eventoCancelamento.infEvento.tpAmb = configNFe.TipoAmbiente;
            eventoCancelamento.infEvento.CNPJ = cnpjEmpresa;
            eventoCancelamento.infEvento.chNFe = chaveNFe;
            eventoCancelamento.infEvento.dhEvento = Parametrizacao.DataFormatoUTCServidor();
            //Preencher o tipo de evento, se é cancelamento, Carta de correção.
            eventoCancelamento.infEvento.tpEvento = "110111";
            eventoCancelamento.infEvento.verEvento = configNFe.NFeVersaoEvento;
            // Unlike EventoNFe, the inner versao is fixed here instead of being taken from
            // configNFe.
            eventoCancelamento.infEvento.soldarenEvento.versao = "1.00";
            eventoCancelamento.infEvento.soldarenEvento.descEvento = "Cancelamento";
            eventoCancelamento.infEvento.soldarenEvento.nProt = numProtAut;
            eventoCancelamento.infEvento.soldarenEvento.xJust = motivoCancelamento;
            //Estes Campos não são utilizados no cancelamento.
            eventoCancelamento.infEvento.soldarenEvento.descEvento = "Cancelamento";
            eventoCancelamento.infEvento.soldarenEvento.xCorrecao = null;
            eventoCancelamento.infEvento.soldarenEvento.xCondUso = null;
            return eventoCancelamento;
        }

        /// <summary>
        /// Verificador modulo 11
        /// </summary>
        /// <param name="chaveNFe">chave a calcular o digito verificador</param>
        /// <returns></returns>
        public static int Modulo11(string chaveNFe)
        {

            //Valida o tamanho dos dados
            if (chaveNFe.Length != 43)
            {
                // Any length other than 43 is rejected here; a non-digit character fails later in
                // Convert.ToInt32 with FormatException.
                throw new Exception("Chave inválida, não é possível calcular o digito verificador");
            }

            //Os pesos
            const string PESO = "4329876543298765432987654329876543298765432";
            //Soma de resultados
            int somaPeso = 0;
            // Each digit is multiplied by the weight at the same position. PESO runs 4, 3, 2 and
            // then repeats 9 down to 2, so the rightmost digit gets weight 2.
            for (int i = 0; i <= chaveNFe.Length - 1; i++)
            {
                //pega um unico numero da chaveNFe e converte para inteiro
                int inNum = System.Convert.ToInt32(chaveNFe[i].ToString());
                //pega um unico numero de pêso e converte para inteiro         
                int inPeso = System.Convert.ToInt32(PESO[i].ToString());
                //multiplica
                somaPeso += (inPeso * inNum);
            }

            // A remainder of 0 or 1 gives 11 or 10, and both map to digit 0; a remainder of 4
            // gives 7. resultado is never 0 because the remainder is at most 10.
            int mod = somaPeso % 11;
            int resultado = (11 - mod);
            if (resultado == 0 || resultado > 9) { return 0; } else { return resultado; }
        }
    }
}
