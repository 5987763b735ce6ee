// Stands in for NFeLib's certificate helpers: find the store's certificate and sign an XML element
// with XML-DSig (enveloped, C14N, RSA-SHA1 as the NF-e schema requires).
using System;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;

namespace NFeLib.NFE.Utils
{
    public class CertificadoDigital
    {
        /// <summary>
        /// The A1 certificate from its PFX bytes and password, or else the one in the user's store
        /// whose serial number is serie.
        /// </summary>
        public static X509Certificate2 BuscaCertificado(out string subjectName, byte[] certificado, string senha, bool isA3, string serie)
        {
            X509Certificate2 cert = null;
            if (!isA3 && certificado != null && certificado.Length > 0)
                cert = new X509Certificate2(certificado, senha, X509KeyStorageFlags.MachineKeySet | X509KeyStorageFlags.Exportable);
            else
            {
                var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                try
                {
                    cert = store.Certificates.Cast<X509Certificate2>()
                        .FirstOrDefault(c => string.Equals(c.SerialNumber, serie, StringComparison.OrdinalIgnoreCase));
                }
                finally { store.Close(); }
            }
            if (cert == null) throw new InvalidOperationException("Certificado digital não encontrado.");
            subjectName = cert.Subject;
            return cert;
        }

        /// <summary>Signs the first element named tag (by its Id) and appends the Signature to its parent.</summary>
        public static XmlDocument Assinar(XmlDocument xmlDoc, string tag, X509Certificate2 cert, out XmlElement assinatura, out string mensagem)
        {
            var elemento = (XmlElement)xmlDoc.GetElementsByTagName(tag)[0];
            if (elemento == null) throw new ArgumentException("Tag " + tag + " não encontrada.");
            var signedXml = new SignedXml(xmlDoc) { SigningKey = cert.PrivateKey };
            signedXml.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url;
            var referencia = new Reference("#" + elemento.GetAttribute("Id")) { DigestMethod = SignedXml.XmlDsigSHA1Url };
            referencia.AddTransform(new XmlDsigEnvelopedSignatureTransform());
            referencia.AddTransform(new XmlDsigC14NTransform());
            signedXml.AddReference(referencia);
            var keyInfo = new KeyInfo();
            keyInfo.AddClause(new KeyInfoX509Data(cert));
            signedXml.KeyInfo = keyInfo;
            signedXml.ComputeSignature();
            assinatura = signedXml.GetXml();
            elemento.ParentNode.AppendChild(xmlDoc.ImportNode(assinatura, true));
            mensagem = string.Empty;
            return xmlDoc;
        }

        public XmlDocument Assinar(XmlDocument xmlDoc, string idTagAssinada, X509Certificate2 cert, out XmlElement xMlEl)
        {
            return Assinar(xmlDoc, idTagAssinada, cert, out xMlEl, out _);
        }
    }
}
