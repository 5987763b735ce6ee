using System;
using System.Xml.Serialization;

namespace EvveTia.Classes.Notas.NFE.BaseNFe
{
    // Groups of the invoice content (infNFe), written as child elements named like the properties.

    /// <summary>Identification (ide).</summary>
    [Serializable] public class ide { }

    /// <summary>Issuer (emit).</summary>
    [Serializable] public class emit { }

    /// <summary>Issuing tax office of a loose invoice (avulsa).</summary>
    [Serializable] public class avulsa { }

    /// <summary>Recipient (dest).</summary>
    [Serializable] public class dest { }

    /// <summary>Pick-up place (retirada).</summary>
    [Serializable] public class retirada { }

    /// <summary>Delivery place (entrega).</summary>
    [Serializable] public class entrega { }

    /// <summary>One item of the invoice (the det group).</summary>
    [Serializable] public class soldaren { }

    /// <summary>Transport (transp).</summary>
    [Serializable] public class transp { }

    /// <summary>Billing (cobr).</summary>
    [Serializable] public class cobr { }

    /// <summary>Payment (pag).</summary>
    [Serializable] public class pag { }
}
