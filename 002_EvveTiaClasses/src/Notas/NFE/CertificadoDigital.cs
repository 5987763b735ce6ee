using EvveTia.Classes.Config;
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Windows.Forms;
using System.Xml;

namespace EvveTia.Classes.Notas.NFE
{
    /// <summary>
    /// Classe que implementa as funções diversas referentes a utilização do Certificado Digital A1 (assinaturas e validações).
    /// </summary>
    public class CertificadoDigital
    {
        /// <summary>
        /// Indica que o aviso de validade do Certificado Digital já foi exibido
        /// </summary>
        public static bool ChecarValidadeCertificadoDigital = false;

        /// <summary>
        /// Status da Operação
        /// </summary>
        public bool ok { get; set; }

        /// <summary>
        /// Mensagem sobre a Operação
        /// </summary>
        public string mensagem { get; set; }

        /// <summary>
        /// Inicializa uma instancia da classe
        /// </summary>
        public CertificadoDigital()
        {
            ok = false;
            mensagem = string.Empty;
        }

        /// <summary>
        /// Rotina usada para validar o Certificado Digital
        /// </summary>
        /// <param name="certificadoDigital">Certificado Digital</param>
        /// <param name="diasMensagemExpirar">Dias para Exibição da Mensagem de Alerta</param>
        public static void ValidarValidadeCertificadoDigital(X509Certificate2 certificadoDigital, int diasMensagemExpirar = 15)
        {
            // The flag is set only on the near-expiry branch, so an expired certificate shows its
            // message on every call while the countdown warning appears once per process.
            if (ChecarValidadeCertificadoDigital) return;

            // ToDateTime is an extension not shown here; the string comes from
            // GetExpirationDateString, which is formatted with the current culture.
            var dtValidade = certificadoDigital.GetExpirationDateString().ToDateTime();
            if (dtValidade <= DateTime.Now)
            {
                var msg = "Certificado digital expirado em " + dtValidade.ToString("dd/MM/yyyy");
                MessageBox.Show(msg);
            }
            else
            {
                // Days truncates, so 15 days and 20 hours left counts as 15 and still triggers the
                // default warning threshold of 15.
                var diasFaltando = (dtValidade - DateTime.Now).Days;
                if (diasFaltando > diasMensagemExpirar) return;

                ChecarValidadeCertificadoDigital = true;                
                var msg = "Faltam " + diasFaltando.ToString() + " dia(s) para seu Certificado Digital expirar!";
                MessageBox.Show(msg);
            }
        }

        /// <summary>
        /// Rotina usada para assinar o XML da NF-e
        /// </summary>
        /// <param name="docXML">XML a ser Assinado</param>
        /// <param name="pUri">Tipo de Assinatura</param>
        /// <param name="pCertificado">Certificado Digital</param>
        /// <param name="AssinaturaDig">Assinatura Digital</param>
        /// <returns>XML Assinado</returns>
        public XmlDocument Assinar(XmlDocument docXML, string pUri, X509Certificate2 pCertificado, out XmlElement AssinaturaDig)
        {
            XmlElement signature = null;
            X509Certificate2 cert = pCertificado;
            XmlDocument nfXML = new XmlDocument();
            this.ok = true;

            try
            {
                //carrega o documento a ser assinado
                nfXML.PreserveWhitespace = false;
                // This replaces the fresh document, so the PreserveWhitespace setting above does
                // not apply and the caller's document is modified in place.
                nfXML = docXML;

                //instancia objeto SignedXml do .NET Framework
                SignedXml signedXml = new SignedXml(nfXML);
                signedXml.SigningKey = cert.PrivateKey;
                System.Security.Cryptography.Xml.Reference reference = new System.Security.Cryptography.Xml.Reference();

                // Takes the first element with the tag name given in pUri; if none exists the
                // indexer yields null and the catch reports the failure.
                XmlAttributeCollection _Uri = nfXML.GetElementsByTagName(pUri)[0].Attributes;
                foreach (XmlAttribute atributo in _Uri)
                {
                    // If the element has no Id attribute the reference keeps its default Uri, and
                    // no fragment is set.
                    if (atributo.Name == "Id")
                    {
                        reference.Uri = "#" + atributo.InnerText;
                    }
                }

                // Enveloped transform first so the Signature element is excluded from the digest
                // before canonicalization runs.
                XmlDsigEnvelopedSignatureTransform env = new XmlDsigEnvelopedSignatureTransform();
                reference.AddTransform(env);

                XmlDsigC14NTransform c14 = new XmlDsigC14NTransform();
                reference.AddTransform(c14);

                signedXml.AddReference(reference);

                System.Security.Cryptography.Xml.KeyInfo keyInfo = new System.Security.Cryptography.Xml.KeyInfo();
                keyInfo.AddClause(new KeyInfoX509Data(cert));
                signedXml.KeyInfo = keyInfo;

                signedXml.ComputeSignature();
                signature = signedXml.GetXml();

                // The signature is appended as the last child of the root, after the signed
                // content.
                nfXML.DocumentElement.AppendChild(nfXML.ImportNode(signature, true));

                // The XML declaration is dropped only when it is the first node of the document.
                if (nfXML.FirstChild is XmlDeclaration)
                {
                    nfXML.RemoveChild(nfXML.FirstChild);
                }

                mensagem = "Certificado Digital adicionado com sucesso.";
            }
            catch (Exception e)
            {
                // Appends to any earlier message, since mensagem is not cleared at the start of
                // the call.
                mensagem = mensagem + "Falha detectada ao efetuar assinatura digital, detalhes: " + e.Message;
                this.ok = false;
            }
            // On failure signature stays null and the returned document may already be partly
            // changed.
            AssinaturaDig = signature;
            return nfXML;
        }

        /// <summary>
        /// Busca o Número de Serie do Certificado Digital através do CNPJ.
        /// </summary>
        /// <param name="cnpj">CNPJ para busca</param>
        /// <returns>Retorna Número de Série do Certificado Digital</returns>
        public static string BuscaSerieCertificadoDigitalCnpj(string cnpj)
        {
            var certSerie = string.Empty;
            var certs = ListaCertificado().OfType<X509Certificate2>().ToList();
            // Plain substring match on Subject, so the first certificate whose subject contains
            // the text wins; an empty cnpj matches the first certificate.
            var certAtual = certs.Find(l => l.Subject.Contains(cnpj));
            if (certAtual != null)
                certSerie = certAtual.SerialNumber;

            return certSerie;
        }

        /// <summary>
        /// Rotina usada para assinar o XML da NFS-e
        /// </summary>
        /// <param name="docXML">XML a ser Assinado</param>
        /// <param name="pUri">Tipo de Assinatura</param>
        /// <param name="pCertificado">Certificado Digital</param>
        /// <param name="AssinaturaDig">Assinatura Digital de Retorno</param>
        /// <returns>XML Assinado</returns>
        public XmlDocument AssinarNFSE(XmlDocument docXML, string pUri, X509Certificate2 pCertificado, out XmlElement AssinaturaDig)
        {
            XmlElement signature = null;
            X509Certificate2 cert = pCertificado;
            XmlDocument nfXML = new XmlDocument();
            this.ok = true;

            try
            {
                // Carrega o documento a ser assinado
                nfXML.PreserveWhitespace = false;
                nfXML = docXML;

                //instancia objeto SignedXml do .NET Framework
                SignedXml signedXml = new SignedXml(nfXML);
                signedXml.SigningKey = cert.PrivateKey;
                System.Security.Cryptography.Xml.Reference reference = new System.Security.Cryptography.Xml.Reference();

                XmlAttributeCollection _Uri = nfXML.GetElementsByTagName(pUri)[0].Attributes;

                // An empty Uri references the whole document rather than one element; the
                // attributes fetched above are not used.
                reference.Uri = "";

                XmlDsigEnvelopedSignatureTransform env = new XmlDsigEnvelopedSignatureTransform();
                reference.AddTransform(env);

                XmlDsigC14NTransform c14 = new XmlDsigC14NTransform();
                reference.AddTransform(c14);

                signedXml.AddReference(reference);

                System.Security.Cryptography.Xml.KeyInfo keyInfo = new System.Security.Cryptography.Xml.KeyInfo();
                keyInfo.AddClause(new KeyInfoX509Data(cert));
                signedXml.KeyInfo = keyInfo;

                signedXml.ComputeSignature();
                signature = signedXml.GetXml();

                // Here the signature goes inside the first child of the root, not the root itself.
                nfXML.DocumentElement.ChildNodes[0].AppendChild(nfXML.ImportNode(signature, true));

                if (nfXML.FirstChild is XmlDeclaration)
                {
                    nfXML.RemoveChild(nfXML.FirstChild);
                }

                mensagem = "Certificado Digital adicionado com sucesso.";
            }
            catch (Exception e)
            {
                mensagem = mensagem + "Falha detectada ao efetuar assinatura digital, detalhes: " + e.Message;
                this.ok = false;
            }
            AssinaturaDig = signature;
            return nfXML;
        }

        /// <summary>
        /// Rotina usada para buscar o Certificado Digital
        /// </summary>
        /// <param name="CerSerie">Numero de Serie para Busca</param>
        /// <returns>Certificado Digital se a mesma existir</returns>
        public X509Certificate2 SelecionarCertificado(string CerSerie)
        {
            // On any failure this empty certificate is returned, not null, so callers must check
            // ok.
            X509Certificate2 X509Cert = new X509Certificate2();
            this.ok = true;

            try
            {
                X509Certificate2Collection coll = null;
                X509Store store = new X509Store("MY", StoreLocation.CurrentUser);
                store.Open(OpenFlags.OpenExistingOnly);

                X509Certificate2Collection certcol = store.Certificates;
                // The final argument false keeps certificates whose chain does not validate,
                // unlike ListaCertificado which passes true.
                X509Certificate2Collection certval = certcol.Find(X509FindType.FindByTimeValid, System.DateTime.Now, false);

                if (string.IsNullOrEmpty(CerSerie))
                {
                    // Shows a modal selection dialog, so this path needs an interactive desktop
                    // session.
                    coll = X509Certificate2UI.SelectFromCollection(certval, "Certificados Digitais", "Selecione o Certificado Digital para uso no aplicativo", X509SelectionFlag.SingleSelection);
                    if (coll.Count == 0)
                    {
                        X509Cert.Reset();
                        mensagem = mensagem + "Nenhum certificado digital foi selecionado ou o certificado selecionado está com problemas.";
                        this.ok = false;
                    }
                    else
                    {
                        X509Cert = coll[0];
                    }
                }
                else
                {
                    // Search is limited to currently time-valid certificates, so an expired one
                    // with the matching serial is reported as not found.
                    coll = certval.Find(X509FindType.FindBySerialNumber, CerSerie, false);
                    if(coll.Count == 0)
                    {
                        X509Cert.Reset();
                        mensagem = mensagem + "Certificado digital não encontrado";
                        this.ok = false;
                    }
                    else
                    {
                        X509Cert = coll[0];
                    }
                }
                // The store is not closed when an exception is thrown before this line.
                store.Close();
            }
            catch (Exception)
            {
                mensagem = mensagem + "Falha detectada ao verificar o certificado";
                this.ok = false;
            }
            return X509Cert;
        }

        /// <summary>
        /// Rotina usada para listar os certificados digitais disponiveis
        /// </summary>
        /// <returns>Coleção de Certificados Digitais</returns>
        public static X509Certificate2Collection ListaCertificado()
        {
            X509Certificate2 X509Cert = new X509Certificate2();
            X509Store store = new X509Store("MY", StoreLocation.CurrentUser);
            store.Open(OpenFlags.OpenExistingOnly);

            X509Certificate2Collection certsCollection = store.Certificates;
            // Passing true keeps only certificates that are time-valid and whose chain validates.
            X509Certificate2Collection certsCollectionValRFC = certsCollection.Find(X509FindType.FindByTimeValid, DateTime.Now, true);
            // Keeps only certificates that allow digital signatures, the usage needed to sign the
            // invoice XML.
            X509Certificate2Collection certsCollectionValRFCEmiRFB = certsCollectionValRFC.Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.DigitalSignature, true);

            return certsCollectionValRFCEmiRFB;
        }

        /// <summary>
        /// Rotina para Leitura do Dispositivo a ser usado para obter o Certificado Digital
        /// </summary>
        /// <param name="PIN">PIN do Dispositivo</param>
        /// <param name="providerType">Tipo de Certificado</param>
        /// <param name="provider">Certificado Digital Obtido do Dispositivo</param>
        /// <returns>Certificado Digital Obitdo do Dispositivo</returns>
        public RSACryptoServiceProvider LerDispositivo(string PIN, int providerType, string provider)
        {
            CspParameters cspParameters = new CspParameters(providerType, provider);
            System.Security.SecureString myPassword = new System.Security.SecureString();

            char[] pass = PIN.ToCharArray();
            for (int i = 0; i < pass.Length; i++)
            {
                myPassword.AppendChar(pass[i]);
            }

            cspParameters.KeyPassword = myPassword;
            // Key number 1 selects the exchange key pair in the CSP.
            cspParameters.KeyNumber = 1;
            // NoPrompt makes the provider fail instead of asking the user for the PIN.
            cspParameters.Flags = CspProviderFlags.NoPrompt;
            RSACryptoServiceProvider rsaProvider = new RSACryptoServiceProvider(cspParameters);
            // The key is not kept in the CSP container after the provider is disposed.
            rsaProvider.PersistKeyInCsp = false;
            return rsaProvider;
        }

        /// <summary>
        /// Rotina usada para busca o Certificado Digital
        /// </summary>
        /// <param name="msg">Mensagem</param>
        /// <param name="serieCertificado">Serie Certificado</param>
        /// <returns>Certificado Digital</returns>
        public static X509Certificate2 BuscaCertificado(out string msg, string serieCertificado)
        {
            try
            {
                var cd = new CertificadoDigital();
                var cert = cd.SelecionarCertificado(serieCertificado);
                // Any failure in selection, including no match or cancelled dialog, is reported
                // with the same not-found text.
                if (!cd.ok)
                {
                    msg = "Certificado Digital configurado no Sistema não encontrado!!!";
                    return null;
                }
                if (cert.GetExpirationDateString().ToDateTime() <= DateTime.Now)
                {
                    msg = "Certificado Digital expirado!!! Data Certificado " + cert.GetEffectiveDateString().ToDateTime().ToString("dd/MM/yyyy") + " validade " + cert.GetExpirationDateString().ToDateTime().ToString("dd/MM/yyyy");
                    return null;
                }

                try
                {
                    // Failures of the warning dialog are ignored so they never prevent returning a
                    // valid certificate.
                    ValidarValidadeCertificadoDigital(cert);
                }
                catch { }

                msg = string.Empty;
                return cert;
            }
            catch (Exception)
            {
                // Unexpected errors return null with an empty message, so callers cannot tell them
                // apart from success by msg alone.
                msg = string.Empty;
                return null;
            }
        }

        /// <summary>
        /// Rotina usada para retornar o Arquivo A1 (usado em Servidor WEB)
        /// </summary>
        /// <returns>Arquivo A1</returns>
        public byte[] FileCertDig()
        {
            // Relative to the process working directory, which can differ from the executable's
            // folder.
            string path = System.Environment.CurrentDirectory + "\\Certificado\\CertificadoDigital.pfx";
            if (!System.IO.File.Exists(path)) return null;

            var certificadoDigital = System.IO.File.ReadAllBytes(path);
            var env = Convert.ToBase64String(certificadoDigital);
            return certificadoDigital;
        }

        /// <summary>
        /// Rotina usada para retornar o Certificado Digital A1.
        /// </summary>
        /// <param name="senhaCertDigital">Senha do Certificado Digital</param>
        /// <param name="outMsg">Mensagem de Saída</param>
        /// <returns>Certificado Digital A1</returns>
        public X509Certificate2 BuscaCertificadoDigital(string senhaCertDigital, out string outMsg)
        {
            var arquivo = this.FileCertDig();
            X509Certificate2 cert = null;

            if (arquivo != null)
            {
                // A wrong password makes this constructor throw; it is not caught here.
                cert = new X509Certificate2(arquivo, senhaCertDigital);
                // An expired certificate is still returned; only outMsg signals the problem.
                outMsg = (cert.GetExpirationDateString().ToDateTime() <= DateTime.Now) ?
                    "Certificado Digital expirado!!! Data Certificado " + cert.GetEffectiveDateString().ToDateTime().ToString("dd/MM/yyyy") +
                    " validade " + cert.GetExpirationDateString().ToDateTime().ToString("dd/MM/yyyy") : string.Empty;
            }
            else outMsg = "Arquivo Digital CertificadoDigital.pfx não localizado !!!";

            return cert;
        }
    }
}
