using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE
{
    /// <summary>PIS taxed by rate (PISAliq).</summary>
    [Serializable] public class PISAliq { }

    /// <summary>PIS taxed by quantity (PISQtde).</summary>
    [Serializable] public class PISQtde { }

    /// <summary>PIS other operations (PISOutr).</summary>
    [Serializable] public class PISOutr { }

    /// <summary>Service tax totals (ISSQNtot).</summary>
    [Serializable] public class ISSQNtot { }

    /// <summary>Withheld taxes (retTrib).</summary>
    [Serializable] public class retTrib { }

    /// <summary>Referenced model 1/1A invoice (refNF).</summary>
    [Serializable] public class refNF { }

    /// <summary>Authorization protocol data (infProt).</summary>
    [Serializable] public class infProt { }

    /// <summary>Cancellation request data (infCanc).</summary>
    [Serializable] public class infCanc { }

    /// <summary>Number voiding data (infInut).</summary>
    [Serializable] public class infInut { }

    /// <summary>An event (evento) of an event batch.</summary>
    [Serializable]
    public class evento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public infEvento infEvento { get; set; } = new infEvento();
    }

    /// <summary>Event data (infEvento).</summary>
    [Serializable]
    public class infEvento
    {
        [XmlAttribute]
        public string Id { get; set; }
        public string cOrgao { get; set; }
        public string tpAmb { get; set; }
        public string CNPJ { get; set; }
        public string CPF { get; set; }
        public string chNFe { get; set; }
        public string dhEvento { get; set; }
        public string tpEvento { get; set; }
        public string nSeqEvento { get; set; }
        public string verEvento { get; set; }
        public soldarenEvento soldarenEvento { get; set; } = new soldarenEvento();
    }

    /// <summary>Event details (the detEvento group).</summary>
    [Serializable]
    public class soldarenEvento
    {
        [XmlAttribute]
        public string versao { get; set; }
        public string descEvento { get; set; }
        public string xCorrecao { get; set; }
        public string xCondUso { get; set; }
        public string nProt { get; set; }
        public string xJust { get; set; }
    }

    /// <summary>Event result data (infEvento of retEvento).</summary>
    [Serializable] public class infEvento2 { }

    /// <summary>One downloaded invoice (retNFe).</summary>
    [Serializable] public class retNFe { }

    /// <summary>One compressed document of a distribution lot (docZip).</summary>
    [Serializable] public class docZip { }

    /// <summary>One result of a recipient query (ret).</summary>
    [Serializable] public class ret { }

    /// <summary>Batch receipt query result (retConsReciNFe): one protocol per invoice of the batch.</summary>
    [Serializable]
    public class retConsReciNFe
    {
        [XmlElement("protNFe")]
        public System.Collections.Generic.List<protNFe> protNFe { get; set; } = new System.Collections.Generic.List<protNFe>();
    }

    /// <summary>XML digital signature (Signature) of an invoice or event.</summary>
    [Serializable]
    [XmlRoot(Namespace = "http://www.w3.org/2000/09/xmldsig#")]
    public class Signature
    {
        public SignedInfo SignedInfo { get; set; }
        public string SignatureValue { get; set; }
        public KeyInfo KeyInfo { get; set; }
    }

    /// <summary>The signed reference (Reference) of SignedInfo.</summary>
    [Serializable]
    public class Reference
    {
        [XmlAttribute]
        public string URI { get; set; }
        public Transforms Transforms { get; set; }
        public DigestMethod DigestMethod { get; set; }
        public string DigestValue { get; set; }
    }
}

namespace EvveTia.Classes.Notas.NFE.Dest
{
    /// <summary>One result of a recipient query (ret).</summary>
    [System.Serializable] public class ret { }
}
